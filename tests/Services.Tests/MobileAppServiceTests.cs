/*
 * Tests the mobile app's SOAP methods. Each test instance first creates a new department, a head
 * with pin "9"+code and a staff member with pin code, and records the head as that department's
 * head. Soap.Call calls a method and reads its Result element, giving a status string or a JSON
 * list that Fields flattens for comparison. Database rows are set up and checked through Site.Sql.
 * The mail tests start Soap.ReceiveOneMail before the call that should send the mail and read its
 * Result afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using System.Xml.Linq;
using Global.Tests;
using Xunit;

namespace Services.Tests
{
    /// <summary>
    /// The mobile app's service, MobileWebService/MobileAppService.asmx, for a department head and
    /// one employee of the head's department (each test makes its own).
    /// </summary>
    public class MobileAppServiceTests
    {
        const string Service = "MobileWebService/MobileAppService.asmx";
        readonly string head, staff, staffPin, department;
        readonly long headId, staffId;

        public MobileAppServiceTests()
        {
            // The code always has eight digits, from 10000000 to 99999999: a hash of 123 gives
            // 10000123.
            string code = (Math.Abs(Guid.NewGuid().GetHashCode()) % 90000000 + 10000000).ToString();
            head = "h" + code; staff = "s" + code; staffPin = code; department = "M" + code;
            Site.Sql("INSERT INTO Departments (DepartmentFName, DepartmentSName) VALUES (@Name, @Name)", "@Name", department);
            // The head is stored with notification flag -1 and the staff member with 0. Both rows
            // take MAX(DepartmentId) among departments with the new short name.
            foreach (var (login, pin, name, notify) in new[] { (head, "9" + code, "Head " + code, -1), (staff, code, "Staff " + code, 0) })
                Site.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, DepartmentId, LoginName, LoginPassword, Email, IsRecieveNotification, Gender) " +
                    "SELECT @Pin, @Name, @Pin, MAX(DepartmentId), @Login, @Password, @Email, @Notify, 'Male' FROM Departments WHERE DepartmentSName=@Department",
                    "@Pin", pin, "@Name", name, "@Login", login, "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw"),
                    "@Email", login + "@localhost", "@Notify", notify, "@Department", department);
            // EmployeeId comes back as a boxed int, which must be unboxed as int before widening;
            // a direct (long) cast would throw InvalidCastException.
            headId = (long)(int)Site.Sql("SELECT EmployeeId FROM Employees WHERE LoginName=@Login", "@Login", head);
            staffId = (long)(int)Site.Sql("SELECT EmployeeId FROM Employees WHERE LoginName=@Login", "@Login", staff);
            // The head is recorded under company 1 and the department read from the head's own
            // row.
            Site.Sql("INSERT INTO DepartmentHeads (CompanyId, DepartmentId, EmployeeId) SELECT 1, DepartmentId, @Head FROM Employees WHERE EmployeeId=@Head", "@Head", headId);
        }

        /// <summary>
        /// Returns the text of the response's "&lt;method&gt;Result" element.
        /// </summary>
        static string Call(string method, params object[] args) => Soap.Call(Service, method, args).Get(method + "Result");

        /// <summary>The named fields of each row of a JSON list, "|" between fields and "/" between rows.</summary>
        static string Fields(string json, params string[] names) =>
            string.Join("/", new JavaScriptSerializer().Deserialize<List<Dictionary<string, object>>>(json).Select(row => string.Join("|", names.Select(name => row[name]))));

        [Fact]
        public void CheckAuthorisedUserTellsAHeadFromAnEmployeeAndRefusesAWrongPassword()
        {
            // A head's answer is "id|||pin|||name:yes:Done", and a plain employee's ends in
            // ":no:Done".
            Assert.Equal($"{headId}|||9{staffPin}|||Head {staffPin}:yes:Done", Call("CheckAuthorisedUser", "UserName", head, "UserPassword", "pw"));
            Assert.EndsWith(":no:Done", Call("CheckAuthorisedUser", "UserName", staff, "UserPassword", "pw"));
            Assert.Equal("Invalid UserName/Password", Call("CheckAuthorisedUser", "UserName", staff, "UserPassword", "wrong"));
        }

        [Fact]
        public void AttendanceIsMarkedWithPhotoAndPlaceOnlyInsideTheGeofence()
        {
            Site.Sql("INSERT INTO Geofences (GeofenceName, Locations) VALUES (@Name, '19.0760,72.8777,200:18.5204,73.8567,100')", "@Name", department);
            Site.Sql("UPDATE Employees SET GeofenceId=(SELECT MAX(GeofenceId) FROM Geofences WHERE GeofenceName=@Name) WHERE EmployeeId=@Id", "@Name", department, "@Id", staffId);
            // The monthly table name has an unpadded month, e.g. DeviceLogs_7_2025.
            string table = $"DeviceLogs_{DateTime.Now.Month}_{DateTime.Now.Year}";
            object[] Mark(string latitude, string longitude) => new object[] { "LoginName", staff, "Direction", "In", "fileName", "", "Latitude", latitude, "Longitude", longitude,
                "PhotoBase64String", Convert.ToBase64String(new byte[] { 0xFF, 0xD8, 0xFF, 0xD9 }), "LocationAddress", "Shivajinagar, Pune" };

            // 18.6000 lies 0.0796 degrees of latitude from the second location and is refused.
            // 18.5210 lies 0.0006 away and is accepted.
            Assert.Equal("Invalid Geofence Location.", Call("MarkEmployeeAttendance", Mark("18.6000", "73.8567")));
            Assert.Equal("Success", Call("MarkEmployeeAttendance", Mark("18.5210", "73.8560")));
            // Only one row exists, so the refused mark stored nothing. The direction is stored as
            // "in", and the photo keeps its four decoded bytes.
            Assert.Equal($"1|2|in|18.5210|-1|Shivajinagar, Pune|4", Site.Sql($"SELECT CONCAT(COUNT(*), '|', MAX(DeviceId), '|', MAX(Direction), '|', MAX(Latitude), '|', MAX(IsApproved), '|', MAX(LocationAddress), '|', MAX(LENGTH(AttendancePhoto))) FROM {table} WHERE UserId=@Pin", "@Pin", staffPin));
        }

        [Fact]
        public void TheListsComeBackAsJsonForTheLoginsEmployees()
        {
            Site.Sql("INSERT INTO AttendanceLogs (EmployeeId, AttendanceDate, ShiftId, InTime, OutTime, PunchRecords, Duration, StatusCode) VALUES (@Id, '2025-04-01', 1, '2025-04-01 09:05', '2025-04-01 18:00', '', 535, 'P')", "@Id", staffId);
            // The first look at April 2025's punches makes its monthly table.
            Assert.Equal("[]", Call("GetPunchLogs", "LoginName", staff, "FromDate", "2025-04-01", "ToDate", "2025-04-01", "Status", "All", "AccessType", "self", "EmployeeCode", ""));
            // Inserted after the call above has created the April 2025 table.
            Site.Sql("INSERT INTO DeviceLogs_4_2025 (DeviceId, UserId, LogDate, Direction, IsApproved) VALUES (0, @Pin, '2025-04-01 09:05', 'in', 0)", "@Pin", staffPin);
            Site.Sql("INSERT INTO EmployeeShifts (EmployeeId, ShiftId, FromDate, ToDate) VALUES (@Id, 1, '2025-01-01', '2025-12-31')", "@Id", staffId);
            Site.Sql("INSERT INTO LeaveTypes (LeaveTypeFName, LeaveTypeSName, YearlyLimit) VALUES ('Casual', @Type, 10)", "@Type", department);
            Site.Sql("INSERT INTO LeaveEntries (EmployeeId, LeaveTypeId, FromDate, ToDate, LeaveStatus, IsApproved, Remarks) SELECT @Id, MAX(LeaveTypeId), '2025-04-02', '2025-04-03', 'FullDay', 0, 'fever' FROM LeaveTypes WHERE LeaveTypeSName=@Type", "@Id", staffId, "@Type", department);
            Site.Sql("INSERT INTO SpecialOffEntries (EmployeeId, FromDate, ToDate, BeginTime, EndTime, IsApproved, Remarks) VALUES (@Id, '2025-04-04', '2025-04-04', '10:00', '16:00', -1, 'site visit')", "@Id", staffId);
            object[] Others(params object[] more) => new object[] { "LoginName", head, "FromDate", "2025-04-01", "ToDate", "2025-04-30" }.Concat(more).ToArray();

            // With "others" and "All", the head sees the staff member's day, and ShiftId 1 comes
            // back as GS.
            Assert.Equal($"{staffPin}|Staff {staffPin}|2025-04-01|P|09:05|18:00|535|GS", Fields(Call("GetAttendanceLogs", Others("AccessType", "others", "EmployeeCode", "All")),
                "EmployeeCode", "EmployeeName", "AttendanceDate", "Status", "InTime", "OutTime", "Duration", "Shift"));
            Assert.Equal($"{staffPin}|2025-04-01 09:05:00|in|Not Approved", Fields(Call("GetPunchLogs", Others("Status", "NotApproved", "AccessType", "others", "EmployeeCode", "All")),
                "EmployeeCode", "LogDateTime", "Direction", "Status"));
            // The single punch is not approved, so the Approved list is empty.
            Assert.Equal("[]", Call("GetPunchLogs", Others("Status", "Approved", "AccessType", "others", "EmployeeCode", "All")));
            Assert.Equal($"{staffPin}|GS|Shift|2025-01-01|2025-12-31", Fields(Call("GetShifts", Others("AccessType", "others", "EmployeeCode", staffPin)), "EmployeeCode", "ShiftCode", "ShiftType", "FromDate", "ToDate"));
            Assert.Equal($"{staffPin}|{department}|2025-04-02|2025-04-03|FullDay|0|fever", Fields(Call("GetEmployeeLeaveEntries", Others("AccessType", "others", "LeaveStatus", "All", "EmployeeCode", "All")),
                "EmployeeCode", "LeaveTypeCode", "FromDate", "ToDate", "LeaveStatus", "IsApproved", "Remarks"));
            // The OD entry was stored with IsApproved -1 and is listed under Approved.
            Assert.Equal($"{staffPin}|OD|2025-04-04|10:00|16:00|site visit", Fields(Call("GetEmployeeODEntries", Others("AccessType", "others", "ODStatus", "Approved", "EmployeeCode", "All")),
                "EmployeeCode", "SpecialType", "FromDate", "BeginTime", "EndTime", "Remarks"));
            // The limit is 10 and the unapproved leave spans 2 and 3 April, so 2 days are taken
            // and 8 remain. Contains is used because other leave types are listed too.
            Assert.Contains($"{department}|2025|10|2|8", Fields(Call("GetEmployeeLeaveBalance", "LoginName", staff, "EmployeeId", staffId, "LeaveYear", "2025"),
                "LeaveTypeCode", "LeaveYear", "ActualLeaves", "LeaveTaken", "LeaveBalance"));
            Assert.Contains(department, Fields(Call("GetLeaveTypes", "LoginName", staff), "LeaveTypeCode"));
            // A head asks for a female employee's balance of a leave type for women alone.
            Site.Sql("UPDATE Employees SET Gender='Female' WHERE EmployeeId=@Id", "@Id", staffId);
            Site.Sql("UPDATE LeaveTypes SET Gender='Female' WHERE LeaveTypeSName=@Type", "@Type", department);
            // After both rows are set to Female, the head's request still returns the same
            // balance.
            Assert.Contains($"{department}|2025|10|2|8", Fields(Call("GetEmployeeLeaveBalance", "LoginName", head, "EmployeeId", staffId, "LeaveYear", "2025"),
                "LeaveTypeCode", "LeaveYear", "ActualLeaves", "LeaveTaken", "LeaveBalance"));
            // The head's list holds only the staff member, and the staff member sees the head as
            // department head.
            Assert.Equal($"{staffId}|{staffPin}|Staff {staffPin}", Fields(Call("GetEmployeesDetails", "LoginName", head), "EmployeeId", "EmployeeCode", "EmployeeName"));
            Assert.Equal($"{headId}|Head {staffPin}", Fields(Call("GetDepartmentHeads", "LoginName", staff), "EmployeeId", "EmployeeName"));
        }

        [Fact]
        public void LeaveIsAppliedApprovedAndDeletedAndTheHeadAndTheEmployeeAreMailed()
        {
            Site.Sql("INSERT INTO LeaveTypes (LeaveTypeFName, LeaveTypeSName, YearlyLimit) VALUES ('Sick', @Type, 3)", "@Type", department);
            string type = Site.Sql("SELECT MAX(LeaveTypeId) FROM LeaveTypes WHERE LeaveTypeSName=@Type", "@Type", department).ToString();
            object[] Leave(string to) => new object[] { "LoginName", staff, "EmployeeId", staffId, "FromDate", "2025-07-07", "ToDate", to, "LeaveTypeId", type,
                "LeaveDurationStatus", "FullDay", "Remarks", "flu", "LeaveTypeName", "Sick", "DepartmentHeads", $"9{staffPin}:Head {staffPin}" };
            object[] forHead = Leave("2025-07-08");
            // Index 3 holds the EmployeeId value, so the staff login now asks to apply leave for
            // the head and is refused.
            forHead[3] = headId;
            Assert.Equal("Not authorised to apply leave for this employee.", Call("ApplyEmployeeLeave", forHead));
            // 7 to 10 July is four days against a limit of 3, so it is refused; 7 to 8 July below
            // is two days and accepted.
            Assert.Equal("No sufficient balance to apply leave.", Call("ApplyEmployeeLeave", Leave("2025-07-10")));

            // The receiver is started before the call so the mail sent during it is caught.
            var toHead = Soap.ReceiveOneMail();
            Assert.Equal("Leave Request Submitted Successfully. ", Call("ApplyEmployeeLeave", Leave("2025-07-08")));
            Assert.Contains($"RCPT TO:<{head}@localhost>", toHead.Result);
            Assert.Contains($"Sick Leave Applied By Employee '{staffPin}:Staff {staffPin}'", toHead.Result);
            string id = Site.Sql("SELECT LeaveEntryId FROM LeaveEntries WHERE EmployeeId=@Id AND IsApproved=0", "@Id", staffId).ToString();

            var toStaff = Soap.ReceiveOneMail();
            // ApprovedBy is sent empty, yet the row is expected to hold the head's name.
            // IsApproved true is stored as -1.
            Assert.Equal("Leave Entry Updated Successfully. ", Call("UpdateEmployeeLeave", "LoginName", head, "EmployeeId", staffId, "FromDate", "2025-07-07", "ToDate", "2025-07-08",
                "LeaveTypeId", type, "LeaveTypeName", "Sick", "LeaveDurationStatus", "FullDay", "Remarks", "get well", "IsApproved", true, "ApprovedBy", "", "LeaveEntryId", id,
                "PreviousApproved", false, "CreatedDate", "2025-07-01 10:00"));
            Assert.Contains($"RCPT TO:<{staff}@localhost>", toStaff.Result);
            Assert.Contains("Your leave request has been Approved", toStaff.Result);
            Assert.Equal($"-1|Head {staffPin}|get well", Site.Sql("SELECT CONCAT(IsApproved, '|', ApprovedBy, '|', Remarks) FROM LeaveEntries WHERE LeaveEntryId=@Id", "@Id", int.Parse(id)));

            // Deleting by id must remove the row, whatever its approval state.
            Assert.Equal("Leave Entry Deleted Successfully. ", Call("DeleteLeaveEntry", "LoginName", head, "LeaveEntryId", id));
            Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM LeaveEntries WHERE LeaveEntryId=@Id", "@Id", int.Parse(id)));
        }

        [Fact]
        public void OutdoorDutyIsAppliedApprovedAndDeletedAndTheHeadAndTheEmployeeAreMailed()
        {
            var toHead = Soap.ReceiveOneMail();
            Assert.Equal("OD Request Submitted Successfully. ", Call("ApplyEmployeeOD", "LoginName", staff, "EmployeeId", staffId, "FromDate", "2025-08-05", "ToDate", "2025-08-05",
                "BeginTime", "10:00", "EndTime", "15:30", "Duration", "330", "Remarks", "client", "DepartmentHeads", $"9{staffPin}:Head {staffPin}"));
            Assert.Contains($"RCPT TO:<{head}@localhost>", toHead.Result);
            Assert.Contains("OD Applied By Employee", toHead.Result);
            string id = Site.Sql("SELECT SpecialOffEntryId FROM SpecialOffEntries WHERE EmployeeId=@Id AND IsApproved=0 AND BeginTime='10:00' AND EndTime='15:30'", "@Id", staffId).ToString();

            // The staff member may not approve their own OD, even with the correct entry id.
            Assert.Equal("Not authorised to approve this OD entry.", Call("UpdateEmployeeOD", "LoginName", staff, "EmployeeId", staffId, "FromDate", "2025-08-05", "ToDate", "2025-08-05",
                "BeginTime", "10:00", "EndTime", "15:30", "Duration", "330", "Remarks", "client", "IsApproved", true, "ApprovedBy", "", "ODEntryId", id,
                "PreviousApproved", false, "CreatedDate", "2025-08-01 10:00"));
            var toStaff = Soap.ReceiveOneMail();
            // The head moves the end to 16:00 and sends 360 minutes, the span from 10:00; the 330
            // sent earlier matched 10:00 to 15:30.
            Assert.Equal("OD Entry Updated Successfully. ", Call("UpdateEmployeeOD", "LoginName", head, "EmployeeId", staffId, "FromDate", "2025-08-05", "ToDate", "2025-08-05",
                "BeginTime", "10:00", "EndTime", "16:00", "Duration", "360", "Remarks", "client", "IsApproved", true, "ApprovedBy", "", "ODEntryId", id,
                "PreviousApproved", false, "CreatedDate", "2025-08-01 10:00"));
            Assert.Contains($"RCPT TO:<{staff}@localhost>", toStaff.Result);
            Assert.Contains("Your OD request has been Approved", toStaff.Result);
            Assert.Equal($"-1|16:00|Head {staffPin}", Site.Sql("SELECT CONCAT(IsApproved, '|', EndTime, '|', ApprovedBy) FROM SpecialOffEntries WHERE SpecialOffEntryId=@Id", "@Id", int.Parse(id)));

            // After deletion, no row with that id remains.
            Assert.Equal("OD Entry Deleted Successfully. ", Call("DeleteODEntry", "LoginName", head, "ODEntryId", id));
            Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM SpecialOffEntries WHERE SpecialOffEntryId=@Id", "@Id", int.Parse(id)));
        }
    }
}
