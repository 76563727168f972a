-- The archive database (strArchiveDBName): what the upgrade writes into it, and the procedures it
-- runs there.

CREATE TABLE BusinessUnit (
    BusinessUnitId int IDENTITY(1,1) PRIMARY KEY,
    CompanyId int NULL,
    BusinessUnitName nvarchar(100) NULL,
    UserId bigint NULL,
    CreationDate datetime NULL,
    SoftKey nvarchar(100) NULL,
    ActivationKey nvarchar(255) NULL,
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

CREATE PROCEDURE BusinessUnit_Manage
    @BusinessUnitId int,
    @BusinessUnitName nvarchar(100),
    @ActivationKey nvarchar(255),
    @SoftKey nvarchar(100),
    @ServiceRestart bit,
    @CompanyId int,
    @UserId bigint
AS
INSERT INTO BusinessUnit (CompanyId, BusinessUnitName, UserId, CreationDate, SoftKey, ActivationKey, ServiceRestart)
VALUES (@CompanyId, @BusinessUnitName, @UserId, getdate(), @SoftKey, @ActivationKey, @ServiceRestart)
GO

CREATE PROCEDURE BranchMaster_Manage
    @BranchId int,
    @BranchName nvarchar(100),
    @BusinessUnitId int,
    @HeaderNote nvarchar(255),
    @FooterNote nvarchar(255),
    @ArchiveMonth int,
    @EmailAlertDelay int,
    @EmailSystem bit,
    @EmailTime datetime,
    @EmailAddress nvarchar(255),
    @SupervisorEmailAddress nvarchar(255),
    @SMSAlertDelay int,
    @SMSSystem bit,
    @MobileNo nvarchar(50),
    @MobileUserName nvarchar(100),
    @ArchiveEmailReminderDate datetime,
    @UserId bigint
AS
INSERT INTO BranchMaster (BranchName, BusinessUnitId, HeaderNote, FooterNote, ArchiveMonth, EmailAlertDelay, EmailSystem, EmailTime,
    EmailAddress, SupervisorEmailAddress, SMSAlertDelay, SMSSystem, MobileNo, MobileUserName, ArchiveEmailReminderDate, UserId)
VALUES (@BranchName, @BusinessUnitId, @HeaderNote, @FooterNote, @ArchiveMonth, @EmailAlertDelay, @EmailSystem, @EmailTime,
    @EmailAddress, @SupervisorEmailAddress, @SMSAlertDelay, @SMSSystem, @MobileNo, @MobileUserName, @ArchiveEmailReminderDate, @UserId)
GO
