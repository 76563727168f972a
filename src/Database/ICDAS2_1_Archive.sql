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

CREATE TABLE UserMaster (
    UserId bigint PRIMARY KEY,
    UserGroupId bigint NULL,
    BranchId int NULL,
    AccessibleBranchId nvarchar(255) NULL,
    UserType nvarchar(5) NULL,
    UserName nvarchar(100) NULL,
    LoginName nvarchar(255) NULL,
    UserPassword nvarchar(255) NULL,
    PasswordFrequency int NULL,
    UserLockCount int NULL,
    UserStatus bit NULL
)
GO

-- The archive's own administrator. Copy Groups and Departments writes 1001 as the creating user,
-- and the first department chosen in Upgrade Database is then proposed prefix 101.
INSERT INTO UserMaster (UserId, UserGroupId, UserName) VALUES (1001, 1001, 'Administrator')
GO

CREATE TABLE UserMasterAuditTrail (
    UserMasterAuditTrailId bigint PRIMARY KEY,
    UserId bigint NULL,
    LogEvent nvarchar(500) NULL,
    LogDateTime datetime NULL
)
GO

CREATE TABLE EquipmentMaster (
    EquipmentMasterId bigint PRIMARY KEY,
    BranchId int NULL,
    EquipmentName nvarchar(100) NULL,
    EquipmentId nvarchar(50) NULL,
    ActiveChannel int NULL,
    EquipmnetLogRate int NULL,
    EquipmentType nvarchar(10) NULL,
    EquipmentStatus bit NULL,
    EquipmentAccessUserName nvarchar(100) NULL,
    Version nvarchar(20) NULL,
    EquipmentLastLogDateTime datetime NULL,
    DoorAccessType nvarchar(20) NULL,
    BiometricIPAddress nvarchar(50) NULL,
    EquipmentAccessUserCode nvarchar(50) NULL,
    BiometricBannerText nvarchar(100) NULL,
    DoorAccessUserNameDisplay bit NULL,
    CreationDate datetime NULL
)
GO

CREATE TABLE EquipmentMasterParameter (
    EquipmentMasterParameterId bigint IDENTITY(1,1) PRIMARY KEY,
    EquipmentMasterId bigint NULL,
    EquipmentType nvarchar(10) NULL,
    ParameterNo int NULL
)
GO

CREATE TABLE EquipmentMasterAuditTrail (
    EquipmentMasterAuditTrailId bigint PRIMARY KEY,
    EquipmentMasterId bigint NULL,
    Parameter nvarchar(150) NULL,
    ParameterOldValue nvarchar(255) NULL,
    ParameterNewValue nvarchar(255) NULL,
    Comments nvarchar(250) NULL,
    UserId bigint NULL,
    AuditTrailDate datetime NULL
)
GO

CREATE TABLE EquipmentMasterAlarmAuditTrail (
    EquipmentMasterAlarmAuditTrailId bigint IDENTITY(1,1) PRIMARY KEY,
    EquipmentMasterId bigint NULL,
    AlarmLogDateTime datetime NULL,
    AlarmEvent nvarchar(1000) NULL,
    AckUserId bigint NULL,
    AckDatetime datetime NULL,
    AckComments nvarchar(1000) NULL,
    ReviewedApprovedStatus tinyint NULL,
    EmailStatus tinyint NULL,
    SMSStatus tinyint NULL,
    AlarmInfo nvarchar(255) NULL
)
GO

CREATE TABLE SMSLog (
    SMSLogId bigint IDENTITY(1,1) PRIMARY KEY,
    EquipmentMasterId bigint NULL,
    SMSDateTime datetime NULL,
    MobileUserName nvarchar(100) NULL,
    MobileNo nvarchar(50) NULL,
    SMSMessage nvarchar(500) NULL,
    SMSStatus int NULL
)
GO

CREATE PROCEDURE BranchMaster_Populate
AS
SELECT BranchId, BranchName FROM BranchMaster ORDER BY BranchName
GO

-- The three log tables of an equipment, named after its EquipmentMasterId.
CREATE PROCEDURE EquipmentMasterLog_CreateTable
    @EquipmentMasterId nvarchar(10)
