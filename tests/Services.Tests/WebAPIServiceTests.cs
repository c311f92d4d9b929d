/*
 * Drives the integration SOAP service end to end. Each test seeds devices or rows through Site.Sql
 * and calls a service method through the local Call wrapper, which appends the admin credentials.
 * It then checks both the SOAP answer and the rows or queued device command text that the call
 * left in the database. Command reads a queued command back by the id the service answered,
 * DeviceId maps a serial to its key, and Code makes fresh nine-digit employee codes. xUnit builds
 * a new instance for each test and disposes it afterwards.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using Global.Tests;
using Xunit;

namespace Services.Tests
{
    /// <summary>The integration service, WebAPIService.asmx: device commands, punches and imports.</summary>
    public class WebAPIServiceTests : IDisposable
    {
        /// <summary>The devices a test registered go, so that they count against no licence limit.</summary>
        public void Dispose() => Site.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'G%'");

        const string Service = "WebAPIService.asmx";
        /// <summary>
        /// Name, value pairs in the same form Soap.Call takes.
        /// </summary>
        static readonly object[] Admin = { "UserName", "admin", "UserPassword", "admin" };

        /// <summary>
        /// The admin pairs come after the caller's arguments. Tests that need other credentials
        /// call Soap.Call directly.
        /// </summary>
        static XElement Call(string method, params object[] args) => Soap.Call(Service, method, args.Concat(Admin).ToArray());

        /// <summary>
        /// The result always has nine digits: a hash of 5 gives 5 % 900000000 + 100000000 =
        /// 100000005.
        /// </summary>
        static string Code() => (Math.Abs(Guid.NewGuid().GetHashCode()) % 900000000 + 100000000).ToString();

        /// <summary>
        /// Command ids come back from the service as strings, hence int.Parse before the query.
        /// </summary>
        static string Command(string id) => (string)Site.Sql("SELECT DeviceCommand FROM DeviceCommands WHERE DeviceCommandId=@Id", "@Id", int.Parse(id));

        /// <summary>
        /// Returned as object so it can be passed straight on as a query parameter.
        /// </summary>
        static object DeviceId(string serial) => Site.Sql("SELECT DeviceId FROM Devices WHERE SerialNumber=@SN", "@SN", serial);

        [Fact]
        public void AddEmployeeIsQueuedForTheMasterAndItsSlaveAndGetrequestRefusesItToADeviceNotActivated()
        {
            string master = Site.NewDevice(), slave = Site.NewDevice(), pin = Code();
            // MasterId=1 marks this device as a master.
            Site.Sql("UPDATE Devices SET MasterId=1 WHERE SerialNumber=@SN", "@SN", master);
            // The slave is linked to the master through the master's DeviceId, not its serial.
            Site.Sql("UPDATE Devices SET MasterDeviceId=@Master WHERE SerialNumber=@SN", "@Master", DeviceId(master), "@SN", slave);
            // CommandId is sent as 0 and the service answers the id of the command it queued.
            // APIKey is empty.
            var added = Call("AddEmployee", "APIKey", "", "EmployeeCode", pin, "EmployeeName", "Api One", "CardNumber", "123", "SerialNumber", master, "CommandId", 0);
            Assert.Equal("success", added.Get("AddEmployeeResult"));
            string id = added.Get("CommandId");
            // Tab-separated user fields ending in a newline; card 123 comes from the request, with
            // Grp=1 and Expires=0.
            string user = $"DATA USER PIN={pin}\tName=Api One\tPri=0\tPasswd=\tCard=123\tGrp=1\tExpires=0\n";
            // The master's command carries the "C:UniqueId:" prefix in front of the user line.
            Assert.Equal("C:UniqueId:" + user, Command(id));
            // COUNT(*) comes back as a long, hence 1L. Exactly one command for the slave contains
            // the same PIN line.
            Assert.Equal(1L, Site.Sql("SELECT COUNT(*) FROM DeviceCommands WHERE SerialNumber=@SN AND DeviceCommand LIKE @Text", "@SN", slave, "@Text", $"%DATA USER PIN={pin}%"));

            Assert.Equal("Pending", Call("GetCommandStatus", "CommandId", id).Get("GetCommandStatusResult"));
            // The master's poll answers only "OK\n" with no command line, and afterwards the
            // status changes from Pending to W-Error.
            Assert.Equal("OK\n", Site.Client.GetStringAsync("getrequest.aspx?SN=" + master).Result);
            Assert.Equal("W-Error", Call("GetCommandStatus", "CommandId", id).Get("GetCommandStatusResult"));
        }

        [Fact]
        public void AFaceTerminalGetsTheMuaiFormWithTheStoredFaceDecrypted()
        {
            string serial = Site.NewDevice(), code = Code();
            // The MUAI face type switches the command to the semicolon form checked below.
            Site.Sql("UPDATE Devices SET FaceDeviceType='MUAI' WHERE SerialNumber=@SN", "@SN", serial);
            Site.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice) VALUES (@Code, 'Face Owner', @Code)", "@Code", code);
            // The face template is stored encrypted; the command is expected to carry its plain
            // text.
            Site.Sql("INSERT INTO EmployeeBio (EmployeeId, BioType, BioId, Bio) SELECT EmployeeId, 'Face', 121, @Bio FROM Employees WHERE EmployeeCode=@Code", "@Code", code, "@Bio",
                eTimeTrackLiteLibrary.Utilities.Encryption64.Encrypt("FACE-121", "YOUR_ENCRYPTION_KEY"));
            // The name and group are sent empty, so the expected "Face Owner" comes from the
            // stored employee; company "Default" is named by short name.
            var added = Call("AddEmployeeByCompanyShortName", "APIKey", "", "EmployeeCode", code, "EmployeeName", "", "CardNumber", "55", "GroupId", "",
                "CompanyCode", "Default", "SerialNumber", serial, "CommandId", 0);
            Assert.Equal("success", added.Get("AddEmployeeByCompanyShortNameResult"));
            string b64(string text) => Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(text));
            // Base64 code and name, card 55, 0, the decrypted face and a trailing semicolon, with
            // no "C:UniqueId:" prefix.
            Assert.Equal($"{b64(code)};{b64("Face Owner")};55;0;FACE-121;", Command(added.Get("CommandId")));
            // The command row's Kind column marks the MUAI form.
            Assert.Equal("MUAI", Site.Sql("SELECT Kind FROM DeviceCommands WHERE DeviceCommandId=@Id", "@Id", int.Parse(added.Get("CommandId"))));
        }

        [Fact]
        public void EachCommandMethodQueuesItsCommand()
        {
            // other never gets an employee row; it appears only in the delete batch.
            string serial = Site.NewDevice(), code = Code(), other = Code();
            // RFID 88 becomes Card=88 in the user line from AddMultipleEmployees.
            Site.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, EmployeeRFIDNumber) VALUES (@Code, 'Multi One', @Code, '88')", "@Code", code);
            // A 5-character template, hence Size=5 in the fingerprint line.
            Site.Sql("INSERT INTO EmployeeBio (EmployeeId, BioType, BioId, Bio, BioVersion) SELECT EmployeeId, 'Fingerprint', 3, 'FPTMP', '10.0' FROM Employees WHERE EmployeeCode=@Code", "@Code", code);
            object[] device = { "APIKey", "", "SerialNumber", serial };
            // Appends the id output element with value 0, asserts success and answers the id or id
            // list the service returned.
            string Queued(string method, string idName, params object[] args)
            {
                var answer = Call(method, device.Concat(args).Concat(new object[] { idName, 0 }).ToArray());
                Assert.Equal("success", answer.Get(method + "Result"));
                return answer.Get(idName);
            }

            Assert.Equal($"C:UniqueId:DATA DEL_USER PIN={code}\n", Command(Queued("DeleteUser", "CommandId", "EmployeeCode", code)));
            // Blocking is expected to show as Grp=100 in an UPDATE USERINFO line.
            Assert.Equal($"C:UniqueId:DATA UPDATE USERINFO PIN={code}\tName=Multi One\tGrp=100\n", Command(Queued("BlockUnblockUser", "CommandId", "EmployeeCode", code, "EmployeeName", "Multi One", "IsBlock", true)));
            // Finger 6 with overwrite true gives FID=6, RETRY=2 and OVERWRITE=1.
            Assert.Equal($"C:UniqueId:ENROLL_FP PIN={code}\tFID=6\tRETRY=2\tOVERWRITE=1\n", Command(Queued("EnrollUserFP", "CommandId", "EmployeeCode", code, "FingerIndexNumber", 6, "isOverWrite", true)));
            // Face enrolment uses the same ENROLL_FP command with FID=111, RETRY=1 and OVERWRITE=0
            // for false.
            Assert.Equal($"C:UniqueId:ENROLL_FP PIN={code}\tFID=111\tRETRY=1\tOVERWRITE=0\n", Command(Queued("EnrollUserFace", "CommandId", "EmployeeCode", code, "isOverWrite", false)));

            // CommandIds is a comma list with a trailing comma, so "41,42," trims and splits into
            // ["41", "42"].
            var ids = Queued("AddMultipleEmployees", "CommandIds", "EmployeesDataInJsonFormat", $"[{{\"EmployeeCode\":\"{code}\"}}]").TrimEnd(',').Split(',');
            Assert.Equal(2, ids.Length);
            // Unlike AddEmployee, this user line has Grp=0, and the card is taken from the stored
            // RFID.
            Assert.Equal($"C:UniqueId:DATA USER PIN={code}\tName=Multi One\tPri=0\tPasswd=\tCard=88\tGrp=0\tExpires=0\n", Command(ids[0]));
            Assert.Equal($"C:UniqueId:DATA FP PIN={code}\tFID=3\tValid=1\tSize=5\tTMP=FPTMP\n", Command(ids[1]));

            // The second record's employee does not exist, yet a delete command is still queued
            // for it.
            ids = Queued("DeleteMultipleEmployees", "CommandIds", "EmployeesDataInJsonFormat", $"[{{\"EmployeeCode\":\"{code}\"}},{{\"EmployeeCode\":\"{other}\"}}]").TrimEnd(',').Split(',');
            Assert.Equal($"C:UniqueId:DATA DEL_USER PIN={other}\n", Command(ids[1]));
        }

        [Fact]
        public void GetTransactionsLogAnswersTheDevicesPunchesInTheRange()
        {
            string serial = Site.NewDevice();
            // One whole day. strDataList is sent empty and comes back filled as an output element.
            object[] range = { "FromDateTime", "2025-02-03 00:00", "ToDateTime", "2025-02-03 23:59", "SerialNumber", serial, "strDataList", "" };
            // With no punches the result is empty rather than "Logs Count:0".
            Assert.Equal("", Call("GetTransactionsLog", range).Get("GetTransactionsLogResult"));
            // Two punches fall inside the range and one on the next day. The table whose name
            // carries the punches' month and year is the one this range reads.
            foreach (string time in new[] { "2025-02-03 08:59:00", "2025-02-03 18:01:00", "2025-02-04 09:00:00" })
                Site.Sql("INSERT INTO DeviceLogs_2_2025 (DeviceId, UserId, LogDate, Direction) VALUES (@Id, '71', @Time, 'in')", "@Id", DeviceId(serial), "@Time", DateTime.Parse(time));
            var logs = Call("GetTransactionsLog", range);
            // The next-day punch is left out of the count.
            Assert.Equal("Logs Count:2", logs.Get("GetTransactionsLogResult"));
            // Each entry is user id, time and direction, tab-separated; the earliest punch comes
            // first.
            Assert.StartsWith("71\t2025-02-03 08:59:00\tin", logs.Get("strDataList"));
        }

        [Fact]
        public void AWrongPasswordAndAnUnknownSerialAreRefused()
        {
            string serial = Site.NewDevice();
            // Goes through Soap.Call directly so that the wrong password is the only credential
            // sent.
            Assert.Equal("Unathorised User", Soap.Call(Service, "AddEmployee", "EmployeeCode", "1", "EmployeeName", "X", "CardNumber", "", "SerialNumber", serial,
                "UserName", "admin", "UserPassword", "wrong", "CommandId", 0).Get("AddEmployeeResult"));
            // The unknown serial is made by prefixing the real one with "NO".
            Assert.Equal("Device Not Exists", Call("AddEmployee", "EmployeeCode", "1", "EmployeeName", "X", "CardNumber", "", "SerialNumber", "NO" + serial, "CommandId", 0).Get("AddEmployeeResult"));
        }

        [Fact]
        public void EmployeesLeaveEntriesAndHolidaysAreImportedFromJson()
        {
            // The department short name is new on each run, so the import itself must create it.
            string code = Code(), department = "D" + code;
            var employees = Call("AddMultipleEmployeesToDB", "EmployeesDataInJsonFormat", $"[{{\"EmployeeCode\":\"{code}\",\"EmployeeName\":\"Imported One\",\"CompanySName\":\"Default\"," +
                $"\"DepartmentSName\":\"{department}\",\"Gender\":\"female\",\"DateOfJoin\":\"2025-01-15\",\"EmployeeStatus\":\"Working\"}},{{\"EmployeeCode\":\"9{code}\",\"CompanySName\":\"Default\"}}]", "ErrorStatus", "");
            // The call still answers success when a record fails; that record's error goes to
            // ErrorStatus with its 1-based number.
            Assert.Equal("success", employees.Get("AddMultipleEmployeesToDBResult"));
            Assert.Equal($"Error at record number: 2 EmployeeCode: 9{code} Department name cannot be empty.", employees.Get("ErrorStatus"));
            // Gender "female" is expected to be stored as "Female", and the join shows the
            // employee was tied to the new department.
            Assert.Equal("Imported One|Female|" + department, Site.Sql("SELECT CONCAT(e.EmployeeName, '|', e.Gender, '|', d.DepartmentSName) FROM Employees e JOIN Departments d ON d.DepartmentId=e.DepartmentId WHERE e.EmployeeCode=@Code", "@Code", code));
            // The import also gives the employee a shift ending on the last day of the current
            // year.
            Assert.Equal(1L, Site.Sql("SELECT COUNT(*) FROM EmployeeShifts s JOIN Employees e ON e.EmployeeId=s.EmployeeId WHERE e.EmployeeCode=@Code AND s.ToDate=@End", "@Code", code, "@End", new DateTime(DateTime.Today.Year, 12, 31)));

            string type = "T" + code.Substring(0, 6);
            Site.Sql("INSERT INTO LeaveTypes (LeaveTypeFName, LeaveTypeSName) VALUES ('Trip leave', @Type)", "@Type", type);
            // The first record is valid. The second names an unknown employee, so it fails each
            // time.
            string Leave(string duration) => $"[{{\"EmployeeCode\":\"{code}\",\"LeaveFromDate\":\"2025-06-02\",\"LeaveToDate\":\"2025-06-03\",\"LeaveDuration\":\"{duration}\",\"LeaveTypeSName\":\"{type}\",\"IsApproved\":\"true\",\"Remarks\":\"trip\"}}," +
                $"{{\"EmployeeCode\":\"NO{code}\",\"LeaveFromDate\":\"2025-06-02\",\"LeaveToDate\":\"2025-06-02\",\"LeaveDuration\":\"Full Day\",\"LeaveTypeSName\":\"{type}\",\"IsApproved\":\"false\",\"Remarks\":\"\"}}]";
            var leaves = Call("AddMultipleLeaveEntries", "LeaveEntryDataInJsonFormat", Leave("Full Day"), "ErrorStatus", "");
            Assert.Equal($"Error at record number: 2 EmployeeCode: NO{code} Employee code not exists", leaves.Get("ErrorStatus"));
            // The half-day import is not checked here; its effect is read from the table below.
            Call("AddMultipleLeaveEntries", "LeaveEntryDataInJsonFormat", Leave("Half Day"), "ErrorStatus", "");
            // After both imports one leave row remains, with status HalfDay, ToDate equal to the
            // from date, IsApproved -1 for "true" and admin as approver.
            Assert.Equal("1|HalfDay|2025-06-02|-1|admin", Site.Sql("SELECT CONCAT(COUNT(*), '|', MAX(l.LeaveStatus), '|', MAX(l.ToDate), '|', MAX(l.IsApproved), '|', MAX(l.ApprovedBy)) FROM LeaveEntries l JOIN Employees e ON e.EmployeeId=l.EmployeeId WHERE e.EmployeeCode=@Code", "@Code", code));

            // A random day up to 19999 days after a fixed far-future start, so it is unlikely to
            // clash with existing holidays.
            string day = new DateTime(2090, 1, 1).AddDays(Math.Abs(Guid.NewGuid().GetHashCode()) % 20000).ToString("yyyy-MM-dd");
            string holiday = $"[{{\"HolidayName\":\"Founders {code}\",\"HolidayDate\":\"{day}\",\"CompanySName\":\"Default\",\"Remarks\":\"r\"}}]";
            // A clean add leaves ErrorStatus empty, and the "Default" company is expected to be
            // CompanyId 1.
            Assert.Equal("", Call("AddOrDeleteMultipleHolidays", "HolidaysDataInJsonFormat", holiday, "OperationType", "add", "ErrorStatus", "").Get("ErrorStatus"));
            Assert.Equal(1L, Site.Sql("SELECT COUNT(*) FROM Holidays WHERE HolidayDate=@Day AND CompanyId=1", "@Day", DateTime.Parse(day)));
            // Adding the same holiday again is reported in ErrorStatus, not silently duplicated.
            Assert.Contains("already exists", Call("AddOrDeleteMultipleHolidays", "HolidaysDataInJsonFormat", holiday, "OperationType", "add", "ErrorStatus", "").Get("ErrorStatus"));
            Call("AddOrDeleteMultipleHolidays", "HolidaysDataInJsonFormat", holiday, "OperationType", "delete", "ErrorStatus", "");
            // No company filter here, so the delete must have left no holiday on that day at all.
            Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM Holidays WHERE HolidayDate=@Day", "@Day", DateTime.Parse(day)));
        }
    }
}
