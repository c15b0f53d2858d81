-- Stands in for the host's VPMSER database on SQL Server (MYOB AE and its Document Manager), in
-- MariaDB's dialect: only the tables, columns and procedures that pbWrapper's ComSharedModule and
-- its validation query use. No rows: each test and the run setup put in their own.
-- A procedure parameter p_Name is the caller's @Name (the SQL Server stand-in maps them by name).

CREATE TABLE Employee (EmployeeId INT AUTO_INCREMENT PRIMARY KEY, UserID VARCHAR(50) NOT NULL UNIQUE, Password VARCHAR(100) NULL);
CREATE TABLE EmployeeGroups (EmployeeID INT NOT NULL, GroupID INT NOT NULL, PRIMARY KEY (EmployeeID, GroupID));
CREATE TABLE Product (ProductId INT AUTO_INCREMENT PRIMARY KEY, ProductName VARCHAR(100) NOT NULL);
CREATE TABLE Tasks (TaskID INT AUTO_INCREMENT PRIMARY KEY, Task VARCHAR(100) NOT NULL, TaskGroupID INT NULL, ProductId INT NOT NULL);
CREATE TABLE TaskPermissions (GroupID INT NOT NULL, TaskID INT NOT NULL, Permission TINYINT(1) NOT NULL DEFAULT 0, PRIMARY KEY (GroupID, TaskID));
CREATE TABLE Configuration (KeyName VARCHAR(100) PRIMARY KEY, KeyValue VARCHAR(1000) NULL);
CREATE TABLE DM_Configuration (KeyName VARCHAR(100) PRIMARY KEY, KeyValue VARCHAR(1000) NULL, KeyComment VARCHAR(1000) NULL, KeyHidden TINYINT(1) NOT NULL DEFAULT 0);
CREATE TABLE Contact (ContactID INT AUTO_INCREMENT PRIMARY KEY, ClientCode VARCHAR(50) NOT NULL UNIQUE, DisplayName VARCHAR(200) NULL);
CREATE TABLE DM_FilingCabinet (FilingCabinetId INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100) NOT NULL);
CREATE TABLE ExtraField (ExtraFieldID INT AUTO_INCREMENT PRIMARY KEY, FieldName VARCHAR(100) NOT NULL);
CREATE TABLE ExtraValue (ExtraValueID INT AUTO_INCREMENT PRIMARY KEY, ExtraFieldId INT NOT NULL, Value VARCHAR(255) NOT NULL,
    ClientID INT NULL, ClientCode VARCHAR(50) NULL);
-- The extra fields of a filing cabinet, each with the value a new document gets by default.
CREATE TABLE DM_FilingCabinetExtraField (FilingCabinetId INT NOT NULL, ExtraFieldID INT NOT NULL, DefaultValueId INT NULL,
    PRIMARY KEY (FilingCabinetId, ExtraFieldID));