AS
EXEC('CREATE TABLE EquipmentMasterLog_' + @EquipmentMasterId + ' (EquipmentMasterLogId bigint IDENTITY(1,1) PRIMARY KEY, EquipmentMasterId bigint, LogDateTime datetime, '
    + 'SensorValue1 nvarchar(10), SensorValue2 nvarchar(10), SensorValue3 nvarchar(10), SensorValue4 nvarchar(10), SensorValue5 nvarchar(10), SensorValue6 nvarchar(10), SensorValue7 nvarchar(10), SensorValue8 nvarchar(10), SensorValue9 nvarchar(10), SensorValue10 nvarchar(10), SensorValue11 nvarchar(10), SensorValue12 nvarchar(10), SensorValue13 nvarchar(10), SensorValue14 nvarchar(10), SensorValue15 nvarchar(10), SensorValue16 nvarchar(10), SensorValue17 nvarchar(10), SensorValue18 nvarchar(10), SensorValue19 nvarchar(10), SensorValue20 nvarchar(10),'
    + 'SensorLowerValue1 nvarchar(10), SensorLowerValue2 nvarchar(10), SensorLowerValue3 nvarchar(10), SensorLowerValue4 nvarchar(10), SensorLowerValue5 nvarchar(10), SensorLowerValue6 nvarchar(10), SensorLowerValue7 nvarchar(10), SensorLowerValue8 nvarchar(10), SensorLowerValue9 nvarchar(10), SensorLowerValue10 nvarchar(10), SensorLowerValue11 nvarchar(10), SensorLowerValue12 nvarchar(10), SensorLowerValue13 nvarchar(10), SensorLowerValue14 nvarchar(10), SensorLowerValue15 nvarchar(10), SensorLowerValue16 nvarchar(10), SensorLowerValue17 nvarchar(10), SensorLowerValue18 nvarchar(10), SensorLowerValue19 nvarchar(10), SensorLowerValue20 nvarchar(10),'
    + 'SensorUpperValue1 nvarchar(10), SensorUpperValue2 nvarchar(10), SensorUpperValue3 nvarchar(10), SensorUpperValue4 nvarchar(10), SensorUpperValue5 nvarchar(10), SensorUpperValue6 nvarchar(10), SensorUpperValue7 nvarchar(10), SensorUpperValue8 nvarchar(10), SensorUpperValue9 nvarchar(10), SensorUpperValue10 nvarchar(10), SensorUpperValue11 nvarchar(10), SensorUpperValue12 nvarchar(10), SensorUpperValue13 nvarchar(10), SensorUpperValue14 nvarchar(10), SensorUpperValue15 nvarchar(10), SensorUpperValue16 nvarchar(10), SensorUpperValue17 nvarchar(10), SensorUpperValue18 nvarchar(10), SensorUpperValue19 nvarchar(10), SensorUpperValue20 nvarchar(10),'
    + 'SensorLowerLowerValue1 nvarchar(10), SensorLowerLowerValue2 nvarchar(10), SensorLowerLowerValue3 nvarchar(10), SensorLowerLowerValue4 nvarchar(10), SensorLowerLowerValue5 nvarchar(10), SensorLowerLowerValue6 nvarchar(10), SensorLowerLowerValue7 nvarchar(10), SensorLowerLowerValue8 nvarchar(10), SensorLowerLowerValue9 nvarchar(10), SensorLowerLowerValue10 nvarchar(10), SensorLowerLowerValue11 nvarchar(10), SensorLowerLowerValue12 nvarchar(10), SensorLowerLowerValue13 nvarchar(10), SensorLowerLowerValue14 nvarchar(10), SensorLowerLowerValue15 nvarchar(10), SensorLowerLowerValue16 nvarchar(10), SensorLowerLowerValue17 nvarchar(10), SensorLowerLowerValue18 nvarchar(10), SensorLowerLowerValue19 nvarchar(10), SensorLowerLowerValue20 nvarchar(10),'
    + 'SensorUpperUpperValue1 nvarchar(10), SensorUpperUpperValue2 nvarchar(10), SensorUpperUpperValue3 nvarchar(10), SensorUpperUpperValue4 nvarchar(10), SensorUpperUpperValue5 nvarchar(10), SensorUpperUpperValue6 nvarchar(10), SensorUpperUpperValue7 nvarchar(10), SensorUpperUpperValue8 nvarchar(10), SensorUpperUpperValue9 nvarchar(10), SensorUpperUpperValue10 nvarchar(10), SensorUpperUpperValue11 nvarchar(10), SensorUpperUpperValue12 nvarchar(10), SensorUpperUpperValue13 nvarchar(10), SensorUpperUpperValue14 nvarchar(10), SensorUpperUpperValue15 nvarchar(10), SensorUpperUpperValue16 nvarchar(10), SensorUpperUpperValue17 nvarchar(10), SensorUpperUpperValue18 nvarchar(10), SensorUpperUpperValue19 nvarchar(10), SensorUpperUpperValue20 nvarchar(10),'
    + 'SensorType1 nvarchar(5), SensorType2 nvarchar(5), SensorType3 nvarchar(5), SensorType4 nvarchar(5), SensorType5 nvarchar(5), SensorType6 nvarchar(5), SensorType7 nvarchar(5), SensorType8 nvarchar(5), SensorType9 nvarchar(5), SensorType10 nvarchar(5), SensorType11 nvarchar(5), SensorType12 nvarchar(5), SensorType13 nvarchar(5), SensorType14 nvarchar(5), SensorType15 nvarchar(5), SensorType16 nvarchar(5), SensorType17 nvarchar(5), SensorType18 nvarchar(5), SensorType19 nvarchar(5), SensorType20 nvarchar(5),'
    + 'SensorSetValue1 nvarchar(10), SensorSetValue2 nvarchar(10), SensorSetValue3 nvarchar(10), SensorSetValue4 nvarchar(10), SensorSetValue5 nvarchar(10), SensorSetValue6 nvarchar(10), SensorSetValue7 nvarchar(10), SensorSetValue8 nvarchar(10), SensorSetValue9 nvarchar(10), SensorSetValue10 nvarchar(10), SensorSetValue11 nvarchar(10), SensorSetValue12 nvarchar(10), SensorSetValue13 nvarchar(10), SensorSetValue14 nvarchar(10), SensorSetValue15 nvarchar(10), SensorSetValue16 nvarchar(10), SensorSetValue17 nvarchar(10), SensorSetValue18 nvarchar(10), SensorSetValue19 nvarchar(10), SensorSetValue20 nvarchar(10), ReviewedApprovedStatus tinyint)')
GO

CREATE PROCEDURE EquipmentMasterMovingLog_CreateTable
    @EquipmentMasterId nvarchar(10)
