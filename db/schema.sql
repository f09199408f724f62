-- The DAL's database, as MariaDB SQL (SQL Server's stand-in here): every table and stored
-- procedure that a job names, in its plainest working form. A procedure takes its parameters
-- in the order in which its caller adds them to colParam, and returns the result sets that
-- the caller reads.
DELIMITER //

-- ---------------------------------------------------------------------------------------
-- Framework: number sequences (DAComCon_SeqCreator) and screen business rules (ClsBRValidation)
-- ---------------------------------------------------------------------------------------
CREATE TABLE SYS_tSeqCreator (
    Purpose VARCHAR(50) PRIMARY KEY,
    CurrentValue DECIMAL(18) NOT NULL,
    StepValue DECIMAL(18) NOT NULL,
    LimitValue DECIMAL(18) NOT NULL
)//
CREATE PROCEDURE SYS_sSeqSelect(IN p_Purpose VARCHAR(50))
    SELECT CurrentValue, StepValue, LimitValue FROM SYS_tSeqCreator WHERE Purpose = p_Purpose//
CREATE PROCEDURE SYS_sSeqInitialize(IN p_Purpose VARCHAR(50), IN p_Current DECIMAL(18), IN p_Step DECIMAL(18), IN p_Limit DECIMAL(18))
    REPLACE INTO SYS_tSeqCreator (Purpose, CurrentValue, StepValue, LimitValue) VALUES (p_Purpose, p_Current, p_Step, p_Limit)//
CREATE PROCEDURE SYS_sSeqSetValue(IN p_Purpose VARCHAR(50), IN p_Value DECIMAL(18))
    UPDATE SYS_tSeqCreator SET CurrentValue = p_Value WHERE Purpose = p_Purpose//

-- RuleType REQ: the field has a value; NUM: the field, where given, is a number.
CREATE TABLE SYS_tBRRule (
    RuleID INT PRIMARY KEY,
    ScreenID VARCHAR(50) NOT NULL,
    OprtnTag VARCHAR(10) NOT NULL,
    FieldName VARCHAR(50) NOT NULL,
    RuleType VARCHAR(3) NOT NULL,
    Overridable TINYINT NOT NULL DEFAULT 0
)//
CREATE TABLE SYS_tBRRuleMsg (
    RuleID INT NOT NULL,
    Lang VARCHAR(10) NOT NULL,
    ErrMsg VARCHAR(200) NOT NULL,
    PRIMARY KEY (RuleID, Lang)
)//
-- A rule's message in the user's language, else in English.
CREATE PROCEDURE SYS_sBRRuleSelect(IN p_ScreenID VARCHAR(50), IN p_OprtnTag VARCHAR(10), IN p_Lang VARCHAR(10))
    SELECT r.FieldName, r.RuleType, r.Overridable, COALESCE(l.ErrMsg, e.ErrMsg, r.FieldName) AS ErrMsg
    FROM SYS_tBRRule r
    LEFT JOIN SYS_tBRRuleMsg l ON l.RuleID = r.RuleID AND l.Lang = p_Lang
    LEFT JOIN SYS_tBRRuleMsg e ON e.RuleID = r.RuleID AND e.Lang = 'en'
    WHERE r.ScreenID = p_ScreenID AND r.OprtnTag = p_OprtnTag
    ORDER BY r.RuleID//

-- ---------------------------------------------------------------------------------------
-- Common lookups: branches, customers and their lists
-- ---------------------------------------------------------------------------------------
CREATE TABLE SAM_tBranch (
    BrID VARCHAR(20) PRIMARY KEY,
    BrName VARCHAR(100) NOT NULL
)//
CREATE PROCEDURE SAM_sCOMBranchName(IN p_BrID VARCHAR(20))
    SELECT BrID, BrName FROM SAM_tBranch WHERE BrID = p_BrID//

CREATE TABLE CUS_tConstitution (
    ConstID VARCHAR(10) PRIMARY KEY,
    ConstName VARCHAR(100) NOT NULL,
    IsIndividual TINYINT NOT NULL
)//
CREATE PROCEDURE CUS_sConstIndividual()
    SELECT ConstID, ConstName FROM CUS_tConstitution WHERE IsIndividual = 1 ORDER BY ConstID//
CREATE PROCEDURE CUS_sCOMConstitution()
    SELECT ConstID, ConstName, IsIndividual FROM CUS_tConstitution ORDER BY ConstID//

CREATE TABLE CUS_tCusMst (
    BrID VARCHAR(20) NOT NULL,
    CusID VARCHAR(20) NOT NULL,
    CusName VARCHAR(100) NOT NULL,
    ConstID VARCHAR(10),
    DOB DATE,
    PRIMARY KEY (BrID, CusID)
)//
CREATE TABLE CUS_tDependentDetl (
    CusID VARCHAR(20) NOT NULL,
    DepName VARCHAR(100) NOT NULL,
    Relation VARCHAR(30)
)//
CREATE TABLE CUS_tMemSubmittedId (
    CusID VARCHAR(20) NOT NULL,
    IdType VARCHAR(10) NOT NULL,
    IdNo VARCHAR(50) NOT NULL
)//
CREATE TABLE CUS_tShrAcctMst (
    BrID VARCHAR(20) NOT NULL,
    PrdID VARCHAR(20) NOT NULL,
    AcctID VARCHAR(20) NOT NULL,
    CusID VARCHAR(20) NOT NULL,
    Shares INT NOT NULL,
    PRIMARY KEY (BrID, PrdID, AcctID)
)//
CREATE TABLE TBLCONTROL (
    BrID VARCHAR(20) PRIMARY KEY,
    BusnsDt DATE NOT NULL
)//
CREATE TABLE CUS_tAcctCharges (
    BrID VARCHAR(20) NOT NULL,
    ChargeID VARCHAR(20) NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    PRIMARY KEY (BrID, ChargeID)
)//
-- Six result sets, renamed by the callers: CUS_tCusMst, CUS_tDependentDetl,
-- CUS_tMemSubmittedId, CUS_tShrAcctMst, TBLCONTROL, CUS_tAcctCharges.
CREATE PROCEDURE CUS_sSelCusDetl(IN p_BrID VARCHAR(20), IN p_CusID VARCHAR(20))
BEGIN
    SELECT BrID, CusID, CusName, ConstID, DOB FROM CUS_tCusMst WHERE BrID = p_BrID AND CusID = p_CusID;
    SELECT CusID, DepName, Relation FROM CUS_tDependentDetl WHERE CusID = p_CusID;
    SELECT CusID, IdType, IdNo FROM CUS_tMemSubmittedId WHERE CusID = p_CusID;
    SELECT BrID, PrdID, AcctID, CusID, Shares FROM CUS_tShrAcctMst WHERE BrID = p_BrID AND CusID = p_CusID;
    SELECT BrID, BusnsDt FROM TBLCONTROL WHERE BrID = p_BrID;
    SELECT BrID, ChargeID, Amount FROM CUS_tAcctCharges WHERE BrID = p_BrID;