CREATE TABLE AssignmentType (AssignmentTypeID INT AUTO_INCREMENT PRIMARY KEY, AssignmentDescription VARCHAR(100) NOT NULL);
CREATE TABLE DM_Application (ApplicationId INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100) NOT NULL, DefaultDocumentTypeId INT NULL);
CREATE TABLE DM_ApplicationFileExtension (ApplicationId INT NOT NULL, FileExtension VARCHAR(20) NOT NULL, PRIMARY KEY (ApplicationId, FileExtension));
CREATE TABLE DM_DocumentTypeMapping (DocumentTypeId INT NOT NULL, ApplicationId INT NOT NULL, PRIMARY KEY (DocumentTypeId, ApplicationId));
CREATE TABLE DM_DocumentStatus (DocumentStatusId INT AUTO_INCREMENT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE DM_AuditType (AuditTypeId INT PRIMARY KEY, ActivityName VARCHAR(100) NOT NULL, CustomEnabled TINYINT(1) NOT NULL DEFAULT 0);
-- A document: FileName is its name in the file store, under the store's folder SubPath.
CREATE TABLE DM_Document (DocumentID INT AUTO_INCREMENT PRIMARY KEY, Title VARCHAR(255) NOT NULL, FilingCabinetId INT NOT NULL,
    ContactId INT NOT NULL, AssignmentId INT NULL, DocumentTypeId INT NULL, CreatedById INT NOT NULL,
    DateCreated DATETIME NOT NULL, DateModified DATETIME NOT NULL, AuthorId INT NOT NULL, FileName VARCHAR(255) NOT NULL,
    SubPath VARCHAR(255) NULL, HaveCustomDocSecurity TINYINT(1) NOT NULL DEFAULT 0, IsSourceOutbound INT NOT NULL DEFAULT 0,
    SendViaPost TINYINT(1) NOT NULL DEFAULT 0, IsApprovalRequired TINYINT(1) NOT NULL DEFAULT 0, StandardId INT NULL,
    DocumentStatusId INT NULL);
CREATE TABLE DM_DocumentExtraValue (DocumentId INT NOT NULL, ExtraValueId INT NOT NULL, PRIMARY KEY (DocumentId, ExtraValueId));
CREATE TABLE DM_DocumentAuditTrail (AuditTrailId INT AUTO_INCREMENT PRIMARY KEY, DocumentId INT NOT NULL, VersionId INT NOT NULL,
    AuditTypeId INT NOT NULL, DateChanged DATETIME NOT NULL, ChangedBy INT NOT NULL, PrevValue VARCHAR(1000) NULL, NewValue VARCHAR(1000) NULL);

DELIMITER //
-- One row with the employee's id when the user name and password match, none otherwise.
CREATE PROCEDURE CTI_Login(IN p_UserID VARCHAR(50), IN p_Password VARCHAR(100))
BEGIN
    SELECT EmployeeId FROM Employee WHERE UserID = p_UserID AND BINARY IFNULL(Password, '') = BINARY IFNULL(p_Password, '');
END//
CREATE PROCEDURE DM_pGetDMConfigurationValue(IN p_keyName VARCHAR(100))
BEGIN
    SELECT KeyValue FROM DM_Configuration WHERE KeyName = p_keyName;
END//
-- @bAddNewKey 1 adds the key (or replaces it); 0 updates an existing key only.
CREATE PROCEDURE DM_pSetDMConfigurationValue(IN p_bAddNewKey INT, IN p_keyName VARCHAR(100), IN p_keyValue VARCHAR(1000),
    IN p_keyComment VARCHAR(1000), IN p_keyHidden TINYINT)
BEGIN
    IF p_bAddNewKey = 1 THEN
        REPLACE INTO DM_Configuration (KeyName, KeyValue, KeyComment, KeyHidden) VALUES (p_keyName, p_keyValue, p_keyComment, p_keyHidden);
    ELSE
        UPDATE DM_Configuration SET KeyValue = p_keyValue WHERE KeyName = p_keyName;
    END IF;
END//
CREATE PROCEDURE DM_pGetCentralContactIDByClientCode(IN p_code VARCHAR(50))
BEGIN
    SELECT ContactID, DisplayName, ClientCode FROM Contact WHERE ClientCode = p_code;
END//
-- The filing cabinet's extra fields with their default values (DefaultValueId, DefaultValueStr).
CREATE PROCEDURE DM_pGetFilingCabinetExtraFields(IN p_FilingCabinetID INT)
BEGIN
    SELECT f.ExtraFieldID, f.FieldName, c.DefaultValueId, v.Value AS DefaultValueStr
    FROM DM_FilingCabinetExtraField c
    INNER JOIN ExtraField f ON f.ExtraFieldID = c.ExtraFieldID
    LEFT JOIN ExtraValue v ON v.ExtraValueID = c.DefaultValueId
    WHERE c.FilingCabinetId = p_FilingCabinetID
    ORDER BY f.ExtraFieldID;
END//
-- Adds the document row and gives its id back in @DocumentID (the caller's parameter names kept as spelled).
CREATE PROCEDURE DM_pAddNewDocument(IN p_Title VARCHAR(255), IN p_FilingCabinetId INT, IN p_ContactId INT, IN p_AssignmentId INT,
    IN p_DocumetTypeId INT, IN p_CreateById INT, IN p_DateCreated DATETIME, IN p_AuthorID INT, IN p_FileName VARCHAR(255),
    IN p_SubPath VARCHAR(255), IN p_HaveCustomDocSecurity INT, IN p_IsSourceOutbound INT, IN p_SendViaPost INT,
    IN p_IsApprovalRequired INT, OUT p_DocumentID INT, IN p_StandardId INT, IN p_DocuemntStatusId INT)
BEGIN
    INSERT INTO DM_Document (Title, FilingCabinetId, ContactId, AssignmentId, DocumentTypeId, CreatedById, DateCreated, DateModified,
        AuthorId, FileName, SubPath, HaveCustomDocSecurity, IsSourceOutbound, SendViaPost, IsApprovalRequired, StandardId, DocumentStatusId)
    VALUES (p_Title, p_FilingCabinetId, p_ContactId, p_AssignmentId, p_DocumetTypeId, p_CreateById, p_DateCreated, p_DateCreated,
        p_AuthorID, p_FileName, p_SubPath, p_HaveCustomDocSecurity, p_IsSourceOutbound, p_SendViaPost, p_IsApprovalRequired,
        p_StandardId, p_DocuemntStatusId);
    SET p_DocumentID = LAST_INSERT_ID();
END//
CREATE PROCEDURE DM_pLinkExtraValueToDoc(IN p_extraValueId INT, IN p_documentId INT)
BEGIN
    INSERT INTO DM_DocumentExtraValue (DocumentId, ExtraValueId) VALUES (p_documentId, p_extraValueId);
END//
CREATE PROCEDURE DM_pAddDocAuditTrail(IN p_documentId INT, IN p_versionId INT, IN p_AuditTypeId INT, IN p_dateChanged DATETIME,
    IN p_changedBy INT, IN p_prevValue VARCHAR(1000), IN p_newValue VARCHAR(1000))
BEGIN
    INSERT INTO DM_DocumentAuditTrail (DocumentId, VersionId, AuditTypeId, DateChanged, ChangedBy, PrevValue, NewValue)
    VALUES (p_documentId, p_versionId, p_AuditTypeId, p_dateChanged, p_changedBy, p_prevValue, p_newValue);
END//
DELIMITER ;