AS
EXEC('CREATE TABLE EquipmentMasterMovingLog_' + @EquipmentMasterId + ' (EquipmentMasterMovingLogId bigint IDENTITY(1,1) PRIMARY KEY, EquipmentMasterId bigint, LogDateTime datetime, '
    + 'SensorValue1 nvarchar(10), SensorValue2 nvarchar(10), SensorValue3 nvarchar(10), SensorValue4 nvarchar(10), SensorValue5 nvarchar(10), SensorValue6 nvarchar(10), SensorValue7 nvarchar(10), SensorValue8 nvarchar(10), SensorValue9 nvarchar(10), SensorValue10 nvarchar(10), SensorValue11 nvarchar(10), SensorValue12 nvarchar(10), SensorValue13 nvarchar(10), SensorValue14 nvarchar(10), SensorValue15 nvarchar(10), SensorValue16 nvarchar(10), SensorValue17 nvarchar(10), SensorValue18 nvarchar(10), SensorValue19 nvarchar(10), SensorValue20 nvarchar(10),'
    + 'SensorLowerValue1 nvarchar(10), SensorLowerValue2 nvarchar(10), SensorLowerValue3 nvarchar(10), SensorLowerValue4 nvarchar(10), SensorLowerValue5 nvarchar(10), SensorLowerValue6 nvarchar(10), SensorLowerValue7 nvarchar(10), SensorLowerValue8 nvarchar(10), SensorLowerValue9 nvarchar(10), SensorLowerValue10 nvarchar(10), SensorLowerValue11 nvarchar(10), SensorLowerValue12 nvarchar(10), SensorLowerValue13 nvarchar(10), SensorLowerValue14 nvarchar(10), SensorLowerValue15 nvarchar(10), SensorLowerValue16 nvarchar(10), SensorLowerValue17 nvarchar(10), SensorLowerValue18 nvarchar(10), SensorLowerValue19 nvarchar(10), SensorLowerValue20 nvarchar(10),'
    + 'SensorUpperValue1 nvarchar(10), SensorUpperValue2 nvarchar(10), SensorUpperValue3 nvarchar(10), SensorUpperValue4 nvarchar(10), SensorUpperValue5 nvarchar(10), SensorUpperValue6 nvarchar(10), SensorUpperValue7 nvarchar(10), SensorUpperValue8 nvarchar(10), SensorUpperValue9 nvarchar(10), SensorUpperValue10 nvarchar(10), SensorUpperValue11 nvarchar(10), SensorUpperValue12 nvarchar(10), SensorUpperValue13 nvarchar(10), SensorUpperValue14 nvarchar(10), SensorUpperValue15 nvarchar(10), SensorUpperValue16 nvarchar(10), SensorUpperValue17 nvarchar(10), SensorUpperValue18 nvarchar(10), SensorUpperValue19 nvarchar(10), SensorUpperValue20 nvarchar(10),'
    + 'SensorLowerLowerValue1 nvarchar(10), SensorLowerLowerValue2 nvarchar(10), SensorLowerLowerValue3 nvarchar(10), SensorLowerLowerValue4 nvarchar(10), SensorLowerLowerValue5 nvarchar(10), SensorLowerLowerValue6 nvarchar(10), SensorLowerLowerValue7 nvarchar(10), SensorLowerLowerValue8 nvarchar(10), SensorLowerLowerValue9 nvarchar(10), SensorLowerLowerValue10 nvarchar(10), SensorLowerLowerValue11 nvarchar(10), SensorLowerLowerValue12 nvarchar(10), SensorLowerLowerValue13 nvarchar(10), SensorLowerLowerValue14 nvarchar(10), SensorLowerLowerValue15 nvarchar(10), SensorLowerLowerValue16 nvarchar(10), SensorLowerLowerValue17 nvarchar(10), SensorLowerLowerValue18 nvarchar(10), SensorLowerLowerValue19 nvarchar(10), SensorLowerLowerValue20 nvarchar(10),'
    + 'SensorUpperUpperValue1 nvarchar(10), SensorUpperUpperValue2 nvarchar(10), SensorUpperUpperValue3 nvarchar(10), SensorUpperUpperValue4 nvarchar(10), SensorUpperUpperValue5 nvarchar(10), SensorUpperUpperValue6 nvarchar(10), SensorUpperUpperValue7 nvarchar(10), SensorUpperUpperValue8 nvarchar(10), SensorUpperUpperValue9 nvarchar(10), SensorUpperUpperValue10 nvarchar(10), SensorUpperUpperValue11 nvarchar(10), SensorUpperUpperValue12 nvarchar(10), SensorUpperUpperValue13 nvarchar(10), SensorUpperUpperValue14 nvarchar(10), SensorUpperUpperValue15 nvarchar(10), SensorUpperUpperValue16 nvarchar(10), SensorUpperUpperValue17 nvarchar(10), SensorUpperUpperValue18 nvarchar(10), SensorUpperUpperValue19 nvarchar(10), SensorUpperUpperValue20 nvarchar(10),'
    + 'SensorType1 nvarchar(5), SensorType2 nvarchar(5), SensorType3 nvarchar(5), SensorType4 nvarchar(5), SensorType5 nvarchar(5), SensorType6 nvarchar(5), SensorType7 nvarchar(5), SensorType8 nvarchar(5), SensorType9 nvarchar(5), SensorType10 nvarchar(5), SensorType11 nvarchar(5), SensorType12 nvarchar(5), SensorType13 nvarchar(5), SensorType14 nvarchar(5), SensorType15 nvarchar(5), SensorType16 nvarchar(5), SensorType17 nvarchar(5), SensorType18 nvarchar(5), SensorType19 nvarchar(5), SensorType20 nvarchar(5),'
    + 'SensorSetValue1 nvarchar(10), SensorSetValue2 nvarchar(10), SensorSetValue3 nvarchar(10), SensorSetValue4 nvarchar(10), SensorSetValue5 nvarchar(10), SensorSetValue6 nvarchar(10), SensorSetValue7 nvarchar(10), SensorSetValue8 nvarchar(10), SensorSetValue9 nvarchar(10), SensorSetValue10 nvarchar(10), SensorSetValue11 nvarchar(10), SensorSetValue12 nvarchar(10), SensorSetValue13 nvarchar(10), SensorSetValue14 nvarchar(10), SensorSetValue15 nvarchar(10), SensorSetValue16 nvarchar(10), SensorSetValue17 nvarchar(10), SensorSetValue18 nvarchar(10), SensorSetValue19 nvarchar(10), SensorSetValue20 nvarchar(10), ReviewedApprovedStatus tinyint)')
