/*
 * Exercises the web report page end to end. The SummaryData fixture is built once for the whole
 * class. It writes SR0-coded employees, shifts, leave, payslips and device punches straight into
 * the database and runs the library's attendance calculation for April 2023. Each test then signs
 * in through WebSession, posts the report form via Generate and inspects the download. PDF output
 * is checked only for its header and producer, while Excel output is parsed by Sheet into rows
 * keyed by column heading and compared with figures traced from the seed data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ClosedXML.Excel;
using eTimeTrackLiteLibrary;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Manage;
using Global.Tests;
using Xunit;
using Web.Tests;

namespace SummaryReport.Tests
{
    /// <summary>
    /// SR01 (male, punched on 3, 4 April and 8 May 2023), SR02 (female, leave SRL on 5-6 April and
    /// half of 2 May, a refused one in June, one from 30 March to 2 April 2024) and SR03 (resigned),
    /// on a 09:00-18:00 shift with Sundays off and a holiday on 14 April 2023; April's attendance is
    /// calculated, the attendance year begins in April. April's payslips, SR02 paid by bank
    /// transfer, and SR01 rostered on the night shift on 5 April.
    /// </summary>
    public class SummaryData : IDisposable
    {
        /// <summary>
        /// Holds the setting as read before it is forced to April, so Dispose can write it back
        /// unchanged.
        /// </summary>
        private readonly object startMonth;

        public SummaryData()
        {
            string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;
            // Points the library's own data layer at the site's database before any other call;
            // the environment variables override the defaults.
            DatabaseConnection.SaveSqlDBSettings("MS SQL Server", "127.0.0.1", Env("DB_NAME", "etimetracklite"), "", Env("DB_USER", "etimetrack"), Env("DB_PASSWORD", "etimetrack"));
            startMonth = Site.Sql("SELECT AttendanceYearStartMonth FROM MasterSettings");
            // An April start makes attendance year 2023 run from April 2023 to March 2024, which
            // the yearly and leave figures below depend on.
            Site.Sql("UPDATE MasterSettings SET AttendanceYearStartMonth='4'");
            // Earnings and deductions hang off payslips, so they are removed through a join before
            // PaySlips is cleared. Clearing child rows first lets the constructor rerun over rows
            // an earlier run left.
            Site.Sql("DELETE x FROM PaySlipEarnings x JOIN PaySlips p ON p.PaySlipRecordId=x.PaySlipRecordId JOIN Employees e ON e.EmployeeId=p.EmployeeId WHERE e.EmployeeCode LIKE 'SR0%'");
            Site.Sql("DELETE x FROM PaySlipDeductions x JOIN PaySlips p ON p.PaySlipRecordId=x.PaySlipRecordId JOIN Employees e ON e.EmployeeId=p.EmployeeId WHERE e.EmployeeCode LIKE 'SR0%'");
            // Each of these tables references Employees, so they are emptied for SR0 codes before
            // the employees themselves.
            foreach (var table in new[] { "AttendanceLogs", "LeaveEntries", "EmployeeLeaveSummary", "EmployeePayDetails", "PaySlips", "EmployeeShifts" })
                Site.Sql($"DELETE t FROM {table} t JOIN Employees e ON e.EmployeeId=t.EmployeeId WHERE e.EmployeeCode LIKE 'SR0%'");
            Site.Sql("DELETE FROM Employees WHERE EmployeeCode LIKE 'SR0%'");
            Site.Sql("DELETE FROM Shifts WHERE ShiftSName IN ('SR', 'SRN')");
            // SRN crosses midnight, from 21:00 to 06:00; it is used only by SR01's roster entry
            // for 5 April.
            Site.Sql("INSERT INTO Shifts (ShiftFName, ShiftSName, BeginTime, EndTime) VALUES ('Summary Shift', 'SR', '09:00', '18:00'), ('Summary Night', 'SRN', '21:00', '06:00')");
            Site.Sql("DELETE FROM Holidays WHERE HolidayName='SR Holiday'");
            Site.Sql("INSERT INTO Holidays (HolidayDate, HolidayName, CompanyId) VALUES ('2023-04-14', 'SR Holiday', 1)");
            // The cross join with Shifts, filtered to SR, gives each employee the day shift's id.
            // Working employees get a far-future DOR; SR03 gets a past one and Resigned status.
            Site.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, Gender, Status, DOR, DOB, ShiftId) SELECT c, n, d, g, s, r, '1990-06-15', ShiftId FROM Shifts, " +
                "(SELECT 'SR01' c, 'Summary One' n, '9301' d, 'Male' g, 'Working' s, '3000-01-01' r UNION SELECT 'SR02', 'Summary Two', '9302', 'Female', 'Working', '3000-01-01' " +
                "UNION SELECT 'SR03', 'Summary Three', '9303', 'Male', 'Resigned', '2023-01-01') x WHERE ShiftSName='SR'");
            Site.Sql("DELETE FROM LeaveTypes WHERE LeaveTypeSName IN ('SRL', 'SRM')");
            // SRM is limited to Female, which is why male SR01 shows 0 allowed for it in the leave
            // summary.
            Site.Sql("INSERT INTO LeaveTypes (LeaveTypeFName, LeaveTypeSName, Gender, YearlyLimit) VALUES ('Summary Leave', 'SRL', 'All', 12), ('Summary Maternity', 'SRM', 'Female', 10)");
            // All four entries belong to SR02 and SRL. IsApproved -1 marks the approved ones and 0
            // the refused June day. The 2024 entry straddles the end of attendance year 2023.
            Site.Sql("INSERT INTO LeaveEntries (EmployeeId, LeaveTypeId, FromDate, ToDate, LeaveStatus, IsApproved) SELECT EmployeeId, LeaveTypeId, f, t, s, a FROM Employees, LeaveTypes, " +
                "(SELECT '2023-04-05' f, '2023-04-06' t, 'FullDay' s, -1 a UNION SELECT '2023-05-02', '2023-05-02', 'HalfDay', -1 UNION SELECT '2023-06-01', '2023-06-01', 'FullDay', 0 " +
                "UNION SELECT '2024-03-30', '2024-04-02', 'FullDay', -1) x WHERE EmployeeCode='SR02' AND LeaveTypeSName='SRL'");
            // Overrides SRL's yearly limit of 12 for SR01 in 2023, so SR01 shows 15 allowed.
            Site.Sql("INSERT INTO EmployeeLeaveSummary (EmployeeId, LeaveYear, LeaveTypeId, AllowedLeaves) SELECT EmployeeId, '2023', LeaveTypeId, 15 FROM Employees, LeaveTypes WHERE EmployeeCode='SR01' AND LeaveTypeSName='SRL'");
            // Only SR02 is paid by bank transfer, so the Bank Transfer Statement lists SR02 alone.
            Site.Sql("INSERT INTO EmployeePayDetails (EmployeeId, PANCardNumber, PaymentType, BankName, BankAccountNumber) SELECT EmployeeId, CONCAT('PAN', EmployeeCode), " +
                "IF(EmployeeCode='SR02', 'Bank Transfer', 'Cash'), 'SR Bank', '001122' FROM Employees WHERE EmployeeCode IN ('SR01', 'SR02')");
            // SR01's earnings are 10000+4000+1000+500+300, plus the 1000 bonus below, making
            // 16800. Deductions are 200+1200+200+100+600, plus the 150 canteen below, making 2450.
            // Net pay is 14350. SR02 gets 8000-960-200 = 6840.
            Site.Sql("INSERT INTO PaySlips (EmployeeId, PayYear, PayMonth, Basic, HRA, DA, Conveyance, TotalOT, OTHours, OTPerHour, TDS, PF, PT, ESIC, AbsentDays, LWOPDays, LOPPerDay, TotalLOP) " +
                "SELECT EmployeeId, 2023, 4, 10000, 4000, 1000, 500, 300, 2, 150, 200, 1200, 200, 100, 1, 0.5, 400, 600 FROM Employees WHERE EmployeeCode='SR01' " +
                "UNION SELECT EmployeeId, 2023, 4, 8000, 0, 0, 0, 0, 0, 0, 0, 960, 200, 0, 0, 0, 0, 0 FROM Employees WHERE EmployeeCode='SR02'");
            Site.Sql("INSERT INTO PaySlipEarnings (PaySlipRecordId, EarningType, Amount) SELECT PaySlipRecordId, 'Bonus', 1000 FROM PaySlips p JOIN Employees e USING (EmployeeId) WHERE EmployeeCode='SR01'");
            Site.Sql("INSERT INTO PaySlipDeductions (PaySlipRecordId, DeductionType, Amount) SELECT PaySlipRecordId, 'Canteen', 150 FROM PaySlips p JOIN Employees e USING (EmployeeId) WHERE EmployeeCode='SR01'");
            // A one-day roster entry moves SR01 to SRN on 5 April only.
            Site.Sql("INSERT INTO EmployeeShifts (EmployeeId, FromDate, ToDate, ShiftId) SELECT EmployeeId, '2023-04-05', '2023-04-05', s.ShiftId FROM Employees e, Shifts s WHERE EmployeeCode='SR01' AND ShiftSName='SRN'");

            // The device is inserted once and kept across runs.
            Site.Sql("INSERT INTO Devices (SerialNumber, DeviceSName) SELECT 'SRGATE', 'Gate' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM Devices WHERE SerialNumber='SRGATE')");
            // Device logs live in per-month tables that may not exist yet. Old punches for the
            // three device codes are removed only where April's or May's table is present.
            foreach (var month in new[] { "4", "5" })
                if (Convert.ToInt64(Site.Sql($"SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name='DeviceLogs_{month}_2023'")) > 0)
                    Site.Sql($"DELETE FROM DeviceLogs_{month}_2023 WHERE UserId IN ('9301', '9302', '9303')");
            // Each entry becomes device code, tab, date and time with seconds, then three fixed
            // fields, e.g. "9301\t2023-04-03 09:00:00\t0\t1\t0"; entries are joined by newlines.
            // SR02's 13:00 to 18:00 on 2 May pairs with its half-day leave.
            string punches = string.Join("\n", new[] { "9301 2023-04-03 09:00", "9301 2023-04-03 18:00", "9301 2023-04-04 09:00", "9301 2023-04-04 18:00", "9301 2023-05-08 09:00",
                "9301 2023-05-08 18:00", "9302 2023-05-02 13:00", "9302 2023-05-02 18:00" }.Select(p => p.Substring(0, 4) + "\t" + p.Substring(5) + ":00\t0\t1\t0"));
            bool dirty = false;
            var error = new ErrorObj();
            // Stores the punches for the SRGATE device, month by month; the error message staying
            // empty is taken as success.
            DeviceManagement.AddDeviceLogsForWebMonthwise(Convert.ToInt32(Site.Sql("SELECT DeviceId FROM Devices WHERE SerialNumber='SRGATE'")), ref punches, ref dirty, ref error, null, "SRGATE");
            Assert.Equal("", error.Message);
            // One cache is passed by ref through both calculations.
            System.Data.DataSet cache = null;
            // Only April is calculated here, and only for SR01 and SR02; an empty return string
            // means the calculation succeeded.
            foreach (var code in new[] { "SR01", "SR02" })
                Assert.Equal("", CalculateAttendenceManagement.CalculateEmployeeAttendance(Convert.ToInt32(Site.Sql("SELECT EmployeeId FROM Employees WHERE EmployeeCode=@C", "@C", code)),
                    new DateTime(2023, 4, 1), new DateTime(2023, 4, 30), ref cache, "", false, false));
        }

        /// <summary>
        /// Restores the start month read in the constructor; the seeded rows remain until the next
        /// run clears them.
        /// </summary>
        public void Dispose() => Site.Sql("UPDATE MasterSettings SET AttendanceYearStartMonth=@Month", "@Month", startMonth);
    }

    /// <summary>
    /// All tests share one SummaryData instance; the unused constructor parameter makes xUnit build
    /// it before the first test.
    /// </summary>
    public class SummaryReportTests : IClassFixture<SummaryData>
    {
        /// <summary>
        /// The report title is appended URL-escaped to select which report the page shows.
        /// </summary>
        private const string Page = "Reports/SummaryReport.aspx?ReportName=";

        public SummaryReportTests(SummaryData data) { }

        /// <summary>Opens the report of this title and generates it for the SR0 employees, April 2023 or the attendance year 2023.</summary>
        private static byte[] Generate(WebSession browser, string title, string format, params string[] more)
        {
            // The GET loads the report's form, so the following Post can carry back its hidden
            // fields.
            browser.Get(Page + Uri.EscapeDataString(title));
            // The defaults filter on employee codes matching SR0 with Working status, for April
            // 2023 and attendance year 2023; format is "PDF" or "Excel".
            var form = new Dictionary<string, string> { { "rbtn_FileFormat", format }, { "btn_GenerateReport", "Generate" }, { "chk_FilterEmployee", "on" }, { "txt_EmployeeCode", "SR0" },
                { "drp_EmployeeCategory", "0" }, { "drp_EmployeeDesignation", "All" }, { "drp_EmployeeLocation", "All" }, { "drp_EmployeeType", "All" },
                { "drp_YearlyFromYear", "2023" }, { "drp_SelectMonth", "4" }, { "drp_SelectYrear", "2023" }, { "drp_status", "Working" } };
            // The extra arguments are name, value pairs that replace or add fields; an odd count
            // throws IndexOutOfRangeException.
            for (int i = 0; i < more.Length; i += 2) form[more[i]] = more[i + 1];
            browser.Post(form);
            // Body holds the raw bytes of the downloaded file.
            return browser.Body;
        }

        /// <summary>The rows of a sheet of an Excel report (title, parameters, then the columns' row) by column.</summary>
        private static List<Dictionary<string, string>> Sheet(byte[] workbook, string name)
        {
            using (var book = new XLWorkbook(new MemoryStream(workbook)))
            {
                var sheet = book.Worksheet(name);
                // Row 3 holds the headings. Heading i is read as column i+1, so the headings must
                // start at column A with no gaps.
                var columns = sheet.Row(3).CellsUsed().Select(c => c.GetString()).ToArray();
                // Data starts at row 4. Math.Max gives no rows when the last used row is 3 or
                // earlier. Each row maps every heading to its cell's text.
                return Enumerable.Range(4, Math.Max(0, sheet.LastRowUsed().RowNumber() - 3)).Select(r => Enumerable.Range(0, columns.Length).ToDictionary(i => columns[i], i => sheet.Cell(r, i + 1).GetString())).ToList();
            }
        }

        /// <summary>Checks that the bytes are a PDF that PdfSharpCore wrote.</summary>
        private static void AssertPdf(byte[] pdf)
        {
            // ASCII decoding is enough because both markers are plain ASCII bytes in the file.
            string text = Encoding.ASCII.GetString(pdf);
            Assert.StartsWith("%PDF-", text);
            Assert.Contains("/Producer (PDFsharp", text);
        }

        /// <summary>
        /// Single throws unless exactly one row matches. Contains also finds a code embedded in
        /// longer cell text.
        /// </summary>
        private static Dictionary<string, string> Row(List<Dictionary<string, string>> rows, string column, string value) => rows.Single(r => r[column].Contains(value));

        [Fact]
        public void YearlySummaryCountsEachAttendanceMonthAfterCalculatingTheYear()
        {
            var browser = WebSession.SignIn("admin", "admin");
            AssertPdf(Generate(browser, "Yearly Summary Report", "PDF"));
            var rows = Sheet(Generate(browser, "Yearly Summary Report", "Excel"), "EmployeeAttendance");
            var one = Row(rows, "EmployeeCode", "SR01");
            // SR01's April adds up to 30 days: 2 punched days, 5 Sundays (2, 9, 16, 23 and 30),
            // the holiday on the 14th and 22 remaining days.
            Assert.Equal(("Apr 2023", "2", "22", "0", "5", "1"), (one["1"], one["1d1"], one["1d2"], one["1d3"], one["1d4"], one["1d5"]));
            // Columns 1 to 12 carry month labels from Apr 2023 to Mar 2024, following the April
            // start. SR01's May figure of 1 matches the punches on 8 May.
            Assert.Equal(("May 2023", "1", "Mar 2024"), (one["2"], one["2d1"], one["12"]));
            var two = Row(rows, "EmployeeCode", "SR02");
            // SR02 took 5 and 6 April (2) and half of 2 May (0.5 worked, 0.5 leave). The LeaveDays
            // total of 3.5 matches adding only 30 March 2024: 31 March 2024 is a Sunday, and 1-2
            // April fall in the next year.
            Assert.Equal(("2", "0.5", "0.5", "3.5"), (two["1d3"], two["2d1"], two["2d3"], two["LeaveDays"]));
            // SR03 is Resigned, while the form filters on Working.
            Assert.DoesNotContain(rows, r => r["EmployeeCode"] == "SR03");
        }

        [Fact]
        public void LeaveSummaryGivesAllowedTakenAndBalanceOfEachLeaveType()
        {
            var rows = Sheet(Generate(WebSession.SignIn("admin", "admin"), "Leave Summary Report", "Excel"), "LeaveSummary");
            string Figures(string code, string type)
            {
                var row = rows.Single(r => r["EmployeeCode"] == code && r["LeaveType"] == type);
                return row["Allowed"] + " " + row["Taken"] + " " + row["Balance"];
            }
            // SR02 took 2 days (5-6 April), 0.5 (2 May) and 2 (30-31 March 2024), making 4.5. The
            // refused June day and 1-2 April 2024 are not counted, so 12 - 4.5 = 7.5 remains.
            Assert.Equal("12 4.5 7.5", Figures("SR02", "SRL"));
            Assert.Equal("10 0 10", Figures("SR02", "SRM"));
            Assert.Equal("15 0 15", Figures("SR01", "SRL"));
            // SRM is for females only, so male SR01 has nothing allowed.
            Assert.Equal("0 0 0", Figures("SR01", "SRM"));
        }

        [Fact]
        public void EmployeeDetailsListsTheEmployeesOfTheChosenStatus()
        {
            var browser = WebSession.SignIn("admin", "admin");
            foreach (var status in new[] { ("Working", "SR01 SR02"), ("Resigned", "SR03") })
            {
                // The drp_status pair overrides the form's default of Working.
                var workbook = Generate(browser, "Employee Details Report", "Excel", "drp_status", status.Item1);
                Assert.Equal(status.Item2, string.Join(" ", Sheet(workbook, "EmployeeAttendance").Select(r => r["EmployeeCode"]).OrderBy(c => c)));
                // The ReportDetails sheet has one data row, whose report name carries the chosen
                // status.
                Assert.Equal("Employee Details Report (" + status.Item1 + ")", Sheet(workbook, "ReportDetails").Single()["ReportName"]);
            }
        }

        [Fact]
        public void MusterRollAndFormJShowTheMonthsDays()
        {
            var browser = WebSession.SignIn("admin", "admin");
            // Each of the three reports must at least render as a PDF.
            foreach (var title in new[] { "MUSTER ROLL CUM WAGES REGISTER", "FORM J", "Detailed Form J Report" })
                AssertPdf(Generate(browser, title, "PDF"));
            // Thirty years old tomorrow: 29 completed years.
            Site.Sql("UPDATE Employees SET DOB=@DOB WHERE EmployeeCode='SR01'", "@DOB", DateTime.Today.AddDays(1).AddYears(-30));
            // SR01 in April: 2 April is a Sunday (WO) and the 3rd was punched (P). The 5th is
            // absent (A), since it was rostered on the night shift with no punch. The 14th is the
            // holiday (H).
            var muster = Row(Sheet(Generate(browser, "MUSTER ROLL CUM WAGES REGISTER", "Excel"), "EmployeeAttendance"), "EmployeeCode", "SR01");
            Assert.Equal(("WO", "P", "A", "H", "2", "29"), (muster["2"], muster["3"], muster["5"], muster["14"], muster["PresentDays"], muster["Age"]));
            var formJ = Row(Sheet(Generate(browser, "FORM J", "Excel"), "EmployeeAttendance"), "EmployeeCode", "SR01");
            // Columns 3d1 and 3d2 are 3 April's 09:00 in and 18:00 out; Male shows as M.
            Assert.Equal(("09:00", "18:00", "09:00", "M", "29"), (formJ["3d1"], formJ["3d2"], formJ["3d5"], formJ["Sex"], formJ["Age"]));
            // This is SR02's two full leave days, 5 and 6 April.
            Assert.Equal("2", Row(Sheet(Generate(browser, "Detailed Form J Report", "Excel"), "EmployeeAttendance"), "EmployeeCode", "SR02")["LeaveTaken"]);
        }

        [Fact]
        public void PayrollReportsComeFromTheMonthsPayslips()
        {
            var browser = WebSession.SignIn("admin", "admin");
            // Each title is checked as a PDF and as Excel; every one of them uses a sheet named
            // PayslipDetails.
            var titles = new[] { "Monthly PT Report", "Monthly ESIC Report", "Monthly TDS Report", "Monthly PF Report", "Monthly OT Details Report", "Monthly LOP Report",
                "Generate Pay Slip", "Bank Transfer Statement", "Generate Payslip With Attendance Details", "Form 2A" };
            foreach (var title in titles)
            {
                AssertPdf(Generate(browser, title, "PDF"));
                var rows = Sheet(Generate(browser, title, "Excel"), "PayslipDetails");
                if (title == "Bank Transfer Statement")
                    Assert.Equal(("SR02", "6840", "SR Bank"), (rows.Single()["EmployeeCode"], rows.Single()["NetSalary"], rows.Single()["BankName"]));
                else if (title.StartsWith("Monthly"))
                    Assert.Equal(("200", "1200", "600"), (Row(rows, "EmployeeCode", "SR01")["PT"], Row(rows, "EmployeeCode", "SR01")["PF"], Row(rows, "EmployeeCode", "SR01")["TotalLOP"]));
                else
                {
                    // These layouts put the code and PAN inside the EmployeeName cell, so the row
                    // is found by containment there.
                    var slip = Row(rows, "EmployeeName", "SR01");
                    // 16800 in earnings less 2450 in deductions, as traced in the fixture.
                    Assert.Equal("14350", slip["NetSalary"]);
                    Assert.Contains("PANSR01", slip["EmployeeName"]);
                    Assert.Contains("Bonus", slip["EarningType"]);
                    Assert.Contains("Canteen", slip["DeductionType"]);
                    Assert.StartsWith("Days Worked :2", slip["DaysWorked"]);
                    // 1.5 equals the seeded slip's AbsentDays of 1 plus LWOPDays of 0.5.
                    Assert.Equal("1.5", slip["LOPDays"]);
                }
            }
            // No payslips were seeded for May, so the page answers with a message instead of a
            // file.
            Generate(browser, "Generate Pay Slip", "Excel", "drp_SelectMonth", "5");
            Assert.Contains("No Payslip exists .", browser.Html);
        }

        [Fact]
        public void ShiftSchedulerShowsEachDaysShiftFromTheRoster()
        {
            var browser = WebSession.SignIn("admin", "admin");
            AssertPdf(Generate(browser, "Employees Shift Scheduler", "PDF"));
            var one = Row(Sheet(Generate(browser, "Employees Shift Scheduler", "Excel"), "EmployeeAttendance"), "EmployeeCode", "SR01");
            // SR01 has 2 April off as a Sunday and keeps the SR shift at 09:00 on the 3rd. On the
            // 5th, the roster gives SRN with its 21:00 and 06:00 times.
            Assert.Equal(("WO", "SR", "09:00", "SRN", "21:00", "06:00"), (one["2"], one["3"], one["3d1"], one["5"], one["5d1"], one["5d2"]));
            // The viewer is opened in the same session right after the scheduler was generated,
            // and must mention SR01.
            browser.Get("Reports/ReportViewer.aspx");
            Assert.Contains("SR01", browser.Html);
        }

        [Fact]
        public void WithoutTheGenerateReportsPermissionTheUserIsSentToUserPermissions()
        {
            Site.Sql("DELETE FROM Users WHERE Login='srnoreports'");
            // The new user gets no UserPermissions rows at all; its password goes through the
            // library's encryption so the login page accepts "pw".
            Site.Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES ('srnoreports', @Password, '1')", "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw"));
            var browser = WebSession.SignIn("srnoreports", "pw");
            browser.Get(Page + "Yearly%20Summary%20Report");
            // Lacking the permission, the user ends on the permissions page instead of the report.
            Assert.EndsWith("/UserPermissions.aspx", browser.Url);
        }
    }
}