END//
CREATE PROCEDURE CUS_sCOMCusID()
    SELECT BrID, CusID, CusName FROM CUS_tCusMst ORDER BY BrID, CusID//

-- Checksums of saved records: a row means the record was saved before.
CREATE TABLE CUS_tCheckSum (
    CheckSum VARCHAR(100) NOT NULL,
    CusID VARCHAR(20) NOT NULL,
    PRIMARY KEY (CheckSum, CusID)
)//
CREATE PROCEDURE CUS_sSelCheckSum(IN p_CheckSum VARCHAR(100), IN p_CusID VARCHAR(20))
    SELECT CheckSum, CusID FROM CUS_tCheckSum WHERE CheckSum = p_CheckSum AND CusID = p_CusID//

CREATE TABLE CUS_tAssets (AssetID VARCHAR(10) PRIMARY KEY, AssetName VARCHAR(100) NOT NULL)//
CREATE PROCEDURE CUS_sCOMAssets() SELECT AssetID, AssetName FROM CUS_tAssets ORDER BY AssetID//
CREATE TABLE CUS_tConstituents (ConstituentID VARCHAR(10) PRIMARY KEY, ConstituentName VARCHAR(100) NOT NULL)//
CREATE PROCEDURE CUS_sCOMConstituents() SELECT ConstituentID, ConstituentName FROM CUS_tConstituents ORDER BY ConstituentID//
CREATE TABLE CUS_tIdentities (IdType VARCHAR(10) PRIMARY KEY, IdName VARCHAR(100) NOT NULL)//
CREATE PROCEDURE CUS_sCOMIdentities() SELECT IdType, IdName FROM CUS_tIdentities ORDER BY IdType//
CREATE TABLE CUS_tPrefInvestments (InvID VARCHAR(10) PRIMARY KEY, InvName VARCHAR(100) NOT NULL)//
CREATE PROCEDURE CUS_sCOMPrefInvestments() SELECT InvID, InvName FROM CUS_tPrefInvestments ORDER BY InvID//
CREATE TABLE CUS_tVehicles (VehicleID VARCHAR(10) PRIMARY KEY, VehicleName VARCHAR(100) NOT NULL)//
CREATE PROCEDURE CUS_sCOMVehicles() SELECT VehicleID, VehicleName FROM CUS_tVehicles ORDER BY VehicleID//

CREATE TABLE FAM_tMasterCreation (
    BrID VARCHAR(20) NOT NULL,
    SellerCode VARCHAR(20) NOT NULL,
    SellerName VARCHAR(100) NOT NULL,
    PRIMARY KEY (BrID, SellerCode)
)//
CREATE PROCEDURE FAM_sSELMasterCreation(IN p_BrID VARCHAR(20), IN p_SellerCode VARCHAR(20))
    SELECT BrID, SellerCode, SellerName FROM FAM_tMasterCreation WHERE BrID = p_BrID AND SellerCode = p_SellerCode//

-- The folder that signature and image files are kept in.
CREATE TABLE CUS_tImgUploadPath (UploadPath VARCHAR(260) NOT NULL)//
CREATE PROCEDURE CUS_sGetImgUploadPath() SELECT UploadPath FROM CUS_tImgUploadPath//

DELIMITER ;

-- ---------------------------------------------------------------------------------------
-- Excel uploads: the tables that the workbooks' rows are bulk-copied into
-- ---------------------------------------------------------------------------------------
DELIMITER //
CREATE TABLE Lon_tCollDet (
    AcctID VARCHAR(30),
    FromDt DATE,
    ToDt DATE,
    Status VARCHAR(30)
)//
CREATE TABLE LON_tEcsAdvData (
    Consumercode VARCHAR(30),
    Branch VARCHAR(50),
    Name VARCHAR(100),
    Amt DECIMAL(18,2),
    Status VARCHAR(30)
)//
CREATE TABLE LON_tNachUmnrnoDiff (
    SLNo INT,
    ConsumerReferenceNumber VARCHAR(50),
    AccountHolderName VARCHAR(100),
    UMNRno VARCHAR(50),
    MandateStatus VARCHAR(30)
)//
CREATE TABLE Lon_tCersaiUpload (
    AcctID VARCHAR(30),
    SecID VARCHAR(30),
    PropID VARCHAR(30),
    CrtdBy VARCHAR(30),
    CrtdDt VARCHAR(30),
    BusnsDt DATE
)//
-- The uploaded CERSAI rows that are staged for tagging.
CREATE PROCEDURE Lon_sTaging()
    SELECT AcctID, SecID, PropID, CrtdBy, CrtdDt, BusnsDt FROM Lon_tCersaiUpload ORDER BY AcctID//
DELIMITER ;