GO

CREATE PROCEDURE EquipmentMasterHourlyLog_CreateTable
    @EquipmentMasterId nvarchar(10)
AS
EXEC('CREATE TABLE EquipmentMasterHourlyLog_' + @EquipmentMasterId + ' (EquipmentMasterHourlyLogId bigint IDENTITY(1,1) PRIMARY KEY, EquipmentMasterId bigint, LogDateTime datetime, '
    + 'SensorValue1 nvarchar(10), SensorValue2 nvarchar(10), SensorValue3 nvarchar(10), SensorValue4 nvarchar(10), SensorValue5 nvarchar(10), SensorValue6 nvarchar(10), SensorValue7 nvarchar(10), SensorValue8 nvarchar(10), SensorValue9 nvarchar(10), SensorValue10 nvarchar(10), SensorValue11 nvarchar(10), SensorValue12 nvarchar(10), SensorValue13 nvarchar(10), SensorValue14 nvarchar(10), SensorValue15 nvarchar(10), SensorValue16 nvarchar(10), SensorValue17 nvarchar(10), SensorValue18 nvarchar(10), SensorValue19 nvarchar(10), SensorValue20 nvarchar(10),'
    + 'SensorLowerValue1 nvarchar(10), SensorLowerValue2 nvarchar(10), SensorLowerValue3 nvarchar(10), SensorLowerValue4 nvarchar(10), SensorLowerValue5 nvarchar(10), SensorLowerValue6 nvarchar(10), SensorLowerValue7 nvarchar(10), SensorLowerValue8 nvarchar(10), SensorLowerValue9 nvarchar(10), SensorLowerValue10 nvarchar(10), SensorLowerValue11 nvarchar(10), SensorLowerValue12 nvarchar(10), SensorLowerValue13 nvarchar(10), SensorLowerValue14 nvarchar(10), SensorLowerValue15 nvarchar(10), SensorLowerValue16 nvarchar(10), SensorLowerValue17 nvarchar(10), SensorLowerValue18 nvarchar(10), SensorLowerValue19 nvarchar(10), SensorLowerValue20 nvarchar(10),'
    + 'SensorUpperValue1 nvarchar(10), SensorUpperValue2 nvarchar(10), SensorUpperValue3 nvarchar(10), SensorUpperValue4 nvarchar(10), SensorUpperValue5 nvarchar(10), SensorUpperValue6 nvarchar(10), SensorUpperValue7 nvarchar(10), SensorUpperValue8 nvarchar(10), SensorUpperValue9 nvarchar(10), SensorUpperValue10 nvarchar(10), SensorUpperValue11 nvarchar(10), SensorUpperValue12 nvarchar(10), SensorUpperValue13 nvarchar(10), SensorUpperValue14 nvarchar(10), SensorUpperValue15 nvarchar(10), SensorUpperValue16 nvarchar(10), SensorUpperValue17 nvarchar(10), SensorUpperValue18 nvarchar(10), SensorUpperValue19 nvarchar(10), SensorUpperValue20 nvarchar(10),'
    + 'SensorLowerLowerValue1 nvarchar(10), SensorLowerLowerValue2 nvarchar(10), SensorLowerLowerValue3 nvarchar(10), SensorLowerLowerValue4 nvarchar(10), SensorLowerLowerValue5 nvarchar(10), SensorLowerLowerValue6 nvarchar(10), SensorLowerLowerValue7 nvarchar(10), SensorLowerLowerValue8 nvarchar(10), SensorLowerLowerValue9 nvarchar(10), SensorLowerLowerValue10 nvarchar(10), SensorLowerLowerValue11 nvarchar(10), SensorLowerLowerValue12 nvarchar(10), SensorLowerLowerValue13 nvarchar(10), SensorLowerLowerValue14 nvarchar(10), SensorLowerLowerValue15 nvarchar(10), SensorLowerLowerValue16 nvarchar(10), SensorLowerLowerValue17 nvarchar(10), SensorLowerLowerValue18 nvarchar(10), SensorLowerLowerValue19 nvarchar(10), SensorLowerLowerValue20 nvarchar(10),'
    + 'SensorUpperUpperValue1 nvarchar(10), SensorUpperUpperValue2 nvarchar(10), SensorUpperUpperValue3 nvarchar(10), SensorUpperUpperValue4 nvarchar(10), SensorUpperUpperValue5 nvarchar(10), SensorUpperUpperValue6 nvarchar(10), SensorUpperUpperValue7 nvarchar(10), SensorUpperUpperValue8 nvarchar(10), SensorUpperUpperValue9 nvarchar(10), SensorUpperUpperValue10 nvarchar(10), SensorUpperUpperValue11 nvarchar(10), SensorUpperUpperValue12 nvarchar(10), SensorUpperUpperValue13 nvarchar(10), SensorUpperUpperValue14 nvarchar(10), SensorUpperUpperValue15 nvarchar(10), SensorUpperUpperValue16 nvarchar(10), SensorUpperUpperValue17 nvarchar(10), SensorUpperUpperValue18 nvarchar(10), SensorUpperUpperValue19 nvarchar(10), SensorUpperUpperValue20 nvarchar(10),'
    + 'SensorType1 nvarchar(5), SensorType2 nvarchar(5), SensorType3 nvarchar(5), SensorType4 nvarchar(5), SensorType5 nvarchar(5), SensorType6 nvarchar(5), SensorType7 nvarchar(5), SensorType8 nvarchar(5), SensorType9 nvarchar(5), SensorType10 nvarchar(5), SensorType11 nvarchar(5), SensorType12 nvarchar(5), SensorType13 nvarchar(5), SensorType14 nvarchar(5), SensorType15 nvarchar(5), SensorType16 nvarchar(5), SensorType17 nvarchar(5), SensorType18 nvarchar(5), SensorType19 nvarchar(5), SensorType20 nvarchar(5),'
    + 'SensorSetValue1 nvarchar(10), SensorSetValue2 nvarchar(10), SensorSetValue3 nvarchar(10), SensorSetValue4 nvarchar(10), SensorSetValue5 nvarchar(10), SensorSetValue6 nvarchar(10), SensorSetValue7 nvarchar(10), SensorSetValue8 nvarchar(10), SensorSetValue9 nvarchar(10), SensorSetValue10 nvarchar(10), SensorSetValue11 nvarchar(10), SensorSetValue12 nvarchar(10), SensorSetValue13 nvarchar(10), SensorSetValue14 nvarchar(10), SensorSetValue15 nvarchar(10), SensorSetValue16 nvarchar(10), SensorSetValue17 nvarchar(10), SensorSetValue18 nvarchar(10), SensorSetValue19 nvarchar(10), SensorSetValue20 nvarchar(10), ReviewedApprovedStatus tinyint)')
