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
  LastAccessedDate DATETIME NULL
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
  CompanyId INT NOT NULL DEFAULT 1,
  LoginName VARCHAR(100) NOT NULL DEFAULT '',
  LoginPassword VARCHAR(200) NOT NULL DEFAULT '',
  Email VARCHAR(200) NOT NULL DEFAULT ''
);
