-- The working database (strDatabaseName, named in Server.ini): the tables and procedures that the
-- program's jobs read from it.

CREATE TABLE ApplicationSetup (
    CompanyName nvarchar(100) NULL,
    CompanyCode nvarchar(20) NULL,
    HeaderNote nvarchar(255) NULL,
    FooterNote nvarchar(255) NULL,
    ReportDisplayDateTime nvarchar(50) NULL,
    CompanyAlias nvarchar(50) NULL,
    LogOutTime int NULL
)
GO

CREATE TABLE BusinessUnit (
    BusinessUnitId int IDENTITY(1,1) PRIMARY KEY,
    CompanyId int NULL,
    BusinessUnitName nvarchar(100) NULL,
    UserId bigint NULL,
    CreationDate datetime NULL,
    CMDate datetime NULL,
    SoftKey nvarchar(100) NULL,
    ActivationKey nvarchar(255) NULL,
    ActivationRemainingTime int NULL,
    ServiceRestart bit NULL
)
GO

CREATE TABLE BranchMaster (
    BranchId int IDENTITY(1,1) PRIMARY KEY,
    BranchName nvarchar(100) NULL,
    BusinessUnitId int NULL,
    HeaderNote nvarchar(255) NULL,
    FooterNote nvarchar(255) NULL,
    ArchiveMonth int NULL,
    EmailAlertDelay int NULL,
    EmailSystem bit NULL,
    EmailTime datetime NULL,
    EmailAddress nvarchar(255) NULL,
    SupervisorEmailAddress nvarchar(255) NULL,
    SMSAlertDelay int NULL,
    SMSSystem bit NULL,
    MobileNo nvarchar(50) NULL,
    MobileUserName nvarchar(100) NULL,
    ArchiveEmailReminderDate datetime NULL,
    UserId bigint NULL
)
GO