GO

-- One parameter a channel of the equipment.
CREATE PROCEDURE EquipmentMasterParameter_CreateList
    @EquipmentMasterId bigint,
    @EquipmentType nvarchar(10)
AS
WITH Channels (ParameterNo) AS (
    SELECT 1
    UNION ALL
    SELECT ParameterNo + 1 FROM Channels
    WHERE ParameterNo < (SELECT ActiveChannel FROM EquipmentMaster WHERE EquipmentMasterId = @EquipmentMasterId)
)
INSERT INTO EquipmentMasterParameter (EquipmentMasterId, EquipmentType, ParameterNo)
SELECT @EquipmentMasterId, @EquipmentType, ParameterNo FROM Channels
GO

CREATE PROCEDURE SMSLog_ManageTestSMS
    @EquipmentMasterId bigint,
    @SMSDateTime datetime,
    @MobileUserName nvarchar(100),
    @MobileNo nvarchar(50),
    @SMSMessage nvarchar(500),
    @SMSStatus int
AS
INSERT INTO SMSLog (EquipmentMasterId, SMSDateTime, MobileUserName, MobileNo, SMSMessage, SMSStatus)
VALUES (@EquipmentMasterId, @SMSDateTime, @MobileUserName, @MobileNo, @SMSMessage, @SMSStatus)
GO

CREATE TABLE UserAuditTrail (
    UserAuditTrailId bigint IDENTITY(1,1) PRIMARY KEY,
    UserId bigint NULL,
    LogEvent nvarchar(500) NULL,
    LogDateTime datetime NULL
)
GO

CREATE TABLE SMSAuditTrail (
    SMSAuditTrailId bigint IDENTITY(1,1) PRIMARY KEY,
    EquipmentMasterId bigint NULL,
    SMSDateTime datetime NULL,
    MobileNo nvarchar(50) NULL,
    SMSMessage nvarchar(500) NULL
)
GO

CREATE TABLE EmailLog (
    EmailLogId bigint IDENTITY(1,1) PRIMARY KEY,
    EquipmentMasterId bigint NULL,
    EmailDateTime datetime NULL,
    EmailFromAddress nvarchar(255) NULL,
    EmailToAddress nvarchar(255) NULL,
    EmailSubject nvarchar(255) NULL,
    EmailMessage nvarchar(1000) NULL,
    EmailStatus int NULL
)
GO

CREATE TABLE DeviceMasterAlarmLog (
    DeviceMasterAlarmLogId bigint IDENTITY(1,1) PRIMARY KEY,
    DeviceMasterId bigint NULL,
    AlarmLogDateTime datetime NULL,
    AlarmEvent nvarchar(1000) NULL,
    AlarmType int NULL,
    AlarmStatus int NULL,
    Comments nvarchar(1000) NULL,
    ReviewedApprovedStatus int NULL
)
GO

CREATE PROCEDURE EquipmentMaster_Populate
AS
SELECT EquipmentMasterId, EquipmentName FROM EquipmentMaster ORDER BY EquipmentName
GO

CREATE PROCEDURE DeviceMasterAlarmLog_Manage
    @DeviceMasterId bigint,
    @AlarmLogDateTime datetime,
    @AlarmEvent nvarchar(1000),
    @AlarmType int,
    @AlarmStatus int,
    @Comments nvarchar(1000),
    @ReviewedApprovedStatus int
AS
INSERT INTO DeviceMasterAlarmLog (DeviceMasterId, AlarmLogDateTime, AlarmEvent, AlarmType, AlarmStatus, Comments, ReviewedApprovedStatus)
VALUES (@DeviceMasterId, @AlarmLogDateTime, @AlarmEvent, @AlarmType, @AlarmStatus, @Comments, @ReviewedApprovedStatus)
GO

