/*
 * Checks the downloader's SOAP service. Each test seeds users, devices, departments or mail
 * settings through Site.Sql, then calls a method through Soap.Call with the credentials inside its
 * own arguments. It compares the answer's elements, and for calls that write, the rows they left.
 * Several answer elements are joined with "|" so that one assertion covers them all, and a missing
 * element shows up as an empty field.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using Global.Tests;
using Xunit;

namespace Services.Tests
{
    /// <summary>The online downloader's service, WebService.asmx.</summary>
    public class WebServiceTests : IDisposable
    {
        /// <summary>The devices a test registered go, so that they count against no licence limit.</summary>
        public void Dispose() => Site.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'G%'");

        const string Service = "WebService.asmx";

        [Fact]
        public void UserLoginTellsTheDownloaderPermissionFromAWrongPassword()
        {
            // "dl" plus eight hex digits gives a fresh login on each run.
            string login = "dl" + Guid.NewGuid().ToString("N").Substring(0, 8);
            // The password is stored through the library's encryption so the service can match
            // "pw" against it.
            Site.Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES (@Login, @Password, '1')", "@Login", login,
                "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw"));
            Assert.Equal("1", Soap.Call(Service, "UserLogin", "LoginName", "admin", "Password", "admin").Get("UserLoginResult"));
            // The user has no UserPermissions row and answers 2; admin answers 1 and a wrong
            // password 0.
            Assert.Equal("2", Soap.Call(Service, "UserLogin", "LoginName", login, "Password", "pw").Get("UserLoginResult"));
            Assert.Equal("0", Soap.Call(Service, "UserLogin", "LoginName", "admin", "Password", "wrong").Get("UserLoginResult"));
        }

        [Fact]
        public void DoorControllerPunchAndConnectivityStatusOfANamedDevice()
        {
            // The name and in-device PIN both come from the serial's characters 1 to 6.
            string serial = Site.NewDevice(), name = "Door" + serial.Substring(1, 6), pin = serial.Substring(1, 6);
            // These connection fields are what GetDoorControllerDetails echoes back.
            Site.Sql("UPDATE Devices SET DeviceSName=@Name, ConnectionType='TCP/IP', IpAddress='10.0.0.7', BaudRate='9600' WHERE SerialNumber=@SN", "@Name", name, "@SN", serial);
            Site.Sql("INSERT INTO Departments (DepartmentFName, DepartmentSName) VALUES ('Stores', @Name)", "@Name", "S" + pin);
            // MAX(DepartmentId) yields a single department row for the insert.
            Site.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, DepartmentId) SELECT @Code, 'Door Walker', @Pin, MAX(DepartmentId) FROM Departments WHERE DepartmentSName=@Name",
                "@Code", "C" + pin, "@Pin", pin, "@Name", "S" + pin);

            // A wrong password answers 5 rather than 0 for this method.
            Assert.Equal("5", Soap.Call(Service, "GetDoorControllerDetails", "UserName", "admin", "Password", "wrong", "CompanyId", 1, "DoorControllerName", name).Get("GetDoorControllerDetailsResult"));
            var door = Soap.Call(Service, "GetDoorControllerDetails", "UserName", "admin", "Password", "admin", "CompanyId", 1, "DoorControllerName", name);
            Assert.Equal("1|TCP/IP|10.0.0.7|9600", string.Join("|", door.Get("GetDoorControllerDetailsResult"), door.Get("ConnectionType"), door.Get("IPAddress"), door.Get("BaudRate")));

            // PunchDirection "0" is expected to be stored as "in".
            var punch = Soap.Call(Service, "AppenedLogs", "LoginName", "admin", "Password", "admin", "EmpCodeInDevice", pin, "LogDate", "2025-03-10 09:01:00",
                "PunchDirection", "0", "WorkCode", "0", "DeviceName", name);
            Assert.Equal("1|C" + pin + "|Door Walker|S" + pin, string.Join("|", punch.Get("AppenedLogsResult"), punch.Get("EmployeeCode"), punch.Get("EmployeeName"), punch.Get("Department")));
            // The punch lands in the table named for its month and year.
            Assert.Equal("in", Site.Sql("SELECT l.Direction FROM DeviceLogs_3_2025 l JOIN Devices d ON d.DeviceId=l.DeviceId WHERE d.SerialNumber=@SN AND l.UserId=@Pin", "@SN", serial, "@Pin", pin));
            string login = "dl" + pin, newPin = "7" + pin;
            // LAST_INSERT_ID ties the OnlineDownloader permission to the user just inserted.
            Site.Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES (@Login, @Password, '1'); INSERT INTO UserPermissions (UserId, PermissionName) VALUES (LAST_INSERT_ID(), 'OnlineDownloader')",
                "@Login", login, "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw"));
            // newPin matches no employee, so the punch creates one.
            var made = Soap.Call(Service, "AppenedLogs", "LoginName", login, "Password", "pw", "EmpCodeInDevice", newPin, "LogDate", "2025-03-10 09:05:00",
                "PunchDirection", "0", "WorkCode", "0", "DeviceName", name);
            // The created employee takes the in-device code as both its code and its name.
            Assert.Equal($"1|{newPin}|{newPin}", string.Join("|", made.Get("AppenedLogsResult"), made.Get("EmployeeCode"), made.Get("EmployeeName")));
            // An unknown device name answers 4.
            Assert.Equal("4", Soap.Call(Service, "AppenedLogs", "LoginName", "admin", "Password", "admin", "EmpCodeInDevice", pin, "LogDate", "2025-03-10 09:01:00",
                "PunchDirection", "0", "WorkCode", "0", "DeviceName", "NoSuch" + name).Get("AppenedLogsResult"));

            Soap.Call(Service, "AddDeviceConnectivityStatus", "DeviceSName", name, "DeviceStatus", "Connected");
            // The filter is a SQL-style expression on the device name. The log elements are
            // matched with no namespace, unlike with Get.
            var logs = Soap.Call(Service, "GetDeviceStatusLogs", "FilterExpression", "DeviceSName='" + name + "'").Descendants("DeviceConnectivityLogs").ToList();
            Assert.Equal("Connected|Downloader exe", string.Join("|", logs.Single().Element("Status").Value, logs.Single().Element("Source").Value));
            // A status that is unique to this run, so the count below sees only this call.
            Soap.Call(Service, "AddDeviceConnectivityStatus", "DeviceSName", "NoSuch" + name, "DeviceStatus", "Lost" + pin);
            // A name that matches no device must write no log row.
            Assert.Equal(0L, Convert.ToInt64(Site.Sql("SELECT COUNT(*) FROM DeviceConnectivityLogs WHERE Status=@Status", "@Status", "Lost" + pin)));
        }

        [Fact]
        public void GetMailDetailsAnswersTheMailSettingsWithThePasswordDecryptedToADownloaderUserAlone()
        {
            // The password is stored encrypted; the answer is expected to carry it decrypted.
            Site.Sql("UPDATE MailDetails SET SMTPUserName='mailer', SMTPPassword=@Password", "@Password",
                eTimeTrackLiteLibrary.Utilities.Encryption64.Encrypt("s3cret", "MAIL_PASSWORD_KEY_PLACEHOLDER"));
            var mail = Soap.Call(Service, "GetMailDetails", "UserName", "admin", "Password", "admin");
            Assert.Equal("noreply@localhost|mailer|s3cret", string.Join("|", mail.Get("email"), mail.Get("SMTPUserName"), mail.Get("SMTPPassword")));
            mail = Soap.Call(Service, "GetMailDetails", "UserName", "admin", "Password", "wrong");
            // With a wrong password all three elements are missing or empty. Get answers null for
            // a missing one, and string.Join writes it as empty.
            Assert.Equal("||", string.Join("|", mail.Get("email"), mail.Get("SMTPUserName"), mail.Get("SMTPPassword")));
            // Blanks the user name and password again for the tests that follow.
            Site.Sql("UPDATE MailDetails SET SMTPUserName='', SMTPPassword=''");
        }
    }
}
