-- The database of the attendance back end, on MariaDB (standing in for SQL Server).
-- Applied by setup-db.sh; each statement may run again on an existing database.

CREATE TABLE IF NOT EXISTS MasterSettings (
  MasterSettingsId INT PRIMARY KEY,
  LiecenecKey VARCHAR(1000) NOT NULL DEFAULT '',
  ActivationCode VARCHAR(200) NOT NULL DEFAULT '',
  IsValidLicense TINYINT NOT NULL DEFAULT 0,
  IsCloud TINYINT NOT NULL DEFAULT 0,
  CloudExpiryDate VARCHAR(30) NOT NULL DEFAULT '',
  ExpiryDate DATE NULL,
  LicenseStatus VARCHAR(50) NOT NULL DEFAULT '',
  LEmployees INT NOT NULL DEFAULT 200,
  LDevices INT NOT NULL DEFAULT 5,
  ProductVersion VARCHAR(50) NOT NULL DEFAULT '',
  LastAccessedDate DATETIME NULL,
  IsServiceOrWebApplication VARCHAR(50) NOT NULL DEFAULT '',
  IsAlphaNumericEmployeeCode TINYINT NOT NULL DEFAULT 0,
  IsEmpCodeAndEmpCodeInDeviceIsSame TINYINT NOT NULL DEFAULT 1
);
INSERT IGNORE INTO MasterSettings (MasterSettingsId) VALUES (1);