-- A data log row imported from Excel, into the equipment's own log table.
CREATE PROCEDURE EquipmentMasterLog_Manage
    @EquipmentMasterId bigint,
    @LogDateTime datetime,
    @SensorValue1 nvarchar(10), @SensorValue2 nvarchar(10), @SensorValue3 nvarchar(10), @SensorValue4 nvarchar(10), @SensorValue5 nvarchar(10), @SensorValue6 nvarchar(10), @SensorValue7 nvarchar(10), @SensorValue8 nvarchar(10), @SensorValue9 nvarchar(10), @SensorValue10 nvarchar(10), @SensorValue11 nvarchar(10), @SensorValue12 nvarchar(10), @SensorValue13 nvarchar(10), @SensorValue14 nvarchar(10), @SensorValue15 nvarchar(10), @SensorValue16 nvarchar(10), @SensorValue17 nvarchar(10), @SensorValue18 nvarchar(10), @SensorValue19 nvarchar(10), @SensorValue20 nvarchar(10),
    @SensorLowerValue1 nvarchar(10), @SensorLowerValue2 nvarchar(10), @SensorLowerValue3 nvarchar(10), @SensorLowerValue4 nvarchar(10), @SensorLowerValue5 nvarchar(10), @SensorLowerValue6 nvarchar(10), @SensorLowerValue7 nvarchar(10), @SensorLowerValue8 nvarchar(10), @SensorLowerValue9 nvarchar(10), @SensorLowerValue10 nvarchar(10), @SensorLowerValue11 nvarchar(10), @SensorLowerValue12 nvarchar(10), @SensorLowerValue13 nvarchar(10), @SensorLowerValue14 nvarchar(10), @SensorLowerValue15 nvarchar(10), @SensorLowerValue16 nvarchar(10), @SensorLowerValue17 nvarchar(10), @SensorLowerValue18 nvarchar(10), @SensorLowerValue19 nvarchar(10), @SensorLowerValue20 nvarchar(10),
    @SensorUpperValue1 nvarchar(10), @SensorUpperValue2 nvarchar(10), @SensorUpperValue3 nvarchar(10), @SensorUpperValue4 nvarchar(10), @SensorUpperValue5 nvarchar(10), @SensorUpperValue6 nvarchar(10), @SensorUpperValue7 nvarchar(10), @SensorUpperValue8 nvarchar(10), @SensorUpperValue9 nvarchar(10), @SensorUpperValue10 nvarchar(10), @SensorUpperValue11 nvarchar(10), @SensorUpperValue12 nvarchar(10), @SensorUpperValue13 nvarchar(10), @SensorUpperValue14 nvarchar(10), @SensorUpperValue15 nvarchar(10), @SensorUpperValue16 nvarchar(10), @SensorUpperValue17 nvarchar(10), @SensorUpperValue18 nvarchar(10), @SensorUpperValue19 nvarchar(10), @SensorUpperValue20 nvarchar(10),
    @SensorLowerLowerValue1 nvarchar(10), @SensorLowerLowerValue2 nvarchar(10), @SensorLowerLowerValue3 nvarchar(10), @SensorLowerLowerValue4 nvarchar(10), @SensorLowerLowerValue5 nvarchar(10), @SensorLowerLowerValue6 nvarchar(10), @SensorLowerLowerValue7 nvarchar(10), @SensorLowerLowerValue8 nvarchar(10), @SensorLowerLowerValue9 nvarchar(10), @SensorLowerLowerValue10 nvarchar(10), @SensorLowerLowerValue11 nvarchar(10), @SensorLowerLowerValue12 nvarchar(10), @SensorLowerLowerValue13 nvarchar(10), @SensorLowerLowerValue14 nvarchar(10), @SensorLowerLowerValue15 nvarchar(10), @SensorLowerLowerValue16 nvarchar(10), @SensorLowerLowerValue17 nvarchar(10), @SensorLowerLowerValue18 nvarchar(10), @SensorLowerLowerValue19 nvarchar(10), @SensorLowerLowerValue20 nvarchar(10),
    @SensorUpperUpperValue1 nvarchar(10), @SensorUpperUpperValue2 nvarchar(10), @SensorUpperUpperValue3 nvarchar(10), @SensorUpperUpperValue4 nvarchar(10), @SensorUpperUpperValue5 nvarchar(10), @SensorUpperUpperValue6 nvarchar(10), @SensorUpperUpperValue7 nvarchar(10), @SensorUpperUpperValue8 nvarchar(10), @SensorUpperUpperValue9 nvarchar(10), @SensorUpperUpperValue10 nvarchar(10), @SensorUpperUpperValue11 nvarchar(10), @SensorUpperUpperValue12 nvarchar(10), @SensorUpperUpperValue13 nvarchar(10), @SensorUpperUpperValue14 nvarchar(10), @SensorUpperUpperValue15 nvarchar(10), @SensorUpperUpperValue16 nvarchar(10), @SensorUpperUpperValue17 nvarchar(10), @SensorUpperUpperValue18 nvarchar(10), @SensorUpperUpperValue19 nvarchar(10), @SensorUpperUpperValue20 nvarchar(10),
    @SensorType1 nvarchar(5), @SensorType2 nvarchar(5), @SensorType3 nvarchar(5), @SensorType4 nvarchar(5), @SensorType5 nvarchar(5), @SensorType6 nvarchar(5), @SensorType7 nvarchar(5), @SensorType8 nvarchar(5), @SensorType9 nvarchar(5), @SensorType10 nvarchar(5), @SensorType11 nvarchar(5), @SensorType12 nvarchar(5), @SensorType13 nvarchar(5), @SensorType14 nvarchar(5), @SensorType15 nvarchar(5), @SensorType16 nvarchar(5), @SensorType17 nvarchar(5), @SensorType18 nvarchar(5), @SensorType19 nvarchar(5), @SensorType20 nvarchar(5),
    @SensorSetValue1 nvarchar(10), @SensorSetValue2 nvarchar(10), @SensorSetValue3 nvarchar(10), @SensorSetValue4 nvarchar(10), @SensorSetValue5 nvarchar(10), @SensorSetValue6 nvarchar(10), @SensorSetValue7 nvarchar(10), @SensorSetValue8 nvarchar(10), @SensorSetValue9 nvarchar(10), @SensorSetValue10 nvarchar(10), @SensorSetValue11 nvarchar(10), @SensorSetValue12 nvarchar(10), @SensorSetValue13 nvarchar(10), @SensorSetValue14 nvarchar(10), @SensorSetValue15 nvarchar(10), @SensorSetValue16 nvarchar(10), @SensorSetValue17 nvarchar(10), @SensorSetValue18 nvarchar(10), @SensorSetValue19 nvarchar(10), @SensorSetValue20 nvarchar(10),
    @ReturnMessage nvarchar(255) = '',
    @ReturnCode int = 0