-- ---------------------------------------------------------------------------------------
-- Customer relatives, lien and director checks; loan master checks
-- ---------------------------------------------------------------------------------------
DELIMITER //
CREATE PROCEDURE CUS_sCOMHasRelatives(IN p_MemberNo VARCHAR(20))
    SELECT CusID, DepName, Relation FROM CUS_tDependentDetl WHERE CusID = p_MemberNo//

CREATE TABLE CUS_tLienDetl (
    MemberNo VARCHAR(20) PRIMARY KEY,
    MarkedOn DATETIME NOT NULL
)//
CREATE PROCEDURE CUS_sCOMIsMemHasLienMarked(IN p_MemberNo VARCHAR(20))
    SELECT MemberNo, MarkedOn FROM CUS_tLienDetl WHERE MemberNo = p_MemberNo//
-- Marks a lien on a member (a customer) and returns it; no rows for an unknown member.
CREATE PROCEDURE CUS_sCOMSetLienDetl(IN p_MemberNo VARCHAR(20))
BEGIN
    INSERT IGNORE INTO CUS_tLienDetl (MemberNo, MarkedOn)
        SELECT DISTINCT CusID, NOW() FROM CUS_tCusMst WHERE CusID = p_MemberNo;
    SELECT MemberNo, MarkedOn FROM CUS_tLienDetl WHERE MemberNo = p_MemberNo;
END//
-- Returns the lien that it clears; no rows when there was none.
CREATE PROCEDURE CUS_sCOMClearLienDetl(IN p_MemberNo VARCHAR(20))
BEGIN
    SELECT MemberNo, MarkedOn FROM CUS_tLienDetl WHERE MemberNo = p_MemberNo;
    DELETE FROM CUS_tLienDetl WHERE MemberNo = p_MemberNo;
END//

CREATE TABLE CUS_tDirector (
    CompanyCusID VARCHAR(20) NOT NULL,
    DirectorCusID VARCHAR(20) NOT NULL,
    PRIMARY KEY (CompanyCusID, DirectorCusID)
)//
CREATE PROCEDURE CUS_sCOMIsDirector(IN p_MemberNo VARCHAR(20))
    SELECT CompanyCusID, DirectorCusID FROM CUS_tDirector WHERE DirectorCusID = p_MemberNo//

-- strBRXML names the branch as <BrID>; Result is -1 when it exists, else 0.
CREATE PROCEDURE SAM_sChkBrid(IN p_strXML TEXT)
    SELECT IF(EXISTS (SELECT 1 FROM SAM_tBranch WHERE BrID = ExtractValue(p_strXML, '//BrID')), -1, 0) AS Result//

CREATE TABLE LON_tDSAgent (
    DSAID VARCHAR(20) PRIMARY KEY,
    DSAName VARCHAR(100) NOT NULL,
    BrID VARCHAR(20) NOT NULL
)//
-- strBRXML names the agent as <DSAID>; the agents found under it.
CREATE PROCEDURE SAM_sDSAChkExists(IN p_strXML TEXT)
    SELECT DSAID, DSAName, BrID FROM LON_tDSAgent WHERE DSAID = ExtractValue(p_strXML, '//DSAID')//
DELIMITER ;

