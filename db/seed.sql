-- Sample data for the example and a first look: one branch, its customers and the lookup lists.
INSERT INTO SAM_tBranch VALUES ('B001', 'Head Office'), ('B002', 'City Branch');
INSERT INTO TBLCONTROL VALUES ('B001', '2026-12-15'), ('B002', '2026-12-15');
INSERT INTO CUS_tConstitution VALUES ('01', 'Individual', 1), ('02', 'Minor', 1), ('03', 'Partnership Firm', 0), ('04', 'Company', 0);
INSERT INTO CUS_tCusMst VALUES ('B001', 'C0001', 'Asha Menon', '01', '1980-04-12'), ('B001', 'C0002', 'Ravi Kumar', '01', '1975-09-30');
INSERT INTO CUS_tDependentDetl VALUES ('C0001', 'Anil Menon', 'Spouse'), ('C0001', 'Meera Menon', 'Daughter');
INSERT INTO CUS_tMemSubmittedId VALUES ('C0001', 'PAN', 'ABCDE1234F');
INSERT INTO CUS_tShrAcctMst VALUES ('B001', 'SH', 'SH0001', 'C0001', 100);
INSERT INTO CUS_tAcctCharges VALUES ('B001', 'LEDGER', 25.00);
INSERT INTO CUS_tCheckSum VALUES ('9f2c7a', 'C0001');
INSERT INTO CUS_tAssets VALUES ('A1', 'House'), ('A2', 'Land');
INSERT INTO CUS_tConstituents VALUES ('K1', 'Partner'), ('K2', 'Director');
INSERT INTO CUS_tIdentities VALUES ('PAN', 'Permanent Account Number'), ('PASS', 'Passport');
INSERT INTO CUS_tPrefInvestments VALUES ('FD', 'Fixed Deposit'), ('MF', 'Mutual Fund');
INSERT INTO CUS_tVehicles VALUES ('V1', 'Car'), ('V2', 'Two-wheeler');
INSERT INTO FAM_tMasterCreation VALUES ('B001', 'S01', 'Office Supplies Ltd');
INSERT INTO CUS_tImgUploadPath VALUES ('/tmp/welnono-uploads');