AS
DECLARE @Sql nvarchar(max)
SET @Sql = 'INSERT INTO EquipmentMasterLog_' + CAST(@EquipmentMasterId AS nvarchar(20)) + ' (EquipmentMasterId, LogDateTime, '
    + 'SensorValue1, SensorValue2, SensorValue3, SensorValue4, SensorValue5, SensorValue6, SensorValue7, SensorValue8, SensorValue9, SensorValue10, SensorValue11, SensorValue12, SensorValue13, SensorValue14, SensorValue15, SensorValue16, SensorValue17, SensorValue18, SensorValue19, SensorValue20, '
    + 'SensorLowerValue1, SensorLowerValue2, SensorLowerValue3, SensorLowerValue4, SensorLowerValue5, SensorLowerValue6, SensorLowerValue7, SensorLowerValue8, SensorLowerValue9, SensorLowerValue10, SensorLowerValue11, SensorLowerValue12, SensorLowerValue13, SensorLowerValue14, SensorLowerValue15, SensorLowerValue16, SensorLowerValue17, SensorLowerValue18, SensorLowerValue19, SensorLowerValue20, '
    + 'SensorUpperValue1, SensorUpperValue2, SensorUpperValue3, SensorUpperValue4, SensorUpperValue5, SensorUpperValue6, SensorUpperValue7, SensorUpperValue8, SensorUpperValue9, SensorUpperValue10, SensorUpperValue11, SensorUpperValue12, SensorUpperValue13, SensorUpperValue14, SensorUpperValue15, SensorUpperValue16, SensorUpperValue17, SensorUpperValue18, SensorUpperValue19, SensorUpperValue20, '
    + 'SensorLowerLowerValue1, SensorLowerLowerValue2, SensorLowerLowerValue3, SensorLowerLowerValue4, SensorLowerLowerValue5, SensorLowerLowerValue6, SensorLowerLowerValue7, SensorLowerLowerValue8, SensorLowerLowerValue9, SensorLowerLowerValue10, SensorLowerLowerValue11, SensorLowerLowerValue12, SensorLowerLowerValue13, SensorLowerLowerValue14, SensorLowerLowerValue15, SensorLowerLowerValue16, SensorLowerLowerValue17, SensorLowerLowerValue18, SensorLowerLowerValue19, SensorLowerLowerValue20, '
    + 'SensorUpperUpperValue1, SensorUpperUpperValue2, SensorUpperUpperValue3, SensorUpperUpperValue4, SensorUpperUpperValue5, SensorUpperUpperValue6, SensorUpperUpperValue7, SensorUpperUpperValue8, SensorUpperUpperValue9, SensorUpperUpperValue10, SensorUpperUpperValue11, SensorUpperUpperValue12, SensorUpperUpperValue13, SensorUpperUpperValue14, SensorUpperUpperValue15, SensorUpperUpperValue16, SensorUpperUpperValue17, SensorUpperUpperValue18, SensorUpperUpperValue19, SensorUpperUpperValue20, '
    + 'SensorType1, SensorType2, SensorType3, SensorType4, SensorType5, SensorType6, SensorType7, SensorType8, SensorType9, SensorType10, SensorType11, SensorType12, SensorType13, SensorType14, SensorType15, SensorType16, SensorType17, SensorType18, SensorType19, SensorType20, '
    + 'SensorSetValue1, SensorSetValue2, SensorSetValue3, SensorSetValue4, SensorSetValue5, SensorSetValue6, SensorSetValue7, SensorSetValue8, SensorSetValue9, SensorSetValue10, SensorSetValue11, SensorSetValue12, SensorSetValue13, SensorSetValue14, SensorSetValue15, SensorSetValue16, SensorSetValue17, SensorSetValue18, SensorSetValue19, SensorSetValue20, '
    + 'ReviewedApprovedStatus) VALUES (' + CAST(@EquipmentMasterId AS nvarchar(20)) + ', ''' + CONVERT(nvarchar(23), @LogDateTime, 121) + ''''
    + ', ''' + @SensorValue1 + '''' + ', ''' + @SensorValue2 + '''' + ', ''' + @SensorValue3 + '''' + ', ''' + @SensorValue4 + '''' + ', ''' + @SensorValue5 + '''' + ', ''' + @SensorValue6 + '''' + ', ''' + @SensorValue7 + '''' + ', ''' + @SensorValue8 + '''' + ', ''' + @SensorValue9 + '''' + ', ''' + @SensorValue10 + '''' + ', ''' + @SensorValue11 + '''' + ', ''' + @SensorValue12 + '''' + ', ''' + @SensorValue13 + '''' + ', ''' + @SensorValue14 + '''' + ', ''' + @SensorValue15 + '''' + ', ''' + @SensorValue16 + '''' + ', ''' + @SensorValue17 + '''' + ', ''' + @SensorValue18 + '''' + ', ''' + @SensorValue19 + '''' + ', ''' + @SensorValue20 + ''''
    + ', ''' + @SensorLowerValue1 + '''' + ', ''' + @SensorLowerValue2 + '''' + ', ''' + @SensorLowerValue3 + '''' + ', ''' + @SensorLowerValue4 + '''' + ', ''' + @SensorLowerValue5 + '''' + ', ''' + @SensorLowerValue6 + '''' + ', ''' + @SensorLowerValue7 + '''' + ', ''' + @SensorLowerValue8 + '''' + ', ''' + @SensorLowerValue9 + '''' + ', ''' + @SensorLowerValue10 + '''' + ', ''' + @SensorLowerValue11 + '''' + ', ''' + @SensorLowerValue12 + '''' + ', ''' + @SensorLowerValue13 + '''' + ', ''' + @SensorLowerValue14 + '''' + ', ''' + @SensorLowerValue15 + '''' + ', ''' + @SensorLowerValue16 + '''' + ', ''' + @SensorLowerValue17 + '''' + ', ''' + @SensorLowerValue18 + '''' + ', ''' + @SensorLowerValue19 + '''' + ', ''' + @SensorLowerValue20 + ''''
    + ', ''' + @SensorUpperValue1 + '''' + ', ''' + @SensorUpperValue2 + '''' + ', ''' + @SensorUpperValue3 + '''' + ', ''' + @SensorUpperValue4 + '''' + ', ''' + @SensorUpperValue5 + '''' + ', ''' + @SensorUpperValue6 + '''' + ', ''' + @SensorUpperValue7 + '''' + ', ''' + @SensorUpperValue8 + '''' + ', ''' + @SensorUpperValue9 + '''' + ', ''' + @SensorUpperValue10 + '''' + ', ''' + @SensorUpperValue11 + '''' + ', ''' + @SensorUpperValue12 + '''' + ', ''' + @SensorUpperValue13 + '''' + ', ''' + @SensorUpperValue14 + '''' + ', ''' + @SensorUpperValue15 + '''' + ', ''' + @SensorUpperValue16 + '''' + ', ''' + @SensorUpperValue17 + '''' + ', ''' + @SensorUpperValue18 + '''' + ', ''' + @SensorUpperValue19 + '''' + ', ''' + @SensorUpperValue20 + ''''
    + ', ''' + @SensorLowerLowerValue1 + '''' + ', ''' + @SensorLowerLowerValue2 + '''' + ', ''' + @SensorLowerLowerValue3 + '''' + ', ''' + @SensorLowerLowerValue4 + '''' + ', ''' + @SensorLowerLowerValue5 + '''' + ', ''' + @SensorLowerLowerValue6 + '''' + ', ''' + @SensorLowerLowerValue7 + '''' + ', ''' + @SensorLowerLowerValue8 + '''' + ', ''' + @SensorLowerLowerValue9 + '''' + ', ''' + @SensorLowerLowerValue10 + '''' + ', ''' + @SensorLowerLowerValue11 + '''' + ', ''' + @SensorLowerLowerValue12 + '''' + ', ''' + @SensorLowerLowerValue13 + '''' + ', ''' + @SensorLowerLowerValue14 + '''' + ', ''' + @SensorLowerLowerValue15 + '''' + ', ''' + @SensorLowerLowerValue16 + '''' + ', ''' + @SensorLowerLowerValue17 + '''' + ', ''' + @SensorLowerLowerValue18 + '''' + ', ''' + @SensorLowerLowerValue19 + '''' + ', ''' + @SensorLowerLowerValue20 + ''''
    + ', ''' + @SensorUpperUpperValue1 + '''' + ', ''' + @SensorUpperUpperValue2 + '''' + ', ''' + @SensorUpperUpperValue3 + '''' + ', ''' + @SensorUpperUpperValue4 + '''' + ', ''' + @SensorUpperUpperValue5 + '''' + ', ''' + @SensorUpperUpperValue6 + '''' + ', ''' + @SensorUpperUpperValue7 + '''' + ', ''' + @SensorUpperUpperValue8 + '''' + ', ''' + @SensorUpperUpperValue9 + '''' + ', ''' + @SensorUpperUpperValue10 + '''' + ', ''' + @SensorUpperUpperValue11 + '''' + ', ''' + @SensorUpperUpperValue12 + '''' + ', ''' + @SensorUpperUpperValue13 + '''' + ', ''' + @SensorUpperUpperValue14 + '''' + ', ''' + @SensorUpperUpperValue15 + '''' + ', ''' + @SensorUpperUpperValue16 + '''' + ', ''' + @SensorUpperUpperValue17 + '''' + ', ''' + @SensorUpperUpperValue18 + '''' + ', ''' + @SensorUpperUpperValue19 + '''' + ', ''' + @SensorUpperUpperValue20 + ''''
    + ', ''' + @SensorType1 + '''' + ', ''' + @SensorType2 + '''' + ', ''' + @SensorType3 + '''' + ', ''' + @SensorType4 + '''' + ', ''' + @SensorType5 + '''' + ', ''' + @SensorType6 + '''' + ', ''' + @SensorType7 + '''' + ', ''' + @SensorType8 + '''' + ', ''' + @SensorType9 + '''' + ', ''' + @SensorType10 + '''' + ', ''' + @SensorType11 + '''' + ', ''' + @SensorType12 + '''' + ', ''' + @SensorType13 + '''' + ', ''' + @SensorType14 + '''' + ', ''' + @SensorType15 + '''' + ', ''' + @SensorType16 + '''' + ', ''' + @SensorType17 + '''' + ', ''' + @SensorType18 + '''' + ', ''' + @SensorType19 + '''' + ', ''' + @SensorType20 + ''''
    + ', ''' + @SensorSetValue1 + '''' + ', ''' + @SensorSetValue2 + '''' + ', ''' + @SensorSetValue3 + '''' + ', ''' + @SensorSetValue4 + '''' + ', ''' + @SensorSetValue5 + '''' + ', ''' + @SensorSetValue6 + '''' + ', ''' + @SensorSetValue7 + '''' + ', ''' + @SensorSetValue8 + '''' + ', ''' + @SensorSetValue9 + '''' + ', ''' + @SensorSetValue10 + '''' + ', ''' + @SensorSetValue11 + '''' + ', ''' + @SensorSetValue12 + '''' + ', ''' + @SensorSetValue13 + '''' + ', ''' + @SensorSetValue14 + '''' + ', ''' + @SensorSetValue15 + '''' + ', ''' + @SensorSetValue16 + '''' + ', ''' + @SensorSetValue17 + '''' + ', ''' + @SensorSetValue18 + '''' + ', ''' + @SensorSetValue19 + '''' + ', ''' + @SensorSetValue20 + ''''
    + ', 0)'
EXEC(@Sql)
GO