-- ---------------------------------------------------------------------------------------
-- Staff: employees, their families, qualifications, languages, careers and transfers
-- ---------------------------------------------------------------------------------------
DELIMITER //
CREATE TABLE SAM_tEmpMst (
    EmpNo VARCHAR(20) PRIMARY KEY,
    BrID VARCHAR(20) NOT NULL,
    EmpName VARCHAR(100) NOT NULL,
    Designation VARCHAR(50),
    DOB DATE,
    JoinDt DATE NOT NULL
)//
CREATE PROCEDURE SAM_sFtchEmpPersonal(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, BrID, EmpName, Designation, DOB, JoinDt FROM SAM_tEmpMst WHERE EmpNo = p_EmpNo//
-- The employee and the branch he serves, for the transfer and deputation screens.
CREATE PROCEDURE SAM_sEmpTransfer(IN p_EmpNo VARCHAR(20))
    SELECT e.EmpNo, e.EmpName, e.Designation, e.BrID, b.BrName
    FROM SAM_tEmpMst e LEFT JOIN SAM_tBranch b ON b.BrID = e.BrID WHERE e.EmpNo = p_EmpNo//

CREATE TABLE SAM_tEmpDependent (EmpNo VARCHAR(20) NOT NULL, DepName VARCHAR(100) NOT NULL, Relation VARCHAR(30), DOB DATE)//
CREATE PROCEDURE SAM_sFetchEmpDep(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, DepName, Relation, DOB FROM SAM_tEmpDependent WHERE EmpNo = p_EmpNo//
CREATE TABLE SAM_tEmpQualification (EmpNo VARCHAR(20) NOT NULL, Qualification VARCHAR(100) NOT NULL, Institution VARCHAR(100), PassYear INT)//
CREATE PROCEDURE SAM_sFetchQualification(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, Qualification, Institution, PassYear FROM SAM_tEmpQualification WHERE EmpNo = p_EmpNo//
CREATE TABLE SAM_tEmpLang (EmpNo VARCHAR(20) NOT NULL, LangName VARCHAR(30) NOT NULL, CanRead TINYINT, CanWrite TINYINT, CanSpeak TINYINT)//
CREATE PROCEDURE SAM_sPAYFetchLangs(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, LangName, CanRead, CanWrite, CanSpeak FROM SAM_tEmpLang WHERE EmpNo = p_EmpNo//

CREATE TABLE SAM_tEmpPrvExp (EmpNo VARCHAR(20) NOT NULL, Employer VARCHAR(100) NOT NULL, Designation VARCHAR(50), FromDt DATE, ToDt DATE)//
CREATE PROCEDURE SAM_sSelEmpPrvExp(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, Employer, Designation, FromDt, ToDt FROM SAM_tEmpPrvExp WHERE EmpNo = p_EmpNo ORDER BY FromDt//
CREATE TABLE SAM_tEmpCareer (EmpNo VARCHAR(20) NOT NULL, EffDt DATE NOT NULL, Designation VARCHAR(50), BrID VARCHAR(20))//
CREATE PROCEDURE SAM_sSelEmpCareer(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, EffDt, Designation, BrID FROM SAM_tEmpCareer WHERE EmpNo = p_EmpNo ORDER BY EffDt//

-- TransType T: a transfer; D: a deputation.
CREATE TABLE SAM_tTransfer (
    TransID VARCHAR(20) PRIMARY KEY,
    EmpNo VARCHAR(20) NOT NULL,
    TransType CHAR(1) NOT NULL,
    FromBrID VARCHAR(20),
    ToBrID VARCHAR(20),
    OrderDt DATE
)//
CREATE PROCEDURE SAM_sFtchTransfer(IN p_EmpNo VARCHAR(20))
    SELECT TransID, EmpNo, FromBrID, ToBrID, OrderDt FROM SAM_tTransfer WHERE EmpNo = p_EmpNo AND TransType = 'T' ORDER BY OrderDt//
CREATE PROCEDURE SAM_sFtchDeput(IN p_EmpNo VARCHAR(20))
    SELECT TransID, EmpNo, FromBrID, ToBrID, OrderDt FROM SAM_tTransfer WHERE EmpNo = p_EmpNo AND TransType = 'D' ORDER BY OrderDt//
CREATE PROCEDURE SAM_sSelDeputation(IN p_EmpNo VARCHAR(20))
    CALL SAM_sFtchDeput(p_EmpNo)//
CREATE PROCEDURE SAM_sFtchView(IN p_EmpNo VARCHAR(20))
    SELECT TransID, EmpNo, TransType, FromBrID, ToBrID, OrderDt FROM SAM_tTransfer WHERE EmpNo = p_EmpNo ORDER BY OrderDt//

CREATE PROCEDURE SAM_sFetchBrMst(IN p_BrID VARCHAR(20))
    SELECT BrID, BrName FROM SAM_tBranch WHERE BrID = p_BrID//

-- ---------------------------------------------------------------------------------------
-- Benefits: increments, benefits, perquisites and their training
-- ---------------------------------------------------------------------------------------
CREATE TABLE SAM_tIncrement (EmpNo VARCHAR(20) NOT NULL, BfID VARCHAR(20) NOT NULL, IncrDt DATE, Amount DECIMAL(18,2))//
CREATE PROCEDURE SAM_sFetchIncreDetl(IN p_EmpNo VARCHAR(20), IN p_BfID VARCHAR(20))
    SELECT EmpNo, BfID, IncrDt, Amount FROM SAM_tIncrement WHERE EmpNo = p_EmpNo AND BfID = p_BfID//
CREATE TABLE SAM_tBenefit (EmpNo VARCHAR(20) NOT NULL, BfID VARCHAR(20) NOT NULL, BfType VARCHAR(30), BfDt DATE, Amount DECIMAL(18,2))//
CREATE PROCEDURE SAM_sFetchBFDetails(IN p_EmpNo VARCHAR(20), IN p_BfID VARCHAR(20))
    SELECT EmpNo, BfID, BfType, BfDt, Amount FROM SAM_tBenefit WHERE EmpNo = p_EmpNo AND BfID = p_BfID//
CREATE TABLE SAM_tPRBenefit (EmpNo VARCHAR(20) NOT NULL, PfID VARCHAR(20) NOT NULL, PfType VARCHAR(30), PfDt DATE)//
CREATE PROCEDURE SAM_sFetchMainPRBFT(IN p_EmpNo VARCHAR(20), IN p_PfID VARCHAR(20))
    SELECT EmpNo, PfID, PfType, PfDt FROM SAM_tPRBenefit WHERE EmpNo = p_EmpNo AND PfID = p_PfID//
CREATE TABLE SAM_tPRBenefitDetl (EmpNo VARCHAR(20) NOT NULL, PfID VARCHAR(20) NOT NULL, Item VARCHAR(50), Amount DECIMAL(18,2))//
CREATE PROCEDURE SAM_sFetchPRBFDetails(IN p_EmpNo VARCHAR(20), IN p_PfID VARCHAR(20))
    SELECT EmpNo, PfID, Item, Amount FROM SAM_tPRBenefitDetl WHERE EmpNo = p_EmpNo AND PfID = p_PfID//
CREATE TABLE SAM_tPRBFTraining (EmpNo VARCHAR(20) NOT NULL, PfID VARCHAR(20) NOT NULL, Course VARCHAR(100), FromDt DATE, ToDt DATE)//
CREATE PROCEDURE SAM_sFetchPRBFDetl(IN p_EmpNo VARCHAR(20), IN p_PfID VARCHAR(20))
    SELECT EmpNo, PfID, Course, FromDt, ToDt FROM SAM_tPRBFTraining WHERE EmpNo = p_EmpNo AND PfID = p_PfID//

-- ---------------------------------------------------------------------------------------
-- Leave: credits, leaves taken, balances
-- ---------------------------------------------------------------------------------------
CREATE TABLE SAM_tLvCredit (EmpNo VARCHAR(20) NOT NULL, LvType VARCHAR(10) NOT NULL, CreditDt DATE NOT NULL, Days DECIMAL(6,1) NOT NULL)//
CREATE TABLE SAM_tLeave (
    LvID VARCHAR(20) PRIMARY KEY,
    EmpNo VARCHAR(20) NOT NULL,
    BrID VARCHAR(20) NOT NULL,
    LvType VARCHAR(10) NOT NULL,
    FromDt DATE NOT NULL,
    ToDt DATE NOT NULL,
    Days DECIMAL(6,1) NOT NULL
)//
CREATE PROCEDURE SAM_sFetchLVDetl(IN p_EmpNo VARCHAR(20), IN p_BrID VARCHAR(20), IN p_LvID VARCHAR(20))
    SELECT LvID, EmpNo, BrID, LvType, FromDt, ToDt, Days FROM SAM_tLeave WHERE EmpNo = p_EmpNo AND BrID = p_BrID AND LvID = p_LvID//
-- An employee's balance of a leave type on a date: the days credited less the days taken.
CREATE FUNCTION SAM_fLvBalance(p_EmpNo VARCHAR(20), p_LvType VARCHAR(10), p_Date DATE) RETURNS DECIMAL(6,1)
    RETURN (SELECT COALESCE(SUM(Days), 0) FROM SAM_tLvCredit WHERE EmpNo = p_EmpNo AND LvType = p_LvType AND CreditDt <= p_Date)
         - (SELECT COALESCE(SUM(Days), 0) FROM SAM_tLeave WHERE EmpNo = p_EmpNo AND LvType = p_LvType AND FromDt <= p_Date)//
CREATE PROCEDURE Emp_sIndLvBalnDetl(IN p_Empno VARCHAR(20), IN p_Lvtype VARCHAR(10), IN p_LvDate VARCHAR(30))
    SELECT EmpNo, p_Lvtype AS LvType, SAM_fLvBalance(EmpNo, p_Lvtype, p_LvDate) AS Balance FROM SAM_tEmpMst WHERE EmpNo = p_Empno//
-- The leaves of that type that the employee has on the date.
CREATE PROCEDURE SAM_sChkCLLeave(IN p_EmpNo VARCHAR(20), IN p_Levtype VARCHAR(10), IN p_TransDt VARCHAR(30))
    SELECT LvID, EmpNo, LvType, FromDt, ToDt FROM SAM_tLeave
    WHERE EmpNo = p_EmpNo AND LvType = p_Levtype AND p_TransDt BETWEEN FromDt AND ToDt//
-- The employee, when by the date he has served the year that privilege leave asks for.
CREATE PROCEDURE SAM_sPLElgble(IN p_EmpNo VARCHAR(20), IN p_Levtype VARCHAR(10), IN p_TransDt VARCHAR(30))
    SELECT EmpNo, JoinDt FROM SAM_tEmpMst WHERE EmpNo = p_EmpNo AND JoinDt <= DATE_SUB(p_TransDt, INTERVAL 1 YEAR)//

CREATE TABLE SAM_tLvBalance (
    EmpNo VARCHAR(20) NOT NULL,
    BrID VARCHAR(20) NOT NULL,
    LvType VARCHAR(10) NOT NULL,
    Month INT NOT NULL,
    Yr INT NOT NULL,
    Balance DECIMAL(6,1) NOT NULL,
    PRIMARY KEY (EmpNo, LvType, Month, Yr)
)//
-- The month's balances of a leave type for the branch's employees, at the month's end.
CREATE PROCEDURE Emp_sLvBalnDetl(IN p_BrID VARCHAR(20), IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4), IN p_LvType VARCHAR(10))
BEGIN
    DELETE FROM SAM_tLvBalance WHERE BrID = p_BrID AND LvType = p_LvType AND Month = p_Month AND Yr = p_Yr;
    INSERT INTO SAM_tLvBalance (EmpNo, BrID, LvType, Month, Yr, Balance)
        SELECT EmpNo, BrID, p_LvType, p_Month, p_Yr, SAM_fLvBalance(EmpNo, p_LvType, LAST_DAY(MAKEDATE(p_Yr, 1) + INTERVAL (p_Month - 1) MONTH))
        FROM SAM_tEmpMst WHERE BrID = p_BrID;
END//
CREATE PROCEDURE Emp_sChkLevDetl(IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
    SELECT EmpNo, BrID, LvType, Month, Yr, Balance FROM SAM_tLvBalance WHERE Month = p_Month AND Yr = p_Yr ORDER BY EmpNo, LvType//

-- ---------------------------------------------------------------------------------------
-- Staff loans and their monthly interest demand (SSL)
-- ---------------------------------------------------------------------------------------
CREATE TABLE SAM_tLoanMst (
    EmpNo VARCHAR(20) NOT NULL,
    LoanID VARCHAR(20) NOT NULL,
    LoanType VARCHAR(10) NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    IntRate DECIMAL(5,2) NOT NULL,
    EMI DECIMAL(18,2) NOT NULL,
    Balance DECIMAL(18,2) NOT NULL,
    SanctionDt DATE,
    PRIMARY KEY (EmpNo, LoanID)
)//
-- The employee's loans of that type that are still running.
CREATE PROCEDURE SAM_sLoanValid(IN p_EmpNo VARCHAR(20), IN p_LoanType VARCHAR(10))
    SELECT EmpNo, LoanID, LoanType, Balance FROM SAM_tLoanMst WHERE EmpNo = p_EmpNo AND LoanType = p_LoanType AND Balance > 0//
CREATE PROCEDURE SAM_sFetchLoanMst(IN p_EmpNo VARCHAR(20), IN p_LoanID VARCHAR(20))
    SELECT EmpNo, LoanID, LoanType, Amount, IntRate, EMI, Balance, SanctionDt FROM SAM_tLoanMst WHERE EmpNo = p_EmpNo AND LoanID = p_LoanID//
-- A house building loan.
CREATE PROCEDURE SAM_sFtchHBL(IN p_EmpNo VARCHAR(20), IN p_LoanID VARCHAR(20))
    SELECT EmpNo, LoanID, Amount, IntRate, EMI, Balance, SanctionDt FROM SAM_tLoanMst WHERE EmpNo = p_EmpNo AND LoanID = p_LoanID AND LoanType = 'HBL'//

CREATE TABLE SAM_tSSLIntDmnd (
    EmpNo VARCHAR(20) NOT NULL,
    LoanID VARCHAR(20) NOT NULL,
    Month INT NOT NULL,
    Yr INT NOT NULL,
    DmndDt DATE,
    IntAmt DECIMAL(18,2) NOT NULL,
    PRIMARY KEY (EmpNo, LoanID, Month, Yr)
)//
-- Raises the month's interest on every running loan: balance x rate / 1200.
CREATE PROCEDURE SAM_sSSLIntDmnd(IN p_StrtDt VARCHAR(30), IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
BEGIN
    DELETE FROM SAM_tSSLIntDmnd WHERE Month = p_Month AND Yr = p_Yr;
    INSERT INTO SAM_tSSLIntDmnd (EmpNo, LoanID, Month, Yr, DmndDt, IntAmt)
        SELECT EmpNo, LoanID, p_Month, p_Yr, p_StrtDt, ROUND(Balance * IntRate / 1200, 2) FROM SAM_tLoanMst WHERE Balance > 0;
END//
CREATE PROCEDURE SAM_sChkIntDmnd(IN p_StrtDt VARCHAR(30), IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
    SELECT EmpNo, LoanID, Month, Yr, DmndDt, IntAmt FROM SAM_tSSLIntDmnd WHERE Month = p_Month AND Yr = p_Yr ORDER BY EmpNo, LoanID//
CREATE PROCEDURE SAM_sChkSSLDmd(IN p_StrtDt VARCHAR(30), IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
    CALL SAM_sChkIntDmnd(p_StrtDt, p_Month, p_Yr)//
-- Whether the month's interest demand, which pay deducts, has been raised.
CREATE PROCEDURE SAM_sChkPaySSLDmd(IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
    SELECT EmpNo, LoanID, Month, Yr, IntAmt FROM SAM_tSSLIntDmnd WHERE Month = p_Month AND Yr = p_Yr ORDER BY EmpNo, LoanID//

-- ---------------------------------------------------------------------------------------
-- Pay: the pay master, the monthly run and its loan recovery, supplementary pay
-- ---------------------------------------------------------------------------------------
CREATE TABLE SAM_tPayMst (
    EmpNo VARCHAR(20) PRIMARY KEY,
    BrID VARCHAR(20) NOT NULL,
    Basic DECIMAL(18,2) NOT NULL,
    DA DECIMAL(18,2) NOT NULL,
    HRA DECIMAL(18,2) NOT NULL,
    OtherDed DECIMAL(18,2) NOT NULL
)//
CREATE PROCEDURE SAM_sValidPay(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, BrID FROM SAM_tPayMst WHERE EmpNo = p_EmpNo//
CREATE PROCEDURE SAM_sFetchPayMst(IN p_EmpNo VARCHAR(20), IN p_BrID VARCHAR(20))
    SELECT EmpNo, BrID, Basic, DA, HRA, OtherDed FROM SAM_tPayMst WHERE EmpNo = p_EmpNo AND BrID = p_BrID//
CREATE PROCEDURE CUS_sfetchBasic(IN p_EmpNo VARCHAR(20))
    SELECT EmpNo, Basic FROM SAM_tPayMst WHERE EmpNo = p_EmpNo//

CREATE TABLE SAM_tLoanRecovery (
    EmpNo VARCHAR(20) NOT NULL,
    LoanID VARCHAR(20) NOT NULL,
    Month INT NOT NULL,
    Yr INT NOT NULL,
    Principal DECIMAL(18,2) NOT NULL,
    Interest DECIMAL(18,2) NOT NULL,
    PRIMARY KEY (EmpNo, LoanID, Month, Yr)
)//
CREATE TABLE SAM_tPayProcess (
    EmpNo VARCHAR(20) NOT NULL,
    BrID VARCHAR(20) NOT NULL,
    Month INT NOT NULL,
    Yr INT NOT NULL,
    Gross DECIMAL(18,2) NOT NULL,
    LoanDed DECIMAL(18,2) NOT NULL,
    OtherDed DECIMAL(18,2) NOT NULL,
    NetPay DECIMAL(18,2) NOT NULL,
    PRIMARY KEY (EmpNo, Month, Yr)
)//
-- The month's pay from the pay master: the running loans' instalments and the month's
-- interest demand are recovered, and the net pay is the gross less all deductions.
CREATE PROCEDURE SAM_PayCalculatin(IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
BEGIN
    DELETE FROM SAM_tLoanRecovery WHERE Month = p_Month AND Yr = p_Yr;
    DELETE FROM SAM_tPayProcess WHERE Month = p_Month AND Yr = p_Yr;
    INSERT INTO SAM_tLoanRecovery (EmpNo, LoanID, Month, Yr, Principal, Interest)
        SELECT l.EmpNo, l.LoanID, p_Month, p_Yr, LEAST(l.EMI, l.Balance), COALESCE(d.IntAmt, 0)
        FROM SAM_tLoanMst l JOIN SAM_tPayMst p ON p.EmpNo = l.EmpNo
        LEFT JOIN SAM_tSSLIntDmnd d ON d.EmpNo = l.EmpNo AND d.LoanID = l.LoanID AND d.Month = p_Month AND d.Yr = p_Yr
        WHERE l.Balance > 0;
    INSERT INTO SAM_tPayProcess (EmpNo, BrID, Month, Yr, Gross, LoanDed, OtherDed, NetPay)
        SELECT p.EmpNo, p.BrID, p_Month, p_Yr, p.Basic + p.DA + p.HRA, COALESCE(r.Ded, 0), p.OtherDed,
               p.Basic + p.DA + p.HRA - COALESCE(r.Ded, 0) - p.OtherDed
        FROM SAM_tPayMst p
        LEFT JOIN (SELECT EmpNo, SUM(Principal + Interest) AS Ded FROM SAM_tLoanRecovery WHERE Month = p_Month AND Yr = p_Yr GROUP BY EmpNo) r
            ON r.EmpNo = p.EmpNo;
END//
CREATE PROCEDURE SAM_sChkProccess(IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
    SELECT EmpNo, BrID, Month, Yr, Gross, LoanDed, OtherDed, NetPay FROM SAM_tPayProcess WHERE Month = p_Month AND Yr = p_Yr ORDER BY EmpNo//
CREATE PROCEDURE SAM_sChkPayProcess(IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
    SELECT EmpNo, BrID, Month, Yr, NetPay FROM SAM_tPayProcess WHERE Month = p_Month AND Yr = p_Yr ORDER BY EmpNo//
CREATE PROCEDURE SAM_sChkRecvProc(IN p_Month VARCHAR(2), IN p_Yr VARCHAR(4))
    SELECT EmpNo, LoanID, Month, Yr, Principal, Interest FROM SAM_tLoanRecovery WHERE Month = p_Month AND Yr = p_Yr ORDER BY EmpNo, LoanID//
CREATE PROCEDURE SAM_sGetPay(IN p_EmpNo VARCHAR(20), IN p_Yr VARCHAR(4), IN p_Month VARCHAR(2))
    SELECT EmpNo, BrID, Month, Yr, Gross, LoanDed, OtherDed, NetPay FROM SAM_tPayProcess WHERE EmpNo = p_EmpNo AND Yr = p_Yr AND Month = p_Month//
-- The branch's pay for the month, which its bills are updated from.
CREATE PROCEDURE SAM_sValidUpDate(IN p_BrID VARCHAR(20), IN p_Yr VARCHAR(4), IN p_Month VARCHAR(2))
    SELECT EmpNo, BrID, Month, Yr, NetPay FROM SAM_tPayProcess WHERE BrID = p_BrID AND Yr = p_Yr AND Month = p_Month ORDER BY EmpNo//

CREATE TABLE SAM_tSuplPay (
    EmpNo VARCHAR(20) NOT NULL,
    OldEmpNo VARCHAR(20),
    BrID VARCHAR(20) NOT NULL,
    Month INT NOT NULL,
    Yr INT NOT NULL,
    SupplType VARCHAR(20) NOT NULL,
    Narration VARCHAR(200),
    Amount DECIMAL(18,2) NOT NULL
)//
CREATE PROCEDURE SAM_sValidSuplUpDate(IN p_EmpNo VARCHAR(20), IN p_BrID VARCHAR(20), IN p_Yr VARCHAR(4), IN p_Month VARCHAR(2))
    SELECT EmpNo, BrID, Month, Yr, SupplType, Amount FROM SAM_tSuplPay WHERE EmpNo = p_EmpNo AND BrID = p_BrID AND Yr = p_Yr AND Month = p_Month//
CREATE PROCEDURE SAM_sFetchSuplPay(IN p_BrID VARCHAR(20), IN p_EmpNo VARCHAR(20), IN p_Yr VARCHAR(4), IN p_Month VARCHAR(2))
    SELECT EmpNo, OldEmpNo, BrID, Month, Yr, SupplType, Narration, Amount FROM SAM_tSuplPay WHERE BrID = p_BrID AND EmpNo = p_EmpNo AND Yr = p_Yr AND Month = p_Month//
-- The employee's supplementary pay of that type for the month.
CREATE PROCEDURE SAM_sChkSuplProcess(IN p_Empno VARCHAR(20), IN p_OldEmpno VARCHAR(20), IN p_BranchID VARCHAR(20), IN p_Month VARCHAR(2),
                                     IN p_Year VARCHAR(4), IN p_SupplType VARCHAR(20), IN p_Narration VARCHAR(200))
    SELECT EmpNo, OldEmpNo, BrID, Month, Yr, SupplType, Narration, Amount FROM SAM_tSuplPay
    WHERE EmpNo = p_Empno AND BrID = p_BranchID AND Month = p_Month AND Yr = p_Year AND SupplType = p_SupplType//

-- ---------------------------------------------------------------------------------------
-- Salary accounts and the posting of pay bills
-- ---------------------------------------------------------------------------------------
CREATE TABLE PAY_tSalAcct (
    BrID VARCHAR(20) NOT NULL,
    EmpNo VARCHAR(20) NOT NULL,
    AccType VARCHAR(10) NOT NULL,
    AcctID VARCHAR(30) NOT NULL,
    PRIMARY KEY (BrID, EmpNo, AccType)
)//
CREATE PROCEDURE PAY_sSalAcctExists(IN p_BrID VARCHAR(20), IN p_EmpID VARCHAR(20), IN p_AccType VARCHAR(10))
    SELECT IF(EXISTS (SELECT 1 FROM PAY_tSalAcct WHERE BrID = p_BrID AND EmpNo = p_EmpID AND AccType = p_AccType), '-1', '0') AS Msg//
-- The branch's salary accounts that the month's pay is posted to.
CREATE PROCEDURE PAY_sPayAcctValidations(IN p_Month VARCHAR(2), IN p_Year VARCHAR(4), IN p_BrID VARCHAR(20), IN p_PostType VARCHAR(30), IN p_BusnDt VARCHAR(30))
    SELECT p.EmpNo, a.AccType, a.AcctID, p.NetPay FROM SAM_tPayProcess p
    JOIN PAY_tSalAcct a ON a.BrID = p.BrID AND a.EmpNo = p.EmpNo
    WHERE p.BrID = p_BrID AND p.Month = p_Month AND p.Yr = p_Year ORDER BY p.EmpNo//

CREATE TABLE PAY_tPayBillPost (
    BrID VARCHAR(20) NOT NULL,
    Month INT NOT NULL,
    Yr INT NOT NULL,
    PostType VARCHAR(4) NOT NULL,
    EmpNo VARCHAR(20) NOT NULL,
    AcctID VARCHAR(30) NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    BusnsDt DATE,
    CrtdBy VARCHAR(30)
)//
-- Posts the branch's month to the salary accounts once, from the monthly pay (LON) or the
-- supplementary pay (SUP): Msg -1 when posted, 0 when there was nothing to post or it had been
-- posted before.
CREATE PROCEDURE PAY_sPayBillPost(IN p_PostType VARCHAR(4), IN p_Month VARCHAR(2), IN p_Year VARCHAR(4), IN p_BrID VARCHAR(20), IN p_BusnsDt VARCHAR(30), IN p_CrtdBy VARCHAR(30))
BEGIN
    DECLARE v_Posted INT DEFAULT 0;
    IF NOT EXISTS (SELECT 1 FROM PAY_tPayBillPost WHERE BrID = p_BrID AND Month = p_Month AND Yr = p_Year AND PostType = p_PostType) THEN
        INSERT INTO PAY_tPayBillPost (BrID, Month, Yr, PostType, EmpNo, AcctID, Amount, BusnsDt, CrtdBy)
            SELECT s.BrID, s.Month, s.Yr, p_PostType, s.EmpNo, a.AcctID, s.Amount, p_BusnsDt, p_CrtdBy
            FROM (SELECT BrID, Month, Yr, EmpNo, NetPay AS Amount FROM SAM_tPayProcess WHERE p_PostType = 'LON'
                  UNION ALL SELECT BrID, Month, Yr, EmpNo, Amount FROM SAM_tSuplPay WHERE p_PostType = 'SUP') s
            JOIN PAY_tSalAcct a ON a.BrID = s.BrID AND a.EmpNo = s.EmpNo
            WHERE s.BrID = p_BrID AND s.Month = p_Month AND s.Yr = p_Year;
        SET v_Posted = ROW_COUNT();
    END IF;
    SELECT IF(v_Posted > 0, '-1', '0') AS Msg;
END//
CREATE PROCEDURE PAY_sPayBillPosting_LON(IN p_Month VARCHAR(2), IN p_Year VARCHAR(4), IN p_BrID VARCHAR(20), IN p_BusnsDt VARCHAR(30), IN p_CrtdBy VARCHAR(30))
    CALL PAY_sPayBillPost('LON', p_Month, p_Year, p_BrID, p_BusnsDt, p_CrtdBy)//
CREATE PROCEDURE PAY_sPayBillPosting_Supl(IN p_Month VARCHAR(2), IN p_Year VARCHAR(4), IN p_BrID VARCHAR(20), IN p_BusnsDt VARCHAR(30), IN p_CrtdBy VARCHAR(30))
    CALL PAY_sPayBillPost('SUP', p_Month, p_Year, p_BrID, p_BusnsDt, p_CrtdBy)//
DELIMITER ;

-- ---------------------------------------------------------------------------------------
-- Assets, share accounts and dividends
-- ---------------------------------------------------------------------------------------
DELIMITER //
CREATE TABLE FAM_tAssetMst (
    BrID VARCHAR(20) NOT NULL,
    PrdID VARCHAR(20) NOT NULL,
    AcctID VARCHAR(20) NOT NULL,
    AssetName VARCHAR(100) NOT NULL,
    PurchaseDt DATE NOT NULL,
    Cost DECIMAL(18,2) NOT NULL,
    LastDepDt DATE,
    PRIMARY KEY (BrID, PrdID, AcctID)
)//
-- The asset's dates, which its depreciation runs from.
CREATE PROCEDURE FAM_sfetchDate(IN p_BrID VARCHAR(20), IN p_PrdID VARCHAR(20), IN p_AcctID VARCHAR(20))
    SELECT BrID, PrdID, AcctID, AssetName, PurchaseDt, LastDepDt, Cost FROM FAM_tAssetMst WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID//

CREATE PROCEDURE CUS_sSelShrAcctInst(IN p_BrID VARCHAR(20), IN p_PrdID VARCHAR(20), IN p_AcctID VARCHAR(20))
    SELECT BrID, PrdID, AcctID, CusID, Shares FROM CUS_tShrAcctMst WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID//

CREATE TABLE Cus_tDivcalc (
    BrID VARCHAR(20) NOT NULL,
    AcctID VARCHAR(20) NOT NULL,
    Yr INT NOT NULL,
    Shares INT NOT NULL,
    DivRate DECIMAL(5,2) NOT NULL,
    DivAmt DECIMAL(18,2) NOT NULL,
    PRIMARY KEY (BrID, AcctID, Yr)
)//
CREATE TABLE Cus_tDivcalc_h (
    BrID VARCHAR(20) NOT NULL,
    AcctID VARCHAR(20) NOT NULL,
    Yr INT NOT NULL,
    Shares INT NOT NULL,
    DivRate DECIMAL(5,2) NOT NULL,
    DivAmt DECIMAL(18,2) NOT NULL,
    CalcDt DATE NOT NULL
)//
-- The branch's members and share accounts with their dividends, now and before: seven result
-- sets, renamed by the caller.
CREATE PROCEDURE Cus_sDivCalcHis(IN p_BrID VARCHAR(20))
BEGIN
    SELECT BrID, CusID, CusName, ConstID, DOB FROM CUS_tCusMst WHERE BrID = p_BrID ORDER BY CusID;
    SELECT d.CusID, d.DepName, d.Relation FROM CUS_tDependentDetl d JOIN CUS_tCusMst c ON c.CusID = d.CusID WHERE c.BrID = p_BrID;
    SELECT m.CusID, m.IdType, m.IdNo FROM CUS_tMemSubmittedId m JOIN CUS_tCusMst c ON c.CusID = m.CusID WHERE c.BrID = p_BrID;
    SELECT BrID, PrdID, AcctID, CusID, Shares FROM CUS_tShrAcctMst WHERE BrID = p_BrID ORDER BY AcctID;
    SELECT BrID, BusnsDt FROM TBLCONTROL WHERE BrID = p_BrID;
    SELECT BrID, AcctID, Yr, Shares, DivRate, DivAmt FROM Cus_tDivcalc WHERE BrID = p_BrID ORDER BY AcctID, Yr;
    SELECT BrID, AcctID, Yr, Shares, DivRate, DivAmt, CalcDt FROM Cus_tDivcalc_h WHERE BrID = p_BrID ORDER BY AcctID, Yr, CalcDt;
END//
DELIMITER ;
