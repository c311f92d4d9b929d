/*
 * Drives the device list page over HTTP as the administrator and checks what its actions leave in
 * the database. NewDevice inserts a device with a random serial and non-zero stamps. Each test
 * finds that device's row in the paged grid through WebSession.FindInGrid and posts the page's
 * form for it. The assertions read Devices, DeviceCommands and AuditLogs back through
 * WebSession.Sql. Dispose runs after each test and deletes every device whose serial has
 * NewDevice's shape.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Xunit;

namespace Web.Tests
{
    // Manage/DeviceList.aspx (Manage_DeviceList) used as a signed-in administrator would; what it
    // queued is read back from the database.
    public class DeviceListTests : IDisposable
    {
        /// <summary>The devices a test registered go, so that they count against no licence limit.</summary>
        public void Dispose() => WebSession.Sql("DELETE FROM Devices WHERE SerialNumber REGEXP '^D[0-9a-f]{9}$'");

        /// <summary>A device with stamps 12, 13 and 14; its serial number is its name.</summary>
        private static string NewDevice()
        {
            // Guid's "N" format gives 32 lowercase hex digits; nine of them after "D" form exactly
            // the shape Dispose's REGEXP matches.
            string serial = "D" + Guid.NewGuid().ToString("N").Substring(0, 9);
            // Non-zero stamps let the reset commands be seen setting each of them to 0.
            WebSession.Sql("INSERT INTO Devices (DeviceSName, SerialNumber, TransactionStamp, OpStamp, PhotoStamp) VALUES (@SN, @SN, '12', '13', '14')", "@SN", serial);
            return serial;
        }

        [Fact]
        public void EachCommandQueuesForTheCheckedDevice()
        {
            string serial = NewDevice();
            var browser = WebSession.SignIn("admin", "admin");
            browser.Get("Manage/DeviceList.aspx");
            // The captured id is the value of the selection checkbox in the row whose first cell
            // is this serial.
            string row = browser.FindInGrid("grid_Devices", "name=\"grid_Devices\\$sel\" value=\"(?<id>\\d+)\" /></td><td>" + serial + "</td>");
            var expected = new List<string>();
            // Posts one command for the checked row and requires the success alert. It then
            // appends the command strings that post should have queued to expected, keeping
            // posting order.
            Action<string, string, string, string[]> apply = (command, button, text, queued) =>
            {
                // Post merges these fields over the current page's hidden fields, so each call
                // posts from the page the previous one returned.
                var fields = WebSession.Fields("hidSelectedCommand", command, "chkSelected", "on", "grid_Devices$sel", row, button, "Go");
                // For Enroll User FP the text is the user code; every other change command shares
                // the IP text box.
                if (text != null) fields[command == "Enroll User FP" ? "txtDeviceCode" : "txt_ChangeIpAddress"] = text;
                if (command == "Enroll User FP") fields["txtFingerId"] = "2";
                browser.Post(fields);
                Assert.Contains("alert('Command added successfully.')", browser.Html);
                expected.AddRange(queued);
            };
            // Each stamp reset below also queues CHECK, and Delete All Logs queues two commands.
            apply("Clear Logs From Device", "btnOk", null, new[] { "CLEAR LOG" });
            apply("Reset Transaction Stamp", "btnOk", null, new[] { "CHECK" });
            apply("Reset OpStamp", "btnOk", null, new[] { "CHECK" });
            apply("Reset AttPhoto Stamp", "btnOk", null, new[] { "CHECK" });
            apply("Restart Device", "btnOk", null, new[] { "REBOOT" });
            apply("Unlock Door", "btnOk", null, new[] { "AC_UNLOCK" });
            apply("Get All Users", "btnOk", null, new[] { "DATA QUERY USERINFO" });
            apply("Delete All Users", "btnOk", null, new[] { "CLEAR DATA" });
            apply("Delete All Logs", "btnOk", null, new[] { "CLEAR LOG", "CLEAR PHOTO" });
            apply("Change IpAddress", "btnChangeOk", "10.1.2.3", new[] { "SET OPTION IPAddress=10.1.2.3" });
            apply("Change CardKey", "btnChangeOk", "4321", new[] { "SET OPTION CardKey=4321" });
            apply("Change WebServerIP", "btnChangeOk", "http://10.1.2.4:8080", new[] { "SET OPTION ICLOCKSVRURL=http://10.1.2.4:8080" });
            apply("Enroll User FP", "btnEnrollOk", "55", new[] { "ENROLL_FP PIN=55\tFID=2\tRETRY=2\tOVERWRITE=0" });

            // Without chkSelected the page refuses and queues nothing; the final comparison
            // confirms no extra REBOOT appears.
            browser.Post(WebSession.Fields("hidSelectedCommand", "Restart Device", "btnOk", "Apply"));
            Assert.Contains("alert('Checkbox not selected')", browser.Html);
            // The three stamps are back to 0, and the IP change was written to the device row
            // itself.
            Assert.Equal("0|0|0|10.1.2.3", WebSession.Sql("SELECT CONCAT_WS('|', TransactionStamp, OpStamp, PhotoStamp, IpAddress) FROM Devices WHERE SerialNumber=@SN", "@SN", serial));

            // Each pending command is stored as "C:UniqueId:" plus the command and a newline.
            // Ordering by DeviceCommandId must reproduce the order they were posted in.
            Assert.Equal(string.Concat(expected.Select(c => "C:UniqueId:" + c + "\n")),
                WebSession.Sql("SELECT GROUP_CONCAT(DeviceCommand ORDER BY DeviceCommandId SEPARATOR '') FROM DeviceCommands WHERE SerialNumber=@SN AND Status='Pending'", "@SN", serial));
        }

        [Fact]
        public void DeletingADeviceRemovesItAndWritesAnAuditRow()
        {
            string serial = NewDevice();
            var browser = WebSession.SignIn("admin", "admin");
            browser.Get("Manage/DeviceList.aspx");
            // Two values are taken: the row's delete argument from the grid, and the device's
            // database id for the hidden fields.
            string row = browser.FindInGrid("grid_Devices", "name=\"grid_Devices\\$sel\" value=\"(?<id>\\d+)\" /></td><td>" + serial + "</td>"), id = WebSession.Sql("SELECT DeviceId FROM Devices WHERE SerialNumber=@SN", "@SN", serial).ToString();
            browser.Post(WebSession.Fields("Hdn_DeviceId", id, "Hdn_DeviceName", serial, "grid_Devices$delete", row));
            Assert.Equal("Device deleted successfully.", browser.Text("grid_Devices_message"));
            Assert.DoesNotContain(">" + serial + "<", browser.Html);
            Assert.Equal(0L, WebSession.Sql("SELECT COUNT(*) FROM Devices WHERE SerialNumber=@SN", "@SN", serial));
            // The audit row is found by an operation name that includes this serial, so only this
            // deletion matches.
            Assert.Equal("admin|Success.", WebSession.Sql("SELECT CONCAT(UserName, '|', Description) FROM AuditLogs WHERE OperationType=@Op", "@Op", "Delete Device " + serial));
        }

        [Fact]
        public void WithoutTheDeviceManagementPermissionThePageSendsTheUserToUserPermissions()
        {
            // Signs in as a fresh user who has every administrator permission except
            // DeviceManagement.
            var browser = WebSession.SignInWithout("DeviceManagement");
            browser.Get("Manage/DeviceList.aspx");
            Assert.EndsWith("/UserPermissions.aspx", browser.Url);
        }
    }
}
