-- Stands for a demo practice's rows in MYOB AE's VPMSER database (tables of stubs/SqlServer/schema.sql):
-- employee demo (password demo) in a group with the import permission, client DEMO01, filing cabinet Tax
-- with the extra field Year, document types for the common extensions, the document statuses and the
-- Document Manager configuration keys. @FILESTORE@ is the file store folder. Plain statements, one a line
-- group ending in ";": setup.sh loads it into MariaDB, the tests send it through the SQL Server stand-in.
DELETE FROM DM_DocumentAuditTrail;
DELETE FROM DM_DocumentExtraValue;
DELETE FROM DM_Document;
DELETE FROM Employee;
DELETE FROM EmployeeGroups;
DELETE FROM Product;
DELETE FROM Tasks;
DELETE FROM TaskPermissions;
DELETE FROM Contact;
DELETE FROM DM_FilingCabinet;
DELETE FROM ExtraField;
DELETE FROM ExtraValue;
DELETE FROM DM_FilingCabinetExtraField;
DELETE FROM AssignmentType;
DELETE FROM DM_Application;
DELETE FROM DM_ApplicationFileExtension;
DELETE FROM DM_DocumentTypeMapping;
DELETE FROM DM_DocumentStatus;
DELETE FROM DM_AuditType;
DELETE FROM Configuration;
DELETE FROM DM_Configuration;
INSERT INTO Employee (EmployeeId, UserID, Password) VALUES (1, 'demo', 'demo');
INSERT INTO EmployeeGroups (EmployeeID, GroupID) VALUES (1, 1);
INSERT INTO Product (ProductId, ProductName) VALUES (1, 'Document Manager');
INSERT INTO Tasks (TaskID, Task, TaskGroupID, ProductId) VALUES (1, '#Contact #Import Document', 1, 1);
INSERT INTO TaskPermissions (GroupID, TaskID, Permission) VALUES (1, 1, 1);
INSERT INTO Contact (ContactID, ClientCode, DisplayName) VALUES (1, 'DEMO01', 'Demo Client Pty Ltd');
INSERT INTO DM_FilingCabinet (FilingCabinetId, Name) VALUES (1, 'Tax');
INSERT INTO ExtraField (ExtraFieldID, FieldName) VALUES (1, 'Year');
INSERT INTO ExtraValue (ExtraValueID, ExtraFieldId, Value) VALUES (1, 1, '2025'), (2, 1, '2026');
INSERT INTO DM_FilingCabinetExtraField (FilingCabinetId, ExtraFieldID, DefaultValueId) VALUES (1, 1, 2);
INSERT INTO AssignmentType (AssignmentTypeID, AssignmentDescription) VALUES (1, 'Tax Return');
INSERT INTO DM_Application (ApplicationId, Name, DefaultDocumentTypeId) VALUES (1, 'Word', 1), (2, 'Excel', 2),
    (3, 'Acrobat', 3), (4, 'Notepad', 4), (5, 'Image', 5), (6, 'Outlook', 6);
INSERT INTO DM_ApplicationFileExtension (ApplicationId, FileExtension) VALUES (1, 'doc'), (1, 'docx'), (1, 'rtf'),
    (2, 'xls'), (2, 'xlsx'), (2, 'csv'), (3, 'pdf'), (4, 'txt'), (5, 'jpg'), (5, 'png'), (5, 'tif'), (6, 'msg');
INSERT INTO DM_DocumentTypeMapping (DocumentTypeId, ApplicationId) VALUES (1, 1), (2, 2), (3, 3), (4, 4), (5, 5), (6, 6);
INSERT INTO DM_DocumentStatus (DocumentStatusId, Description) VALUES (1, 'In Progress'), (2, 'Complete'),
    (3, 'Awaiting Approval'), (4, 'Rework'), (5, 'Approved');
INSERT INTO DM_AuditType (AuditTypeId, ActivityName, CustomEnabled) VALUES (10, 'Create', 1);
INSERT INTO DM_Configuration (KeyName, KeyValue) VALUES ('DM_MAXIMUM_NUMBER_OF_FILES', '1000'),
    ('DM_CURRENT_FILES_COUNT', '0'), ('DM_LATEST_FS_FOLDER', '2026');
INSERT INTO Configuration (KeyName, KeyValue) VALUES ('DMFileStoreType', 'FSSERVER'), ('DMFileStore', '@FILESTORE@'),
    ('DMFileStoreServer', '127.0.0.1'), ('DMFileStoreServerPort', '8020');
