Namespace Global
    ''' <summary>
    ''' The dataset the report pages fill and bind to the report viewer (as
    ''' "AttendanceDetails_&lt;Table&gt;"). Its tables come with their columns, text throughout:
    ''' AttendanceLog first (the daily CSV export reads Tables(0)); EmployeeAttendance also holds
    ''' the day columns "1".."31" and "1d1".."31d9"; Dates starts empty for the days of the range.
    ''' </summary>
    Public Class AttendanceDetails
        Inherits DataSet

        ''' <summary>
        ''' The tables are added in a fixed order, and that order sets their indexes: AttendanceLog
        ''' must stay first so that Tables(0) finds it. Columns are added by name only, so every
        ''' column is a String.
        ''' </summary>
        Public Sub New()
            DataSetName = "AttendanceDetails"
            AddTable(Me, "AttendanceLog", "EmployeeCode,EmployeeName,Grade,Team,Location,Department,Designation,Category,EmployementType,Company,CompanyLogo," &
                "AttendanceDate,ShiftName,ShiftBeginTime,ShiftEndTime,InTime,InDevice,OutTime,OutDevice,IsMissedOutPunch,Duration,Duration1,LateBy,EarlyBy,Status,StatusCode," &
                "PunchRecords,Overtime,Total,InDuration,OutDuration,Present,Absent,Holiday,WeeklyOff,LeaveDuration,IsonOD,Remarks")
            ' This ReportDetails carries Month, which the payroll dataset's ReportDetails does
            ' not.
            AddTable(Me, "ReportDetails", "ReportName,FromDate,ToDate,PrintDate,UserName,UserRole,Month")
            ' The day column names are built as day then its nine parts, for example 3, 3d1 … 3d9,
            ' then 4. That gives 31 × 10 = 310 names in that order.
            Dim days As New List(Of String)
            For day As Integer = 1 To 31
                days.Add(day.ToString())
                For part As Integer = 1 To 9
                    days.Add(day & "d" & part)
                Next
            Next
            ' The generated day names are joined onto the fixed list, so they come after
            ' BreakDuration.
            AddTable(Me, "EmployeeAttendance", "EmployeeId,EmployeeCode,EmployeeName,Department,Company,CompanyLogo,Grade,Team,Category,Location,EmployementType,Designation," &
                "PresentDays,AbsentDays,WeeklyOff,Holidays,LeaveDays,PayDays,LateBy,EarlyBy,TotalDays,WeeklyOffPresent,HolidayPresent,CL,PL,SL,OtherLeave,TotalWeekendHours,LeaveTaken," &
                "LogRecords,ShiftCountSummary,DaysOnWhichWeekEndWorked,Sex,Age,ShiftBeginTime,ShiftEndTime,BreakBeginTime,BreakEndTime,BreakDuration," & String.Join(",", days))
            ' The 16 slot names Log1 … Log16 are appended after Date in LogRecords.
            Dim logs As New List(Of String)
            For slot As Integer = 1 To 16
                logs.Add("Log" & slot)
            Next
            AddTable(Me, "LogRecords", "EmployeeCode,EmployeeCodeInDevice,EmployeeName,Company,Department,EmployementType,Category,LogDate,Direction,DeviceName,ShiftName," &
                "CompanyLogo,DayStatus,WorkCode,WorkCodeName,FirstPunch,LastPunch,Duration,Date," & String.Join(",", logs))
            ' Dates is added with no columns at all, so whatever fills it must create its columns
            ' first.
            Tables.Add("Dates")
        End Sub

        ''' <summary>
        ''' Splits on commas with no trimming, so a space beside a comma becomes part of the column
        ''' name. A table or column name that is already present makes the Add call throw
        ''' DuplicateNameException. It is Friend Shared so that PayrollDetails can reuse it.
        ''' </summary>
        Friend Shared Sub AddTable(target As DataSet, name As String, columns As String)
            Dim table As DataTable = target.Tables.Add(name)
            For Each column As String In columns.Split(","c)
                table.Columns.Add(column)
            Next
        End Sub
    End Class

    ''' <summary>The payroll reports' dataset: PayslipDetails and ReportDetails, text throughout.</summary>
    Public Class PayrollDetails
        Inherits DataSet

        Public Sub New()
            DataSetName = "PayrollDetails"
            AttendanceDetails.AddTable(Me, "PayslipDetails", "EmployeeName,EmployeeCode,Company,Department,EmployementType,Location,Designation,CompanyAddress,CompanyLogo," &
                "Basic,HRA,DA,Conveyance,TDS,PT,PF,ESIC,PFEmployerContribution,ESICEmployerContribution,OTHours,OTPerHour,TotalOT,LOPPerDay,AbsentDays,LWOPDays,TotalLOP," &
                "PayslipMonthYear,LOPDays,NetSalary,NetSalaryInWords,DaysWorked,EarningType,DeductionType,EarningAmount,DeductionAmount,BankName,BankAccountNumber")
            ' This ReportDetails has no Month column, so report code shared with AttendanceDetails
            ' cannot write Month here.
            AttendanceDetails.AddTable(Me, "ReportDetails", "ReportName,FromDate,ToDate,PrintDate,UserName,UserRole")
        End Sub
    End Class
End Namespace
