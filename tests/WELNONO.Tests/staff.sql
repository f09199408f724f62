-- The tests' staff, pay and loan rows, laid anew before each test that uses them.
DELETE FROM SAM_tEmpMst; DELETE FROM SAM_tEmpDependent; DELETE FROM SAM_tEmpQualification; DELETE FROM SAM_tEmpLang;
DELETE FROM SAM_tEmpPrvExp; DELETE FROM SAM_tEmpCareer; DELETE FROM SAM_tTransfer; DELETE FROM SAM_tIncrement;
DELETE FROM SAM_tBenefit; DELETE FROM SAM_tPRBenefit; DELETE FROM SAM_tPRBenefitDetl; DELETE FROM SAM_tPRBFTraining;
DELETE FROM SAM_tLvCredit; DELETE FROM SAM_tLeave; DELETE FROM SAM_tLvBalance; DELETE FROM SAM_tLoanMst;
DELETE FROM SAM_tSSLIntDmnd; DELETE FROM SAM_tPayMst; DELETE FROM SAM_tLoanRecovery; DELETE FROM SAM_tPayProcess;
DELETE FROM SAM_tSuplPay; DELETE FROM PAY_tSalAcct; DELETE FROM PAY_tPayBillPost; DELETE FROM FAM_tAssetMst;
DELETE FROM Cus_tDivcalc; DELETE FROM Cus_tDivcalc_h;
INSERT INTO SAM_tEmpMst VALUES ('E001', 'B001', 'Priya Nair', 'Clerk', '1990-05-01', '2015-06-01'),
                               ('E002', 'B001', 'Joseph Mathew', 'Officer', '1992-08-15', '2026-03-01');
INSERT INTO SAM_tEmpDependent VALUES ('E001', 'Arun Nair', 'Spouse', '1988-02-02');
INSERT INTO SAM_tEmpQualification VALUES ('E001', 'B.Com', 'Kerala University', 2011);
INSERT INTO SAM_tEmpLang VALUES ('E001', 'Malayalam', 1, 1, 1);
INSERT INTO SAM_tEmpPrvExp VALUES ('E001', 'Canara Traders', 'Accountant', '2011-07-01', '2015-05-31');
INSERT INTO SAM_tEmpCareer VALUES ('E001', '2015-06-01', 'Clerk', 'B001');
INSERT INTO SAM_tTransfer VALUES ('T1', 'E001', 'T', 'B002', 'B001', '2020-01-10'), ('D1', 'E001', 'D', 'B001', 'B002', '2024-04-01');
INSERT INTO SAM_tIncrement VALUES ('E001', 'BF1', '2025-06-01', 1500);
INSERT INTO SAM_tBenefit VALUES ('E001', 'BF1', 'LFC', '2025-10-01', 12000);
INSERT INTO SAM_tPRBenefit VALUES ('E001', 'PF1', 'Medical', '2025-01-01');
INSERT INTO SAM_tPRBenefitDetl VALUES ('E001', 'PF1', 'Hospital', 5000);
INSERT INTO SAM_tPRBFTraining VALUES ('E001', 'PF1', 'Leadership', '2025-02-01', '2025-02-05');
INSERT INTO SAM_tLvCredit VALUES ('E001', 'CL', '2026-01-01', 12), ('E001', 'PL', '2026-01-01', 30), ('E002', 'CL', '2026-03-01', 10);
INSERT INTO SAM_tLeave VALUES ('LV1', 'E001', 'B001', 'CL', '2026-02-10', '2026-02-11', 2);
INSERT INTO SAM_tLoanMst VALUES ('E001', 'L1', 'HBL', 500000, 8.5, 6000, 300000, '2020-01-01'),
                                ('E001', 'L2', 'SSL', 50000, 9.0, 2000, 20000, '2024-01-01');
INSERT INTO SAM_tPayMst VALUES ('E001', 'B001', 30000, 6000, 3000, 500), ('E002', 'B001', 25000, 5000, 2500, 0);
INSERT INTO PAY_tSalAcct VALUES ('B001', 'E001', 'SB', 'SB1001'), ('B001', 'E002', 'SB', 'SB1002');
INSERT INTO SAM_tSuplPay VALUES ('E001', NULL, 'B001', 11, 2026, 'ARREAR', 'DA arrear', 2000);
INSERT INTO FAM_tAssetMst VALUES ('B001', 'FA', 'CHAIR01', 'Office chair', '2024-04-01', 4500, '2026-03-31');
INSERT INTO Cus_tDivcalc VALUES ('B001', 'SH0001', 2026, 100, 10.00, 1000.00);
INSERT INTO Cus_tDivcalc_h VALUES ('B001', 'SH0001', 2025, 100, 9.00, 900.00, '2025-04-30');
