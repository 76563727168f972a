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

-- What the Data Log, Alarm Log and audit trail screens read here.
CREATE TABLE UserMaster (
    UserId bigint PRIMARY KEY,
    UserGroupId bigint NULL,
    BranchId int NULL,
    UserName nvarchar(100) NULL,
    LoginName nvarchar(255) NULL,
    UserPassword nvarchar(255) NULL,
    UserStatus bit NULL
)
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
    EquipmentType nvarchar(10) NULL,
    Version nvarchar(20) NULL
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
    ReviewedApprovedStatus tinyint NULL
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

-- The ids of a comma-separated list, as a table.
CREATE FUNCTION CSVTOTable (@List nvarchar(max))
RETURNS TABLE
AS
RETURN (SELECT CAST(value AS bigint) AS Id FROM STRING_SPLIT(@List, ','))
GO

CREATE PROCEDURE UserMaster_Populate
AS
SELECT UserId, LoginName FROM UserMaster ORDER BY UserId
GO

CREATE PROCEDURE EquipmentMaster_ListData
    @EquipmentMasterId bigint
AS
SELECT EquipmentMasterId, EquipmentName, EquipmentType AS EquipmentTypeGroup, Version, ActiveChannel AS ParameterNo
FROM EquipmentMaster WHERE EquipmentMasterId = @EquipmentMasterId
GO

-- The report procedures: a date range, then the filters the screens pass; an empty filter, or -1
-- for a status, takes all.
CREATE PROCEDURE UserAuditTrail_Rpt
    @FromDate datetime,
    @ToDate datetime,
    @UserId nvarchar(20),
    @Filter nvarchar(255) = ''
AS
SELECT UserMasterAuditTrailId, UserId, LogDateTime, LogEvent FROM UserMasterAuditTrail
WHERE LogDateTime BETWEEN @FromDate AND @ToDate AND (@UserId = '' OR UserId = @UserId) AND LogEvent LIKE '%' + @Filter + '%'
ORDER BY LogDateTime
GO

CREATE PROCEDURE EquipmentMasterAuditTrail_Rpt
    @FromDate datetime,
    @ToDate datetime,
    @BranchId int,
    @UserId nvarchar(20),
    @EquipmentMasterId nvarchar(20),
    @Filter nvarchar(255) = ''
AS
SELECT EAT.EquipmentMasterAuditTrailId, EAT.EquipmentMasterId, EAT.AuditTrailDate AS LogDateTime, EAT.Parameter, EAT.ParameterOldValue AS OldValue,
    EAT.ParameterNewValue, EAT.Comments, EAT.UserId, UM.LoginName
FROM EquipmentMasterAuditTrail EAT LEFT OUTER JOIN UserMaster UM ON EAT.UserId = UM.UserId
WHERE EAT.AuditTrailDate BETWEEN @FromDate AND @ToDate AND (@UserId = '' OR EAT.UserId = @UserId)
    AND (@EquipmentMasterId = '' OR EAT.EquipmentMasterId = @EquipmentMasterId) AND EAT.Parameter LIKE '%' + @Filter + '%'
ORDER BY EAT.AuditTrailDate
GO

CREATE PROCEDURE AlarmAuditTrail_rpt
    @FromDate datetime,
    @ToDate datetime,
    @BranchId int,
    @UserId nvarchar(20),
    @EquipmentMasterId nvarchar(20),
    @Filter nvarchar(255) = '',
    @ReviewedApprovedStatus int = -1
AS
SELECT AAT.EquipmentMasterAlarmAuditTrailId, AAT.EquipmentMasterId, AAT.AlarmLogDateTime, AAT.AlarmEvent, AAT.AckUserId AS UserId, UM.LoginName AS UserName,
    AAT.AckDatetime, AAT.AckComments, AAT.ReviewedApprovedStatus
FROM EquipmentMasterAlarmAuditTrail AAT LEFT OUTER JOIN UserMaster UM ON AAT.AckUserId = UM.UserId
WHERE AAT.AlarmLogDateTime BETWEEN @FromDate AND @ToDate AND (@UserId = '' OR AAT.AckUserId = @UserId)
    AND (@EquipmentMasterId = '' OR AAT.EquipmentMasterId = @EquipmentMasterId) AND AAT.AlarmEvent LIKE '%' + @Filter + '%'
    AND (@ReviewedApprovedStatus = -1 OR AAT.ReviewedApprovedStatus = @ReviewedApprovedStatus)
ORDER BY AAT.AlarmLogDateTime
GO

CREATE PROCEDURE EmailLog_Rpt
    @FromDate datetime,
    @ToDate datetime,
    @BranchId int,
    @EquipmentMasterId nvarchar(20),
    @Filter nvarchar(255) = ''
AS
SELECT EmailLogId, EquipmentMasterId, EmailDateTime, EmailFromAddress, EmailToAddress, EmailSubject, EmailMessage, EmailStatus FROM EmailLog
WHERE EmailDateTime BETWEEN @FromDate AND @ToDate AND (@EquipmentMasterId = '' OR EquipmentMasterId = @EquipmentMasterId)
    AND EmailToAddress LIKE '%' + @Filter + '%'
ORDER BY EmailDateTime
GO

CREATE PROCEDURE SMSLog_Rpt
    @FromDate datetime,
    @ToDate datetime,
    @BranchId int,
    @EquipmentMasterId nvarchar(20),
    @Filter nvarchar(255) = '',
    @SMSStatus int = -1
AS
SELECT SMSLogId, EquipmentMasterId, SMSDateTime, MobileUserName, MobileNo, SMSMessage, SMSStatus FROM SMSLog
WHERE SMSDateTime BETWEEN @FromDate AND @ToDate AND (@EquipmentMasterId = '' OR EquipmentMasterId = @EquipmentMasterId)
    AND MobileNo LIKE '%' + @Filter + '%' AND (@SMSStatus = -1 OR SMSStatus = @SMSStatus)
ORDER BY SMSDateTime
GO
