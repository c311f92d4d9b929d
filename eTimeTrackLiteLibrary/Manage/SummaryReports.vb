Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>What the summary, leave, payroll and shift scheduler reports load.</summary>
    Partial Public Class ReportManagement
        ''' <summary>The employee columns a report's filter may use beside its own.</summary>
        Friend Const FilterColumns As String = "v.EmployeeCode, v.EmployeeName, v.CompanyId, v.DepartmentId, v.CategoryId, v.Designation, v.Location, v.EmployementType, v.EmployeesStatus"

        Private Shared Sub Load(ByRef ReportData As DataSet, ByRef objError As ErrorObj, sql As String, ParamArray parameters As Object())
            Try
                If ReportData Is Nothing Then ReportData = New DataSet()
                ReportData.Tables.Clear()
                ReportData.Tables.Add(DatabaseConnection.GetTable(sql, parameters))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The calculated days' counts (Present, Absent, LeaveDuration, WeeklyOff, Holiday), one row an employee a day, as Tables(0).</summary>
        Public Shared Sub LoadReportDataForYearlySummary(FilterExpression As String, ByRef objError As ErrorObj, ByRef ReportData As DataSet)
            Load(ReportData, objError, "SELECT * FROM (SELECT a.EmployeeId, a.AttendanceDate, a.Present, a.Absent, a.LeaveDuration, a.WeeklyOff, a.Holiday, a.IsOnLeave, a.StatusCode, " &
                FilterColumns & " FROM AttendanceLogs a JOIN (" & EmployeeManagement.EmployeeSelect & ") v ON v.EmployeeId=a.EmployeeId) r WHERE " &
                DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY EmployeeId, AttendanceDate")
        End Sub

        ''' <summary>The leave entries (with their type's names) of the employees the filter chooses, as Tables(0).</summary>
        Public Shared Sub GetLeaveEntryDetailsWithFilterExperession(FilterExpression As String, ByRef objError As ErrorObj, ByRef ReportData As DataSet)
            Load(ReportData, objError, "SELECT * FROM (SELECT l.*, t.LeaveTypeFName, t.LeaveTypeSName, " & FilterColumns & " FROM LeaveEntries l JOIN LeaveTypes t ON t.LeaveTypeId=l.LeaveTypeId " &
                "JOIN (" & EmployeeManagement.EmployeeSelect & ") v ON v.EmployeeId=l.EmployeeId) r WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY EmployeeId, FromDate")
        End Sub

        ''' <summary>
        ''' The roster, one row an employee a day from FromDate to ToDate (yyyy-MM-dd) as Tables(0):
        ''' ShiftDate, ShiftSName, BeginTime, EndTime. A day takes the roster's shift
        ''' (EmployeeShifts), else "WO" on the employee's weekly off, else the employee's own shift.
        ''' </summary>
        Public Shared Sub GetEmployeeShiftSchedulerDetails(FilterExpression As String, FromDate As String, ToDate As String, ByRef objError As ErrorObj, ByRef ReportData As DataSet)
            Const off As String = "(x.ShiftId IS NULL AND DAYNAME(d.ShiftDate) IN (v.WeeklyOff1, v.WeeklyOff2))"
            Load(ReportData, objError, "WITH RECURSIVE d (ShiftDate) AS (SELECT CAST(@From AS DATE) UNION ALL SELECT ShiftDate + INTERVAL 1 DAY FROM d WHERE ShiftDate < @To) " &
                "SELECT * FROM (SELECT v.EmployeeId, " & FilterColumns & ", d.ShiftDate, IF(" & off & ", 'WO', IFNULL(s.ShiftSName,'')) ShiftSName, " &
                "IF(" & off & ", '', IFNULL(s.BeginTime,'')) BeginTime, IF(" & off & ", '', IFNULL(s.EndTime,'')) EndTime " &
                "FROM (" & EmployeeManagement.EmployeeSelect & ") v JOIN d LEFT JOIN EmployeeShifts x ON x.EmployeeId=v.EmployeeId AND d.ShiftDate BETWEEN x.FromDate AND x.ToDate " &
                "LEFT JOIN Shifts s ON s.ShiftId=IFNULL(x.ShiftId, v.ShiftId)) r WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY EmployeeId, ShiftDate",
                "@From", CDate(FromDate), "@To", CDate(ToDate))
        End Sub
    End Class

    Partial Public Class LeaveEntryManagement
        ''' <summary>The leave entries of the user's companies' employees that match the filter, by FromDate (Order " asc" or " desc").</summary>
        Public Shared Sub GetLeaveEntryDetailsWithFilterExperession(ByRef LeaveEntries As DataView, CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String, ByRef objError As ErrorObj, Order As String)
            Try
                LeaveEntries = DatabaseConnection.GetTable("SELECT * FROM (SELECT l.*, t.LeaveTypeSName, v.CompanyId, v.IsInvisible FROM LeaveEntries l JOIN LeaveTypes t ON t.LeaveTypeId=l.LeaveTypeId " &
                    "JOIN (" & EmployeeManagement.EmployeeSelect & ") v ON v.EmployeeId=l.EmployeeId) r WHERE FIND_IN_SET(CompanyId, @Companies) AND (@Invisible OR IsInvisible=0) AND (" &
                    DatabaseConnection.AccessFilter(FilterExpression) & ") ORDER BY FromDate" & If(If(Order, "").Trim().ToLower() = "desc", " DESC", " ASC"),
                    "@Companies", If(CompanyIdList, "").Replace(" ", ""), "@Invisible", AccessInvisible).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Partial Public Class EmployeeLeaveManagement
        ''' <summary>The employee's own allowances in the year (LeaveTypeId, AllowedLeaves), narrowed by the filter ("" for all).</summary>
        Public Shared Sub GetEmployeeLeaveSummary(EmployeeId As Integer, LeaveYear As String, ByRef LeaveSummary As DataView, ByRef objError As ErrorObj, FilterExpression As String)
            Try
                LeaveSummary = DatabaseConnection.GetTable("SELECT * FROM EmployeeLeaveSummary WHERE EmployeeId=@Id AND LeaveYear=@Year AND (" & DatabaseConnection.AccessFilter(FilterExpression) & ") ORDER BY LeaveTypeId",
                    "@Id", EmployeeId, "@Year", LeaveYear).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Partial Public Class EmployeeManagement
        ''' <summary>Fills the pay details of the employee whose EmployeeId is set; left as they are when none are stored.</summary>
        Public Shared Sub GetEmployeePayDetailsByEmployeeId(ByRef PayDetails As EmployeePayDetails, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT * FROM EmployeePayDetails WHERE EmployeeId=@Id", "@Id", PayDetails.EmployeeId)
                If rows.Rows.Count = 0 Then Return
                For Each column As DataColumn In rows.Columns
                    CallByName(PayDetails, column.ColumnName, CallType.Let, rows.Rows(0)(column))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    ''' <summary>The month's payroll rows and their further earnings and deductions.</summary>
    Partial Public Class PayslipManagement
        ''' <summary>The payslips of the month (PaySlips' columns) of the employees the filter chooses.</summary>
        Public Shared Sub GetPaySlipsWithFilterExpression(ByRef PaySlips As DataSet, FilterExpression As String, PayYear As Integer, PayMonth As Integer, ByRef objError As ErrorObj)
            Try
                If PaySlips Is Nothing Then PaySlips = New DataSet()
                PaySlips.Tables.Clear()
                PaySlips.Tables.Add(DatabaseConnection.GetTable("SELECT * FROM (SELECT p.*, " & ReportManagement.FilterColumns & " FROM PaySlips p JOIN (" & EmployeeManagement.EmployeeSelect &
                    ") v ON v.EmployeeId=p.EmployeeId WHERE p.PayYear=@Year AND p.PayMonth=@Month) r WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY EmployeeId",
                    "@Year", PayYear, "@Month", PayMonth))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The payslip's further deductions: DeductionType, Amount.</summary>
        Public Shared Sub GetPaySlipDeductableListByPaySlipId(ByRef Deductions As DataView, PaySlipRecordId As Integer, ByRef objError As ErrorObj)
            Try
                Deductions = DatabaseConnection.GetTable("SELECT DeductionType, Amount FROM PaySlipDeductions WHERE PaySlipRecordId=@Id ORDER BY PaySlipDeductionId", "@Id", PaySlipRecordId).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The payslip's further earnings: EarningType, Amount.</summary>
        Public Shared Sub GetPaySlipEarningListByPaySlipId(ByRef Earnings As DataView, PaySlipRecordId As Integer, ByRef objError As ErrorObj)
            Try
                Earnings = DatabaseConnection.GetTable("SELECT EarningType, Amount FROM PaySlipEarnings WHERE PaySlipRecordId=@Id ORDER BY PaySlipEarningId", "@Id", PaySlipRecordId).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Partial Public Class LoanManagement
        ''' <summary>The loans and advances (Loans' columns) of the listed companies' employees that match the filter.</summary>
        Public Shared Sub GetLoanListwithFilterExpression(ByRef Loans As DataView, FilterExpression As String, CompanyIdList As String, ByRef objError As ErrorObj)
            Try
                Loans = DatabaseConnection.GetTable("SELECT * FROM (SELECT l.*, e.CompanyId FROM Loans l JOIN Employees e ON e.EmployeeId=l.EmployeeId) r WHERE FIND_IN_SET(CompanyId, @Companies) AND (" &
                    DatabaseConnection.AccessFilter(FilterExpression) & ") ORDER BY LoanDate", "@Companies", If(CompanyIdList, "").Replace(" ", "")).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Partial Public Class LoanRepaymentManagement
        ''' <summary>The loan's repayments: RepaymentYear, RepaymentMonth, TotalAmount, IsAutoDeduct.</summary>
        Public Shared Sub GetLoanRepaymentsByLoanId(LoanId As Integer, ByRef Repayments As DataView, ByRef objError As ErrorObj)
            Try
                Repayments = DatabaseConnection.GetTable("SELECT * FROM LoanRepayments WHERE LoanId=@Id ORDER BY RepaymentYear, RepaymentMonth", "@Id", LoanId).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace

Namespace Utilities
    Partial Public Class CommonFunctions
        Private Shared ReadOnly Ones As String() = {"", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten", "Eleven", "Twelve", "Thirteen",
            "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Private Shared ReadOnly Tens As String() = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}

        ''' <summary>An amount in words in the Indian system, paise after "and": 1250.5 gives "One Thousand Two Hundred Fifty and Fifty Paise".</summary>
        Public Shared Function ConvertNumberInWords(Amount As Double) As String
            Dim paise As Long = CLng(Math.Round(Amount * 100)) Mod 100
            Dim rupees As String = Words(CLng(Math.Round(Amount * 100)) \ 100)
            If rupees = "" Then rupees = "Zero"
            Return If(paise = 0, rupees, rupees & " and " & Words(paise) & " Paise")
        End Function

        Private Shared Function Words(value As Long) As String
            For Each unit As (Size As Long, Name As String) In {(10000000L, "Crore"), (100000L, "Lakh"), (1000L, "Thousand"), (100L, "Hundred")}
                If value >= unit.Size Then Return (Words(value \ unit.Size) & " " & unit.Name & " " & Words(value Mod unit.Size)).Trim()
            Next
            Return If(value < 20, Ones(CInt(value)), (Tens(CInt(value \ 10)) & " " & Ones(CInt(value Mod 10))).Trim())
        End Function
    End Class
End Namespace
