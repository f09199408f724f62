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
