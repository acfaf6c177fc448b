-- PDExpress database: the tables and columns that Query, Reports, Import and MassChangeIDs use,
-- and the rows a new database needs to start. Plain T-SQL; batches are separated by GO.
-- No licence key row: the licence key is made in PDExpress Web Administration.

CREATE TABLE [dbo].[MPDC] (
    [MPDCKey] varchar(50) NOT NULL,
    [MPDCSubKey] varchar(50) NOT NULL,
    [MPDCData] varchar(1000) NULL,
    CONSTRAINT [PK_MPDC] PRIMARY KEY ([MPDCKey], [MPDCSubKey])
)
GO

CREATE TABLE [dbo].[DIST] (
    [DISTKey] varchar(50) NOT NULL,
    [DISTData] varchar(1000) NULL,
    CONSTRAINT [PK_DIST] PRIMARY KEY ([DISTKey])
)
GO

CREATE TABLE [dbo].[Building] (
    [BLDGBuildingID] varchar(20) NOT NULL,
    [BLDGName] varchar(100) NULL,
    CONSTRAINT [PK_Building] PRIMARY KEY ([BLDGBuildingID])
)
GO

CREATE TABLE [dbo].[Staff] (
    [STAFStaffID] varchar(30) NOT NULL,
    [STAFFirstName] varchar(50) NULL,
    [STAFLastName] varchar(50) NULL,
    [STAFBuildingID] varchar(20) NULL,
    [STAFPIN] varchar(30) NULL,
    [STAFPIN_Encrypted] varbinary(256) NULL,
    [STAFSSN] varchar(9) NULL,
    [STAFSSN_Encrypted] varbinary(256) NULL,
    [STAFPhone] varchar(20) NULL,
    [STAFZip] varchar(10) NULL,
    [STAFHireDate] datetime NULL,
    [STAFSalary] money NULL,
    [STAFRequestFormID] int NULL CONSTRAINT [DF_Staff_STAFRequestFormID] DEFAULT ((0)),
    [STAFIsSecurityAdmin] bit NOT NULL CONSTRAINT [DF_Staff_STAFIsSecurityAdmin] DEFAULT ((0)),
    [STAFIsMyPDCAdmin] bit NOT NULL CONSTRAINT [DF_Staff_STAFIsMyPDCAdmin] DEFAULT ((0)),
    [STAFIsWebAdmin] bit NOT NULL CONSTRAINT [DF_Staff_STAFIsWebAdmin] DEFAULT ((0)),
    [STAFLastUpdate] datetime NULL,
    [STAFUpdatedBy] varchar(50) NULL,
    CONSTRAINT [PK_Staff] PRIMARY KEY ([STAFStaffID]),
    CONSTRAINT [FK_Staff_Building] FOREIGN KEY ([STAFBuildingID]) REFERENCES [dbo].[Building] ([BLDGBuildingID])
)
GO

CREATE TABLE [dbo].[RPTH] (
    [RPTHNumber] int IDENTITY(1,1) NOT NULL,
    [RPTHName] varchar(150) NULL,
    [RPTHCategory] varchar(50) NULL,
    [RPTHReportID] varchar(50) NULL,
    [RPTHFormat] varchar(1) NULL,
    [RPTHDateUploaded] datetime NULL,
    [RPTHFileSize] int NULL,
    [RPTHReportFile] image NULL,
    [RPTHReportLayout] text NULL,
    [RPTHUploadedBy] varchar(30) NULL,
    CONSTRAINT [PK_RPTH] PRIMARY KEY ([RPTHNumber])
)
GO

CREATE TABLE [dbo].[SECR] (
    [SECRStaffID] varchar(30) NOT NULL,
    [SECRReportNumber] int NOT NULL,
    CONSTRAINT [PK_SECR] PRIMARY KEY ([SECRStaffID], [SECRReportNumber])
)
GO

CREATE TABLE [dbo].[QERY] (
    [QERYID] int IDENTITY(1,1) NOT NULL,
    [QERYName] varchar(150) NULL,
    [QERYSQLCommand] text NULL,
    CONSTRAINT [PK_QERY] PRIMARY KEY ([QERYID])
)
GO

