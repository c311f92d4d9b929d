/*
 * Walks one employee through the employee page as the administrator: add basic details, try the
 * same code again, add other details, find it in the grid, then delete it. Each step's result is
 * read from the grid's message element, and the stored columns are read back with WebSession.Sql.
 * A device inserted first lets the deletion be seen queuing a delete-user command for it. Dispose
 * runs after each test and removes rows with the JW, JWDEV and jwuser prefixes.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Xunit;

namespace Web.Tests
{
    // Manage/Employees.aspx (Manage_Employees) used as a signed-in administrator would: an employee
    // added and changed through its forms, listed, then deleted; read back from the database.
    public class EmployeesTests : IDisposable
    {
        /// <summary>The employee, device and user a test made go (the licence counts employees and devices).</summary>
        public void Dispose()
        {
            WebSession.Sql("DELETE FROM Employees WHERE EmployeeCode LIKE 'JW%'");
            WebSession.Sql("DELETE FROM DeviceCommands WHERE SerialNumber LIKE 'JWDEV%'");
            WebSession.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'JWDEV%'");
            WebSession.Sql("DELETE FROM Users WHERE Login LIKE 'jwuser%'");
        }

        [Fact]
        public void AnEmployeeAddedAndChangedIsListedThenDeletedWithTheDevicesDeleteCommandAndAnAuditRow()
        {
            // The random suffix keeps the serial unique, while Dispose's LIKE 'JWDEV%' still
            // matches it.
            string serial = "JWDEV" + Guid.NewGuid().ToString("N").Substring(0, 8);
            WebSession.Sql("INSERT INTO Devices (DeviceSName, SerialNumber) VALUES (@SN, @SN)", "@SN", serial);
            var browser = WebSession.SignIn("admin", "admin");
            browser.Get("Manage/Employees.aspx");
            // An Hdn_EmployeeId of 0 marks a new employee. The joining date comes from three
            // drop-downs and is stored as 2021-02-03.
            var basic = WebSession.Fields("grid_Employees$insert", "1", "hdn_TypeOfSaveOperation", "Save", "hdn_WhichDetails", "BasicDetails", "Hdn_EmployeeId", "0",
                "grid_Employees$rec$EmployeeCode", "JW1", "grid_Employees$rec$EmployeeName", "Web One", "grid_Employees$rec$Designation", "Clerk",
                "grid_Employees$rec$Status", "Working", "drp_DOJYear", "2021", "drp_DOJmonth", "02", "drp_DOJday", "03");
            browser.Post(basic);
            Assert.Equal("Employee Added Successfully. ", browser.Text("grid_Employees_message"));
            string id = WebSession.Sql("SELECT EmployeeId FROM Employees WHERE EmployeeCode='JW1'").ToString();
            // Fields the form did not send come back filled: the device code equals the employee
            // code, and DOR is 3000-01-01.
            Assert.Equal("Web One|JW1|Clerk|2021-02-03|Working|3000-01-01", WebSession.Sql("SELECT CONCAT_WS('|', EmployeeName, EmployeeCodeInDevice, Designation, DOJ, Status, DOR) FROM Employees WHERE EmployeeId=@Id", "@Id", id));
            // Posting the same basic fields again must be refused as a duplicate code.
            browser.Post(basic);
            Assert.Equal("Employee code already exists.", browser.Text("grid_Employees_message"));

            // OtherDetails updates the employee named by Hdn_EmployeeId and Hdn_EmployeeCode
            // instead of adding one.
            browser.Post(WebSession.Fields("grid_Employees$insert", "1", "hdn_TypeOfSaveOperation", "Save", "hdn_WhichDetails", "OtherDetails", "Hdn_EmployeeId", id, "Hdn_EmployeeCode", "JW1",
                "grid_Employees$rec$FatherName", "Father", "grid_Employees$rec$eMail", "jw1@localhost", "drp_DOBYear", "1990", "drp_DOBMonth", "12", "drp_DOBDay", "24"));
            Assert.Equal("Employee Details Updated Successfully. ", browser.Text("grid_Employees_message"));
            Assert.Equal("Father|jw1@localhost|1990-12-24", WebSession.Sql("SELECT CONCAT_WS('|', FatherName, Email, DOB) FROM Employees WHERE EmployeeId=@Id", "@Id", id));
            // The empty id group only lets the match succeed, so this just asserts the row appears
            // on some grid page.
            browser.FindInGrid("grid_Employees", "<td>JW1</td><td>Web One</td><td>JW1</td><td>Default</td><td></td><td>Clerk</td><td>Working</td><td>2021-02-03</td>(?<id>)");

            // The tempered ((?!</tr>).)* keeps the match inside JW1's own row, so another
            // employee's delete button is never picked.
            browser.Post(WebSession.Fields("grid_Employees$delete", browser.FindInGrid("grid_Employees", "<tr><td>JW1</td>((?!</tr>).)*name=\"grid_Employees\\$delete\" value=\"(?<id>\\d+)\""), "Hdn_EmployeeId", id, "Hdn_EmployeeCode", "JW1"));
            Assert.Equal("Employee Deleted Successfully. ", browser.Text("grid_Employees_message"));
            Assert.DoesNotContain("<td>JW1</td>", browser.Html);
            Assert.Equal(0L, WebSession.Sql("SELECT COUNT(*) FROM Employees WHERE EmployeeId=@Id", "@Id", id));
            // Deleting queues DATA DEL_USER with the employee code for the device inserted above,
            // still Pending.
            Assert.Equal("Delete User|C:UniqueId:DATA DEL_USER PIN=JW1\n|Pending", WebSession.Sql("SELECT CONCAT_WS('|', Type, DeviceCommand, Status) FROM DeviceCommands WHERE SerialNumber=@SN", "@SN", serial));
            // The newest audit row for this code is taken, since earlier runs may have left older
            // ones.
            Assert.Equal("admin|Success.", WebSession.Sql("SELECT CONCAT(UserName, '|', Description) FROM AuditLogs WHERE OperationType='Delete Employee JW1' ORDER BY AuditLogId DESC LIMIT 1"));
        }

        [Fact]
        public void WithoutTheEmployeeManagementPermissionThePageSendsTheUserToUserPermissions()
        {
            // Signs in as a fresh user with every administrator permission except
            // EmployeeManagement.
            var browser = WebSession.SignInWithout("EmployeeManagement");
            browser.Get("Manage/Employees.aspx");
            Assert.EndsWith("/UserPermissions.aspx", browser.Url);
        }
    }
}
