-- A database of the older version, as the Restore Database job takes it in and the Upgrade
-- Database job reads it: an Administrator and two users with audit trails, equipment CI (code 1)
-- and HC (code 2, two rows a reading with one LogDateTime), with parameters, data log, audit trail,
-- alarms and SMS.

CREATE TABLE UserMaster (UserId int PRIMARY KEY, UserName nvarchar(100), LoginName nvarchar(100), UserPassword nvarchar(100), GroupId int,
    Comments nvarchar(255), UserStatus bit, UserFirstLogin bit, UserPasswordChangeDate datetime, PasswordChangeDuration int, LoginStatus bit)
INSERT INTO UserMaster VALUES (1, 'Administrator', 'admin', 'admin', 0, '', 1, 0, '2026-01-01 00:00:00', 90, 0)
INSERT INTO UserMaster VALUES (2, 'Operator One', 'op1', 'pass1', 0, '', 1, 0, '2026-01-01 00:00:00', 30, 0)
INSERT INTO UserMaster VALUES (3, 'Supervisor', 'sup', 'pass2', 2, '', 0, 0, '2026-01-01 00:00:00', 60, 0)

CREATE TABLE UserAuditTrail (UserAuditTrailId int PRIMARY KEY, UserId int, Event nvarchar(255), LogDateTime datetime)
INSERT INTO UserAuditTrail VALUES (11, 2, 'Login', '2026-11-02 08:00:00')
INSERT INTO UserAuditTrail VALUES (12, 2, 'Logout', '2026-11-02 17:00:00')
INSERT INTO UserAuditTrail VALUES (13, 3, 'Login', '2026-11-03 09:00:00')

CREATE TABLE EquipmentCodeMaster (EquipmentType int, EquipmentCode nvarchar(10))
INSERT INTO EquipmentCodeMaster VALUES (1, 'CI')
INSERT INTO EquipmentCodeMaster VALUES (2, 'HC')

CREATE TABLE EquipmentMaster (EquipmentId int PRIMARY KEY, EquipmentName nvarchar(100), EquipmentIPAddress nvarchar(50), DoorAccessIpAddress nvarchar(50),
    DoorAccessId int, EquipmentCode nvarchar(10), EquipmentType int, NoOfParameter int, NoOfSensors int, EquipmentLogRate int, Description nvarchar(255),
    EquipmentPLCID nvarchar(20), EquipmentPLCVersion nvarchar(20), Status bit, CoolingStatus bit)
INSERT INTO EquipmentMaster VALUES (1, 'Incubator', '10.0.0.11', '', 0, 'CI', 1, 1, 2, 5, '', '1', '410', 1, 0)
INSERT INTO EquipmentMaster VALUES (2, 'Humidity Chamber', '10.0.0.12', '', 0, 'HCL1', 2, 2, 4, 5, '', '2', '410', 1, 0)

CREATE TABLE EquipmentMasterParameter (EquipmentMasterParameterId int PRIMARY KEY, EquipmentId int, ParameterDisplayName nvarchar(50))
INSERT INTO EquipmentMasterParameter VALUES (1, 1, 'Temperature')
INSERT INTO EquipmentMasterParameter VALUES (2, 2, 'Temperature')
INSERT INTO EquipmentMasterParameter VALUES (3, 2, 'Humidity')

CREATE TABLE EquipmentDataLog (EquipmentDataLogId int PRIMARY KEY, EquipmentId int, EquipmentMasterParameterId int, LogDateTime datetime,
    SensorValue1 float, SensorValue2 float, ParameterSetValue float, ParameterLowerLimit float, ParameterUpperLimit float)
INSERT INTO EquipmentDataLog VALUES (1, 1, 1, '2026-12-01 10:00:00', 36.54, 37.01, 37, 35, 39)
INSERT INTO EquipmentDataLog VALUES (2, 1, 1, '2026-12-01 10:05:00', 36.66, 37.12, 37, 35, 39)
INSERT INTO EquipmentDataLog VALUES (3, 1, 1, '2026-12-01 10:10:00', 36.71, 37.24, 37, 35, 39)
INSERT INTO EquipmentDataLog VALUES (4, 2, 2, '2026-12-01 11:00:00', 25.04, 25.22, 25, 20, 30)
INSERT INTO EquipmentDataLog VALUES (5, 2, 3, '2026-12-01 11:00:00', 60.14, 61.36, 60, 40, 80)
INSERT INTO EquipmentDataLog VALUES (6, 2, 2, '2026-12-01 11:05:00', 25.16, 25.33, 25, 20, 30)
INSERT INTO EquipmentDataLog VALUES (7, 2, 3, '2026-12-01 11:05:00', 60.48, 61.52, 60, 40, 80)

CREATE TABLE EquipmentAuditTrail (EquipmentAuditTrailID int PRIMARY KEY, EquipmentId int, UserId int, LogDateTime datetime, Comments nvarchar(250))
INSERT INTO EquipmentAuditTrail VALUES (21, 1, 2, '2026-11-20 12:00:00', 'Calibration')
CREATE TABLE EquipmentAuditTrailDetail (EquipmentAuditTrailDetailID int PRIMARY KEY, EquipmentAuditTrailID int, Parameter nvarchar(150), OldValue nvarchar(255), NewValue nvarchar(255))
INSERT INTO EquipmentAuditTrailDetail VALUES (1, 21, 'Set Value', '36', '37')
INSERT INTO EquipmentAuditTrailDetail VALUES (2, 21, 'Upper Limit', '38', '39')

CREATE TABLE AlarmLog (AlarmLogId int PRIMARY KEY, EquipmentId int, UserId int, LogDateTime datetime, AlarmCode nvarchar(1000), AckDateTime datetime, AckStatus int, Comments nvarchar(1000))
INSERT INTO AlarmLog VALUES (31, 1, 2, '2026-12-01 10:20:00', 'High temperature', '2026-12-01 10:25:00', 1, 'Door closed')
INSERT INTO AlarmLog VALUES (32, 1, NULL, '2026-12-01 10:40:00', 'Power failure', NULL, NULL, NULL)

CREATE TABLE SMSAuditTrail (SMSAuditTrailId int PRIMARY KEY, EquipmentId int, LogDateTime datetime, MobileNo nvarchar(50), SMSMessage nvarchar(500))
INSERT INTO SMSAuditTrail VALUES (41, 1, '2026-12-01 10:21:00', '5550101', 'High temperature on Incubator')