CREATE TABLE IF NOT EXISTS Users (
  UserId INT AUTO_INCREMENT PRIMARY KEY,
  Login VARCHAR(100) NOT NULL UNIQUE,
  Password VARCHAR(200) NOT NULL DEFAULT '',
  MigrateToOtherCryptography INT NOT NULL DEFAULT 1,
  CompanyIdList VARCHAR(500) NOT NULL DEFAULT '',
  AccessInvisible TINYINT NOT NULL DEFAULT 0,
  C1Email VARCHAR(200) NOT NULL DEFAULT '',
  UniqueCode VARCHAR(100) NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS UserPermissions (
  UserId INT NOT NULL,
  PermissionName VARCHAR(100) NOT NULL,
  PRIMARY KEY (UserId, PermissionName)
);
-- The administrator account; its first password is "admin".
INSERT IGNORE INTO Users (UserId, Login, Password, CompanyIdList, C1Email)
  VALUES (1, 'admin', UPPER(SHA2('admin', 256)), '1', 'admin@localhost');
INSERT IGNORE INTO UserPermissions (UserId, PermissionName) VALUES
  (1, 'AddLeaveEntries'), (1, 'AttendanceLogs'), (1, 'DeviceManagement'), (1, 'ExportEmployees'),
  (1, 'FTPUploadSettings'), (1, 'GenerateReports'), (1, 'ImportEmployees'), (1, 'ManageWorkCode'),
  (1, 'OnlineDownloader');

CREATE TABLE IF NOT EXISTS AuditLogs (
  AuditLogId INT AUTO_INCREMENT PRIMARY KEY,
  AuditLogType VARCHAR(50) NOT NULL DEFAULT '',
  UserName VARCHAR(100) NOT NULL DEFAULT '',
  OperationType VARCHAR(200) NOT NULL DEFAULT '',
  Description TEXT,
  IPAddress VARCHAR(100) NOT NULL DEFAULT '',
  LogDateTime VARCHAR(30) NOT NULL DEFAULT '',
  URLDetail VARCHAR(1000) NOT NULL DEFAULT ''
);

-- The SMTP server for outgoing mail; SMTPPassword is encrypted (Encryption64).
CREATE TABLE IF NOT EXISTS MailDetails (
  MailDetailsId INT PRIMARY KEY,
  email VARCHAR(200) NOT NULL DEFAULT '',
  SMTPHost VARCHAR(200) NOT NULL DEFAULT '',
  Port INT NOT NULL DEFAULT 25,
  EnableSSL TINYINT NOT NULL DEFAULT 0,
  SMTPUserName VARCHAR(200) NOT NULL DEFAULT '',
  SMTPPassword VARCHAR(500) NOT NULL DEFAULT ''
);
INSERT IGNORE INTO MailDetails (MailDetailsId, email, SMTPHost, Port) VALUES (1, 'noreply@localhost', '127.0.0.1', 25);

CREATE TABLE IF NOT EXISTS Employees (
  EmployeeId INT AUTO_INCREMENT PRIMARY KEY,
  EmployeeCode VARCHAR(50) NOT NULL DEFAULT '',
  EmployeeName VARCHAR(200) NOT NULL DEFAULT '',
  EmployeeCodeInDevice VARCHAR(50) NOT NULL DEFAULT '',
  CompanyId INT NOT NULL DEFAULT 1,
  DepartmentId INT NOT NULL DEFAULT 0,
  CategoryId INT NOT NULL DEFAULT 0,
  Gender VARCHAR(20) NOT NULL DEFAULT '',
  Status VARCHAR(30) NOT NULL DEFAULT 'Working',
  DOJ DATE NULL,
  DOC DATE NULL,
  DOR DATE NULL DEFAULT '3000-01-01',
  LoginName VARCHAR(100) NOT NULL DEFAULT '',
  LoginPassword VARCHAR(200) NOT NULL DEFAULT '',
  Email VARCHAR(200) NOT NULL DEFAULT '',
  EmployeeRFIDNumber VARCHAR(50) NOT NULL DEFAULT '',
  EmployeeDevicePassword VARCHAR(50) NOT NULL DEFAULT '',
  EmployeeDeviceGroup VARCHAR(20) NOT NULL DEFAULT '0',
  Privilege VARCHAR(10) NOT NULL DEFAULT '0',
  DeviceExpiryRule INT NOT NULL DEFAULT 0,
  DeviceExpiryStartDate VARCHAR(20) NOT NULL DEFAULT '',
  DeviceExpiryEndDate VARCHAR(20) NOT NULL DEFAULT '',
  BIOPhotoPic LONGBLOB NULL,
  KEY (EmployeeCodeInDevice)
);

-- Devices, known by serial number. MasterId is 1 for a master device whose users are copied
-- to the devices whose MasterDeviceId is its DeviceId.
CREATE TABLE IF NOT EXISTS Devices (
  DeviceId INT AUTO_INCREMENT PRIMARY KEY,
  DeviceFName VARCHAR(200) NOT NULL DEFAULT '',
  DeviceSName VARCHAR(100) NOT NULL DEFAULT '',
  SerialNumber VARCHAR(100) NOT NULL UNIQUE,
  DeviceDirection VARCHAR(20) NOT NULL DEFAULT 'altinout',
  DeviceType VARCHAR(50) NOT NULL DEFAULT '',
  FaceDeviceType VARCHAR(50) NOT NULL DEFAULT '',
  DeviceLocation VARCHAR(200) NOT NULL DEFAULT '',
  ConnectionType VARCHAR(50) NOT NULL DEFAULT 'ADMS',
  IpAddress VARCHAR(50) NOT NULL DEFAULT '',
  BaudRate VARCHAR(20) NOT NULL DEFAULT '',
  CompanyId INT NOT NULL DEFAULT 1,
  MasterId INT NOT NULL DEFAULT 0,
  MasterDeviceId INT NOT NULL DEFAULT 0,
  TransactionStamp VARCHAR(50) NOT NULL DEFAULT '0',
  OpStamp VARCHAR(50) NOT NULL DEFAULT '0',
  PhotoStamp VARCHAR(50) NOT NULL DEFAULT '0',
  TimeZone VARCHAR(10) NOT NULL DEFAULT '330',
  LastPing DATETIME NULL,
  ActivationCode VARCHAR(200) NOT NULL DEFAULT '',
  ValidActivationStatus VARCHAR(20) NOT NULL DEFAULT ''
);
-- The program's own devices: 1 for manual entries, 2 for the mobile app's punches.
INSERT IGNORE INTO Devices (DeviceId, DeviceFName, DeviceSName, SerialNumber, DeviceType) VALUES
  (1, 'Manual Entry', 'Manual', 'Manual', 'Manual'), (2, 'Mobile', 'Mobile', 'Mobile', 'Mobile');

-- What devices push, kept for Global's loop: Kind is '' for the push protocol, 'MUAI' for face terminals.
CREATE TABLE IF NOT EXISTS DeviceTransactionDump (
  DeviceTransactionId INT AUTO_INCREMENT PRIMARY KEY,
  DeviceTransactionName VARCHAR(200) NOT NULL,
  DeviceTransactionData LONGTEXT NOT NULL,
  Kind VARCHAR(10) NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS DeviceUserDump (
  DeviceUserId INT AUTO_INCREMENT PRIMARY KEY,
  DeviceUserName VARCHAR(200) NOT NULL,
  DeviceUserData LONGTEXT NOT NULL,
  Kind VARCHAR(10) NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS AttendancePhotoDump (
  AttendancePhotoId INT AUTO_INCREMENT PRIMARY KEY,
  AttendancePhotoName VARCHAR(200) NOT NULL,
  AttendancePhotoData LONGBLOB NOT NULL
);

CREATE TABLE IF NOT EXISTS DeviceUsers (
  DeviceId INT NOT NULL,
  EmployeeId INT NOT NULL,
  UserGroup VARCHAR(20) NOT NULL DEFAULT '0',
  PRIMARY KEY (DeviceId, EmployeeId)
);

-- Templates: BioType 'Fingerprint', 'Palm' or 'Face', BioId the finger/face index.
CREATE TABLE IF NOT EXISTS EmployeeBio (
  EmployeeId INT NOT NULL,
  BioType VARCHAR(20) NOT NULL,
  BioId INT NOT NULL,
  Bio LONGTEXT NOT NULL,
  BioVersion VARCHAR(20) NOT NULL DEFAULT '',
  Valid INT NOT NULL DEFAULT 1,
  PRIMARY KEY (EmployeeId, BioType, BioId)
);

CREATE TABLE IF NOT EXISTS DeviceOperationLogs (
  DeviceOperationLogId INT AUTO_INCREMENT PRIMARY KEY,
  SerialNumber VARCHAR(100) NOT NULL,
  OperationCode INT NOT NULL,
  OperationTime DATETIME NOT NULL
);

-- Commands for devices; Status is 'Pending' until getrequest.aspx sends it.
CREATE TABLE IF NOT EXISTS DeviceCommands (
  DeviceCommandId INT AUTO_INCREMENT PRIMARY KEY,
  SerialNumber VARCHAR(100) NOT NULL,
  Title VARCHAR(200) NOT NULL DEFAULT '',
  Type VARCHAR(50) NOT NULL DEFAULT '',
  DeviceCommand LONGTEXT NOT NULL,
  DeviceCommandFace LONGTEXT NULL,
  Kind VARCHAR(10) NOT NULL DEFAULT '',
  CreationDate DATETIME NOT NULL,
  ExecutionDate DATETIME NULL,
  Status VARCHAR(30) NOT NULL DEFAULT 'Pending',
  KEY (SerialNumber, Status)
);

CREATE TABLE IF NOT EXISTS DeviceErrorMessages (
  DeviceErrorMessageId INT AUTO_INCREMENT PRIMARY KEY,
  SerialNumber VARCHAR(100) NOT NULL DEFAULT '',
  Message TEXT,
  Data LONGTEXT,
  ErrorTime VARCHAR(30) NOT NULL DEFAULT ''
);

-- Photos of people the device did not know.
CREATE TABLE IF NOT EXISTS BlacklistedLogs (
  BlacklistedLogId INT AUTO_INCREMENT PRIMARY KEY,
  DeviceId INT NOT NULL,
  LogDate DATETIME NOT NULL,
  DownloadDate DATETIME NOT NULL,
  FileName VARCHAR(200) NOT NULL DEFAULT '',
  Photo LONGBLOB NULL
);

CREATE TABLE IF NOT EXISTS VerificationModes (
  VerificationModeId INT PRIMARY KEY,
  VerificationModeName VARCHAR(50) NOT NULL
);
INSERT IGNORE INTO VerificationModes VALUES (0, 'Password'), (1, 'Finger'), (2, 'Card'), (3, 'Password'),
  (4, 'Card'), (9, 'Finger'), (15, 'Face'), (18, 'Face'), (25, 'Palm');

-- The parallel database that punches are copied to (one row): its connection, and for each value
-- the column of its table that takes it ('' when not mapped) and the format.
CREATE TABLE IF NOT EXISTS ParallelDatabaseDetails (
  ParallelDatabaseDetailsId INT PRIMARY KEY,
  IsParallelDatabaseDowload INT NOT NULL DEFAULT 0,
  DatabaseType VARCHAR(200) NOT NULL DEFAULT '',
  ServerName VARCHAR(200) NOT NULL DEFAULT '',
  Port VARCHAR(200) NOT NULL DEFAULT '',
  Service VARCHAR(200) NOT NULL DEFAULT '',
  DatabaseName VARCHAR(200) NOT NULL DEFAULT '',
  DatabaseUserName VARCHAR(200) NOT NULL DEFAULT '',
  DatabasePassword VARCHAR(200) NOT NULL DEFAULT '',
  TableName VARCHAR(200) NOT NULL DEFAULT '',
  EmployeeCode VARCHAR(200) NOT NULL DEFAULT '',
  EmployeeCodeInDevice VARCHAR(200) NOT NULL DEFAULT '',
  LogDateTime VARCHAR(200) NOT NULL DEFAULT '',
  LogDateTimeFormat VARCHAR(200) NOT NULL DEFAULT '',
  LogDate VARCHAR(200) NOT NULL DEFAULT '',
  LogDateFormat VARCHAR(200) NOT NULL DEFAULT '',
  LogTime VARCHAR(200) NOT NULL DEFAULT '',
  LogTimeFormat VARCHAR(200) NOT NULL DEFAULT '',
  LogDateTime2 VARCHAR(200) NOT NULL DEFAULT '',
  LogDateTime2Format VARCHAR(200) NOT NULL DEFAULT '',
  LogDate2 VARCHAR(200) NOT NULL DEFAULT '',
  LogDate2Format VARCHAR(200) NOT NULL DEFAULT '',
  LogTime2 VARCHAR(200) NOT NULL DEFAULT '',
  LogTime2Format VARCHAR(200) NOT NULL DEFAULT '',
  DownloadDate VARCHAR(200) NOT NULL DEFAULT '',
  DownloadDateFormat VARCHAR(200) NOT NULL DEFAULT '',
  Direction VARCHAR(200) NOT NULL DEFAULT '',
  InValue VARCHAR(200) NOT NULL DEFAULT '',
  OutValue VARCHAR(200) NOT NULL DEFAULT '',
  WorkCode VARCHAR(200) NOT NULL DEFAULT '',
  SerialNumb VARCHAR(200) NOT NULL DEFAULT '',
  DeviceShortName VARCHAR(200) NOT NULL DEFAULT '',
  DeviceId VARCHAR(200) NOT NULL DEFAULT '',
  VerifyMode VARCHAR(200) NOT NULL DEFAULT '',
  IsReservedField1 INT NOT NULL DEFAULT 0,
  ReservedField1 VARCHAR(200) NOT NULL DEFAULT '',
  ReservedField1Value VARCHAR(200) NOT NULL DEFAULT '',
  IsReservedField2 INT NOT NULL DEFAULT 0,
  ReservedField2 VARCHAR(200) NOT NULL DEFAULT '',
  ReservedField2Value VARCHAR(200) NOT NULL DEFAULT ''
);
INSERT IGNORE INTO ParallelDatabaseDetails (ParallelDatabaseDetailsId) VALUES (1);

-- The daily export of punches to an FTP/SFTP server (one row): file format and server.
CREATE TABLE IF NOT EXISTS FormatSettings (
  FormatSettingsId INT PRIMARY KEY,
  EnableFTPSettings VARCHAR(200) NOT NULL DEFAULT '0',
  SettingsType VARCHAR(200) NOT NULL DEFAULT '',
  FTPReportType VARCHAR(200) NOT NULL DEFAULT '',
  HostName VARCHAR(200) NOT NULL DEFAULT '',
  UserName VARCHAR(200) NOT NULL DEFAULT '',
  UserPassword VARCHAR(200) NOT NULL DEFAULT '',
  Port VARCHAR(200) NOT NULL DEFAULT '',
  Directory VARCHAR(200) NOT NULL DEFAULT '',
  EnableProxy VARCHAR(200) NOT NULL DEFAULT '',
  ProxyAddress VARCHAR(200) NOT NULL DEFAULT '',
  ProxyUserName VARCHAR(200) NOT NULL DEFAULT '',
  ProxyPassword VARCHAR(200) NOT NULL DEFAULT '',
  DailyRunTime VARCHAR(200) NOT NULL DEFAULT '00:00',
  LastRunTime VARCHAR(200) NOT NULL DEFAULT '1900-01-01 00:00:00',
  FileName VARCHAR(200) NOT NULL DEFAULT '',
  PrefixFileName VARCHAR(200) NOT NULL DEFAULT '',
  FileExtenstion VARCHAR(200) NOT NULL DEFAULT '',
  FieldSeperator VARCHAR(200) NOT NULL DEFAULT '',
  Field_1_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_1_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_2_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_2_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_3_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_3_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_4_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_4_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_5_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_5_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_6_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_6_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_7_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_7_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_8_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_8_Format VARCHAR(200) NOT NULL DEFAULT '',
  Field_9_Name VARCHAR(200) NOT NULL DEFAULT '',
  Field_9_Format VARCHAR(200) NOT NULL DEFAULT '',
  Out_Dir_lbl_Name VARCHAR(200) NOT NULL DEFAULT '',
  Out_Dir_txtBox_name VARCHAR(200) NOT NULL DEFAULT '',
  In_Dir_txtbox_Value VARCHAR(200) NOT NULL DEFAULT '',
  Out_Dir_txtbox_Value VARCHAR(200) NOT NULL DEFAULT '',
  BreakIn_txtbx_value VARCHAR(200) NOT NULL DEFAULT '',
  BreakOut_txtbx_value VARCHAR(200) NOT NULL DEFAULT '',
  UploadlogToTxtFile VARCHAR(200) NOT NULL DEFAULT '',
  SqlStatus VARCHAR(200) NOT NULL DEFAULT '',
  MSAccessStatus VARCHAR(200) NOT NULL DEFAULT '',
  OracleStatus VARCHAR(200) NOT NULL DEFAULT ''
);
INSERT IGNORE INTO FormatSettings (FormatSettingsId) VALUES (1);

-- The absentee SMS alert (one row).
CREATE TABLE IF NOT EXISTS SMSDetails (
  SMSDetailsId INT PRIMARY KEY,
  SMSForAbsentees TINYINT NOT NULL DEFAULT 0,
  LastRunDate VARCHAR(30) NOT NULL DEFAULT '1900-01-01',
  AbsentBeginTime VARCHAR(10) NOT NULL DEFAULT '10:00',
  AbsentEndTime VARCHAR(10) NOT NULL DEFAULT '11:00',
  SMSURL VARCHAR(500) NOT NULL DEFAULT '',
  AbsentMessage VARCHAR(500) NOT NULL DEFAULT '{EmployeeName} is absent on {Date}.'
);
INSERT IGNORE INTO SMSDetails (SMSDetailsId) VALUES (1);
-- Attendance. Flags that the pages test as "=-1" hold -1 for true.
CREATE TABLE IF NOT EXISTS Companies (
  CompanyId INT AUTO_INCREMENT PRIMARY KEY,
  CompanyFName VARCHAR(200) NOT NULL DEFAULT '',
  CompanySName VARCHAR(100) NOT NULL DEFAULT '',
  CompanyAddress VARCHAR(500) NOT NULL DEFAULT '',
  Logo LONGBLOB NULL,
  IsInvisible INT NOT NULL DEFAULT 0
);
INSERT IGNORE INTO Companies (CompanyId, CompanyFName, CompanySName) VALUES (1, 'Default Company', 'Default');
CREATE TABLE IF NOT EXISTS Departments (
  DepartmentId INT AUTO_INCREMENT PRIMARY KEY,
  DepartmentFName VARCHAR(200) NOT NULL DEFAULT '',
  DepartmentSName VARCHAR(100) NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS Categories (
  CategoryId INT AUTO_INCREMENT PRIMARY KEY,
  CategoryFName VARCHAR(200) NOT NULL DEFAULT '',
  CategorySName VARCHAR(100) NOT NULL DEFAULT ''
);
-- Times are 'HH:mm'; durations and graces are minutes; PartialDay is a day of the week (Sunday 0)
-- on which PartialDayBeginTime..PartialDayEndTime replace the shift's times.
CREATE TABLE IF NOT EXISTS Shifts (
  ShiftId INT AUTO_INCREMENT PRIMARY KEY,
  ShiftFName VARCHAR(200) NOT NULL DEFAULT '',
  ShiftSName VARCHAR(50) NOT NULL DEFAULT '',
  ShiftType VARCHAR(20) NOT NULL DEFAULT 'Shift',
  BeginTime VARCHAR(5) NOT NULL DEFAULT '09:00',
  EndTime VARCHAR(5) NOT NULL DEFAULT '18:00',
  Break1BeginTime VARCHAR(5) NOT NULL DEFAULT '',
  Break1EndTime VARCHAR(5) NOT NULL DEFAULT '',
  Break1Duration INT NOT NULL DEFAULT 0,
  Break2Duration INT NOT NULL DEFAULT 0,
  LateGrace INT NOT NULL DEFAULT 0,
  EarlyGrace INT NOT NULL DEFAULT 0,
  IsPartialDayApplicable INT NOT NULL DEFAULT 0,
  PartialDay INT NOT NULL DEFAULT 0,
  PartialDayBeginTime VARCHAR(5) NOT NULL DEFAULT '',
  PartialDayEndTime VARCHAR(5) NOT NULL DEFAULT ''
);
INSERT IGNORE INTO Shifts (ShiftId, ShiftFName, ShiftSName) VALUES (1, 'General Shift', 'GS');
-- CompanyId 0: a holiday of every company.
CREATE TABLE IF NOT EXISTS Holidays (
  HolidayId INT AUTO_INCREMENT PRIMARY KEY,
  HolidayDate DATE NOT NULL,
  HolidayName VARCHAR(200) NOT NULL DEFAULT '',
  CompanyId INT NOT NULL DEFAULT 0
);
-- MarkedAs 'Absent': a leave that counts against pay days.
CREATE TABLE IF NOT EXISTS LeaveTypes (
  LeaveTypeId INT AUTO_INCREMENT PRIMARY KEY,
  LeaveTypeFName VARCHAR(200) NOT NULL DEFAULT '',
  LeaveTypeSName VARCHAR(20) NOT NULL DEFAULT '',
  MarkedAs VARCHAR(20) NOT NULL DEFAULT 'Present',
  Gender VARCHAR(20) NOT NULL DEFAULT 'All',
  YearlyLimit DOUBLE NOT NULL DEFAULT 0
);
-- LeaveStatus: 'FullDay', 'HalfDay', 'QuarterDay' or '3/4Day'.
CREATE TABLE IF NOT EXISTS LeaveEntries (
  LeaveEntryId INT AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT NOT NULL,
  LeaveTypeId INT NOT NULL,
  FromDate DATE NOT NULL,
  ToDate DATE NOT NULL,
  LeaveStatus VARCHAR(20) NOT NULL DEFAULT 'FullDay',
  IsApproved INT NOT NULL DEFAULT -1,
  Remarks VARCHAR(500) NOT NULL DEFAULT '',
  KEY (EmployeeId, FromDate)
);
-- Outdoor duty and other days off the premises that count as present.
CREATE TABLE IF NOT EXISTS SpecialOffEntries (
  SpecialOffEntryId INT AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT NOT NULL,
  SpecialOffType VARCHAR(20) NOT NULL DEFAULT 'OD',
  FromDate DATE NOT NULL,
  ToDate DATE NOT NULL,
  IsApproved INT NOT NULL DEFAULT -1,
  Remarks VARCHAR(500) NOT NULL DEFAULT '',
  KEY (EmployeeId, FromDate)
);
-- One row an employee a day, made from the punches by CalculateAttendenceManagement. Times of
-- 1900-01-01 00:00 mean no punch; minutes for Duration, LateBy, EarlyBy, OverTime, ShiftDuration.
CREATE TABLE IF NOT EXISTS AttendanceLogs (
  EmployeeId INT NOT NULL,
  AttendanceDate DATE NOT NULL,
  ShiftId INT NOT NULL DEFAULT 0,
  InTime DATETIME NOT NULL DEFAULT '1900-01-01',
  InDeviceId VARCHAR(100) NOT NULL DEFAULT '',
  OutTime DATETIME NOT NULL DEFAULT '1900-01-01',
  OutDeviceId VARCHAR(100) NOT NULL DEFAULT '',
  PunchRecords TEXT NOT NULL,
  Duration INT NOT NULL DEFAULT 0,
  ShiftDuration INT NOT NULL DEFAULT 0,
  LateBy INT NOT NULL DEFAULT 0,
  EarlyBy INT NOT NULL DEFAULT 0,
  OverTime INT NOT NULL DEFAULT 0,
  MissedOutPunch INT NOT NULL DEFAULT 0,
  Present DOUBLE NOT NULL DEFAULT 0,
  Absent DOUBLE NOT NULL DEFAULT 0,
  WeeklyOff INT NOT NULL DEFAULT 0,
  Holiday INT NOT NULL DEFAULT 0,
  IsOnLeave INT NOT NULL DEFAULT 0,
  LeaveTypeId INT NOT NULL DEFAULT 0,
  LeaveType VARCHAR(20) NOT NULL DEFAULT '',
  LeaveDuration DOUBLE NOT NULL DEFAULT 0,
  IsonSpecialOff INT NOT NULL DEFAULT 0,
  SpecialOffType VARCHAR(20) NOT NULL DEFAULT '',
  Status VARCHAR(100) NOT NULL DEFAULT '',
  StatusCode VARCHAR(20) NOT NULL DEFAULT '',
  P1Status VARCHAR(20) NOT NULL DEFAULT '',
  P2Status VARCHAR(20) NOT NULL DEFAULT '',
  P3Status VARCHAR(20) NOT NULL DEFAULT '',
  Remarks VARCHAR(500) NOT NULL DEFAULT '',
  PRIMARY KEY (EmployeeId, AttendanceDate)
);
-- WeeklyOff1/2: the names of the employee's days off ('Sunday', ... or '').
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS Designation VARCHAR(100) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS Location VARCHAR(100) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS Grade VARCHAR(50) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS Team VARCHAR(50) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS EmployementType VARCHAR(50) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS ContactNo VARCHAR(50) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS ShiftId INT NOT NULL DEFAULT 1;
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS WeeklyOff1 VARCHAR(10) NOT NULL DEFAULT 'Sunday';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS WeeklyOff2 VARCHAR(10) NOT NULL DEFAULT '';
-- The first day of the attendance month, and punches closer than this many minutes count once.
ALTER TABLE MasterSettings ADD COLUMN IF NOT EXISTS AttendanceYearStartDate VARCHAR(2) NOT NULL DEFAULT '1';
ALTER TABLE MasterSettings ADD COLUMN IF NOT EXISTS MinDiffBetweenTwoPunch INT NOT NULL DEFAULT 5;

-- 012 TreeDB example (003_ASP/src/Examples/TreeDB.aspx): one tree, TreeDB's default table and
-- columns; the database gives the node ids. Node 1 is the root (no parent).
CREATE TABLE IF NOT EXISTS tree (
  NodeID INT AUTO_INCREMENT PRIMARY KEY,
  ParentID INT NULL,
  NodeHTML VARCHAR(255) NOT NULL DEFAULT '',
  NodeIcon VARCHAR(100) NOT NULL DEFAULT '',
  NodeLevel INT NOT NULL DEFAULT 0,
  Expanded VARCHAR(5) NOT NULL DEFAULT '',
  NodePosition INT NOT NULL DEFAULT 0
);
INSERT IGNORE INTO tree (NodeID, ParentID, NodeHTML, NodeLevel, Expanded) VALUES (1, NULL, 'Root', 0, 'true');

-- 009 Scheduler example (003_ASP/src/Examples/Scheduler.aspx): the users' scheduler settings that
-- UserSettings.Save writes through the scheduler's UserSettingsDataSource. The bound dates are
-- kept as the text that Save writes (DateTime.ToString of the request's culture).
CREATE TABLE IF NOT EXISTS SchedulerUserSettings (
  UserID INT PRIMARY KEY,
  Language VARCHAR(20) NOT NULL DEFAULT '',
  Timezone INT NOT NULL DEFAULT 0,
  DateFormat VARCHAR(30) NOT NULL DEFAULT '',
  TimeFormat VARCHAR(5) NOT NULL DEFAULT '',
  ShowWeekend INT NOT NULL DEFAULT 0,
  WeekStart INT NOT NULL DEFAULT 0,
  DefaultView INT NOT NULL DEFAULT 1,
  CustomViewDayNumber INT NOT NULL DEFAULT 4,
  BoundStartDate VARCHAR(40) NOT NULL DEFAULT '',
  BoundEndDate VARCHAR(40) NOT NULL DEFAULT ''
);
INSERT IGNORE INTO SchedulerUserSettings (UserID) VALUES (1);
-- Services. Employees: their geofence, whether heads are mailed about requests (-1),
-- whether the login password is in the new one-way form (1).
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS GeofenceId INT NOT NULL DEFAULT 0;
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS IsRecieveNotification INT NOT NULL DEFAULT 0;
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS MigrateToOtherCryptography INT NOT NULL DEFAULT 1;
ALTER TABLE LeaveEntries ADD COLUMN IF NOT EXISTS ApprovedBy VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE LeaveEntries ADD COLUMN IF NOT EXISTS LastModifiedBy VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE LeaveEntries ADD COLUMN IF NOT EXISTS CreatedDate DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP;
-- An outdoor duty's hours ('HH:mm') and how long it lasts.
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS BeginTime VARCHAR(20) NOT NULL DEFAULT '';
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS EndTime VARCHAR(20) NOT NULL DEFAULT '';
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS BeginTime2 VARCHAR(20) NOT NULL DEFAULT '';
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS EndTime2 VARCHAR(20) NOT NULL DEFAULT '';
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS Duration VARCHAR(20) NOT NULL DEFAULT '';
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS ApprovedBy VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS LastModifiedBy VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE SpecialOffEntries ADD COLUMN IF NOT EXISTS CreatedDate DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP;
ALTER TABLE Holidays ADD COLUMN IF NOT EXISTS Description VARCHAR(500) NOT NULL DEFAULT '';
ALTER TABLE AttendanceLogs ADD COLUMN IF NOT EXISTS AttendanceLogId INT NOT NULL AUTO_INCREMENT UNIQUE;
-- Locations: 'latitude,longitude,metres' places separated by ':'.
CREATE TABLE IF NOT EXISTS Geofences (
  GeofenceId INT AUTO_INCREMENT PRIMARY KEY,
  GeofenceName VARCHAR(100) NOT NULL DEFAULT '',
  Locations TEXT NOT NULL
);
-- The heads of a department of a company, who approve its employees' requests.
CREATE TABLE IF NOT EXISTS DepartmentHeads (
  CompanyId INT NOT NULL,
  DepartmentId INT NOT NULL,
  EmployeeId INT NOT NULL,
  PRIMARY KEY (CompanyId, DepartmentId, EmployeeId)
);
-- An employee's leave allowed in a year, in place of the leave type's YearlyLimit.
-- Summary, payroll and employee detail reports. Flags that the pages test as "=-1" hold -1 for true.
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS DOB DATE NULL;
-- The month (1-12) in which the attendance year begins, on AttendanceYearStartDate.
ALTER TABLE MasterSettings ADD COLUMN IF NOT EXISTS AttendanceYearStartMonth VARCHAR(2) NOT NULL DEFAULT '1';
-- An employee's own allowance of a leave type in a year; without a row the type's YearlyLimit holds.
CREATE TABLE IF NOT EXISTS EmployeeLeaveSummary (
  EmployeeId INT NOT NULL,
  LeaveYear VARCHAR(4) NOT NULL,
  LeaveTypeId INT NOT NULL,
  AllowedLeaves DOUBLE NOT NULL DEFAULT 0,
  PRIMARY KEY (EmployeeId, LeaveYear, LeaveTypeId)
);
-- A roster: its shifts in Sequence order, each for Days days, over and over.
CREATE TABLE IF NOT EXISTS ShiftRosters (
  ShiftRosterId INT AUTO_INCREMENT PRIMARY KEY,
  ShiftRosterMasterName VARCHAR(100) NOT NULL,
  Sequence INT NOT NULL DEFAULT 0,
  ShiftId INT NOT NULL,
  Days INT NOT NULL DEFAULT 7
);
-- The shift an employee works from FromDate to ToDate.
CREATE TABLE IF NOT EXISTS EmployeeShifts (
  EmployeeShiftId INT AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT NOT NULL,
  ShiftId INT NOT NULL,
  FromDate DATE NOT NULL,
  ToDate DATE NOT NULL,
  KEY (EmployeeId, FromDate)
);
-- What the downloader reports about a device's connection.
CREATE TABLE IF NOT EXISTS DeviceConnectivityLogs (
  DeviceConnectivityLogId INT AUTO_INCREMENT PRIMARY KEY,
  DeviceId INT NOT NULL,
  LogTime DATETIME NOT NULL,
  Status VARCHAR(100) NOT NULL DEFAULT '',
  Source VARCHAR(100) NOT NULL DEFAULT ''
);
-- PaymentType 'Bank Transfer' puts the employee on the bank transfer statement.
CREATE TABLE IF NOT EXISTS EmployeePayDetails (
  EmployeeId INT PRIMARY KEY,
  PANCardNumber VARCHAR(50) NOT NULL DEFAULT '',
  PFNumber VARCHAR(50) NOT NULL DEFAULT '',
  ESICNumber VARCHAR(50) NOT NULL DEFAULT '',
  PaymentType VARCHAR(50) NOT NULL DEFAULT 'Cash',
  BankName VARCHAR(200) NOT NULL DEFAULT '',
  BankAccountNumber VARCHAR(50) NOT NULL DEFAULT ''
);
-- A month's payroll of an employee (amounts; OTHours in hours, AbsentDays and LWOPDays in days),
-- with further earnings and deductions beside it.
CREATE TABLE IF NOT EXISTS PaySlips (
  PaySlipRecordId INT AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT NOT NULL,
  PayYear INT NOT NULL,
  PayMonth INT NOT NULL,
  Basic DOUBLE NOT NULL DEFAULT 0, HRA DOUBLE NOT NULL DEFAULT 0, DA DOUBLE NOT NULL DEFAULT 0,
  Conveyance DOUBLE NOT NULL DEFAULT 0, OTHours DOUBLE NOT NULL DEFAULT 0, OTPerHour DOUBLE NOT NULL DEFAULT 0,
  TotalOT DOUBLE NOT NULL DEFAULT 0, TDS DOUBLE NOT NULL DEFAULT 0, PF DOUBLE NOT NULL DEFAULT 0,
  PT DOUBLE NOT NULL DEFAULT 0, ESIC DOUBLE NOT NULL DEFAULT 0, PFEmployerContribution DOUBLE NOT NULL DEFAULT 0,
  ESICEmployerContribution DOUBLE NOT NULL DEFAULT 0, AbsentDays DOUBLE NOT NULL DEFAULT 0,
  LWOPDays DOUBLE NOT NULL DEFAULT 0, LOPPerDay DOUBLE NOT NULL DEFAULT 0, TotalLOP DOUBLE NOT NULL DEFAULT 0,
  UNIQUE KEY (EmployeeId, PayYear, PayMonth)
);
CREATE TABLE IF NOT EXISTS PaySlipEarnings (
  PaySlipEarningId INT AUTO_INCREMENT PRIMARY KEY,
  PaySlipRecordId INT NOT NULL,
  EarningType VARCHAR(100) NOT NULL DEFAULT '',
  Amount DOUBLE NOT NULL DEFAULT 0,
  KEY (PaySlipRecordId)
);
CREATE TABLE IF NOT EXISTS PaySlipDeductions (
  PaySlipDeductionId INT AUTO_INCREMENT PRIMARY KEY,
  PaySlipRecordId INT NOT NULL,
  DeductionType VARCHAR(100) NOT NULL DEFAULT '',
  Amount DOUBLE NOT NULL DEFAULT 0,
  KEY (PaySlipRecordId)
);
-- Loans and salary advances (IsSalaryAdvance -1), repaid month by month.
CREATE TABLE IF NOT EXISTS Loans (
  LoanId INT AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT NOT NULL,
  LoanDate DATE NOT NULL,
  IsSalaryAdvance INT NOT NULL DEFAULT 0,
  TotalAmount DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS LoanRepayments (
  LoanRepaymentId INT AUTO_INCREMENT PRIMARY KEY,
  LoanId INT NOT NULL,
  RepaymentYear INT NOT NULL,
  RepaymentMonth INT NOT NULL,
  TotalAmount DOUBLE NOT NULL DEFAULT 0,
  IsAutoDeduct INT NOT NULL DEFAULT -1,
  KEY (LoanId)
);
-- Special reports. Work codes that devices send with a punch ("0" when none was
-- chosen) and their names; IsCanteen marks the canteen's, whose punches are counted a day.
CREATE TABLE IF NOT EXISTS WorkCodes (
  WorkCodeId INT AUTO_INCREMENT PRIMARY KEY,
  WorkCode VARCHAR(20) NOT NULL UNIQUE,
  WorkCodeName VARCHAR(200) NOT NULL DEFAULT '',
  IsCanteen INT NOT NULL DEFAULT 0
);
-- The custom OT report's multipliers and payroll transaction codes (one row).
CREATE TABLE IF NOT EXISTS CustomOTSettings (
  CustomOTSettingsId INT PRIMARY KEY,
  NormalOTMultiplyBy VARCHAR(20) NOT NULL DEFAULT '1',
  HolidayOTMultiplyBy VARCHAR(20) NOT NULL DEFAULT '1',
  WeekOffOTMultiplyBy VARCHAR(20) NOT NULL DEFAULT '1',
  WorkDurationTransactionCode VARCHAR(50) NOT NULL DEFAULT '',
  NormalOTTransactionCode VARCHAR(50) NOT NULL DEFAULT '',
  HolidayOTTransactionCode VARCHAR(50) NOT NULL DEFAULT '',
  WeeklyOffOTTransactionCode VARCHAR(50) NOT NULL DEFAULT ''
);
INSERT IGNORE INTO CustomOTSettings (CustomOTSettingsId) VALUES (1);
-- Employee pages. Employees' other details and shift roster; whether a day's overtime is
-- paid (-1); the permissions of the employee list and of the photo import.
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS ShiftRoaster VARCHAR(100) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS FatherName VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS MotherName VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS PlaceOfBirth VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS Nomenee1 VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS Nomenee2 VARCHAR(200) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS ResidentialAddress VARCHAR(500) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS PermanentAddress VARCHAR(500) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS BloodGroup VARCHAR(10) NOT NULL DEFAULT '';
ALTER TABLE Employees ADD COLUMN IF NOT EXISTS Remarks VARCHAR(500) NOT NULL DEFAULT '';
ALTER TABLE AttendanceLogs ADD COLUMN IF NOT EXISTS IsOTPayable INT NOT NULL DEFAULT -1;
INSERT IGNORE INTO UserPermissions (UserId, PermissionName) VALUES (1, 'EmployeeManagement'), (1, 'ImportEmployeeBioPhotos');