CREATE TABLE [dbo].[Views] (
    [VIEWID] int IDENTITY(1,1) NOT NULL,
    [VIEWName] varchar(100) NULL,
    [VIEWDefinition] text NULL,
    CONSTRAINT [PK_Views] PRIMARY KEY ([VIEWID])
)
GO

CREATE TABLE [dbo].[VALH] (
    [VALHListID] varchar(50) NOT NULL,
    [VALHName] varchar(100) NULL,
    CONSTRAINT [PK_VALH] PRIMARY KEY ([VALHListID])
)
GO

CREATE TABLE [dbo].[VALD] (
    [VALDListID] varchar(50) NOT NULL,
    [VALDKey] varchar(50) NOT NULL,
    [VALDProtected] bit NULL,
    [VALDData] varchar(255) NULL,
    [VALDDetailFormID] int NULL,
    [VALDProfileFormID] int NULL,
    [VALDProposalFormID] int NULL,
    CONSTRAINT [PK_VALD] PRIMARY KEY ([VALDListID], [VALDKey])
)
GO

CREATE TABLE [dbo].[MFLT] (
    [MFLTID] int IDENTITY(1,1) NOT NULL,
    [MFLTFieldName] varchar(50) NULL,
    [MFLTValueList] varchar(50) NULL,
    CONSTRAINT [PK_MFLT] PRIMARY KEY ([MFLTID])
)
GO

CREATE TABLE [dbo].[UDEF] (
    [UDEFID] int IDENTITY(1,1) NOT NULL,
    [UDEFFieldName] varchar(50) NULL,
    [UDEFValueList] varchar(50) NULL,
    CONSTRAINT [PK_UDEF] PRIMARY KEY ([UDEFID])
)
GO

-- A table keyed on two fields, as Import's validation knows them (ROOMFacilityID, ROOMID).
CREATE TABLE [dbo].[Room] (
    [ROOMFacilityID] varchar(20) NOT NULL,
    [ROOMID] varchar(20) NOT NULL,
    CONSTRAINT [PK_Room] PRIMARY KEY ([ROOMFacilityID], [ROOMID])
)
GO

-- Staff PINs and SSNs are stored encrypted with this key.
CREATE MASTER KEY ENCRYPTION BY PASSWORD = 'PDExpress#Master#Key1'
GO
CREATE CERTIFICATE PDExpressEncryptionCertificate WITH SUBJECT = 'PDExpress data encryption'
GO
CREATE SYMMETRIC KEY PDExpressEncryptionKey WITH ALGORITHM = AES_256 ENCRYPTION BY CERTIFICATE PDExpressEncryptionCertificate
GO

-- Base rows.
INSERT INTO MPDC (MPDCKey, MPDCSubKey, MPDCData) VALUES ('DatabaseVersion', '0', '2011');
INSERT INTO DIST (DISTKey, DISTData) VALUES ('VERSION', '2011');
INSERT INTO DIST (DISTKey, DISTData) VALUES ('DISTName', 'Sample School District');
INSERT INTO DIST (DISTKey, DISTData) VALUES ('CUSTID', 'C000001');
INSERT INTO Building (BLDGBuildingID, BLDGName) VALUES ('PDX', 'PDExpress');
GO

-- The pdexpress staff account (PIN pdexpress).
OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION BY CERTIFICATE PDExpressEncryptionCertificate;
INSERT INTO Staff (STAFStaffID, STAFFirstName, STAFLastName, STAFBuildingID, STAFPIN_Encrypted)
    VALUES ('pdexpress', 'PDExpress', 'Administrator', 'PDX', ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'), 'pdexpress'));
CLOSE SYMMETRIC KEY PDExpressEncryptionKey;
GO

-- The report designer's template: a new report starts from this layout.
INSERT INTO RPTH (RPTHName, RPTHCategory, RPTHFormat, RPTHDateUploaded, RPTHReportLayout, RPTHUploadedBy)
    VALUES ('$Template', 'Template', 'T', GETDATE(), '/// <XRTypeInfo>
Connection=Data Source=(local);uid=pdexpress;
Band=ReportHeader
Label=New Report
Band=Detail
', 'pdexpress');
GO
