Namespace Data.Master
    Partial Public Class Employee
        ''' <summary>Date of birth; 1900-01-01 when not known.</summary>
        Public Property DOB As Date = New Date(1900, 1, 1)
    End Class

    ''' <summary>How an employee is paid (EmployeeId is set by the caller before the lookup).</summary>
    <Serializable()>
    Public Class EmployeePayDetails
        Public Property EmployeeId As Integer
        Public Property PANCardNumber As String = ""
        Public Property PFNumber As String = ""
        Public Property ESICNumber As String = ""
        Public Property PaymentType As String = ""
        Public Property BankName As String = ""
        Public Property BankAccountNumber As String = ""
    End Class

    ''' <summary>The figures of one payslip as the payroll reports put them together.</summary>
    <Serializable()>
    Public Class PaySlip
        Public Property LOPDays As String = ""
        Public Property TotalDeductions As String = ""
        Public Property TotalEarnings As String = ""
        Public Property NetSalary As String = ""
        Public Property NetsalaryinWords As String = ""
        Public Property OTHours As String = ""
        Public Property DaysWorked As String = ""
        Public Property WeeklyOff As String = ""
        Public Property Holiday As String = ""
        Public Property OTDays As String = ""
        Public Property LeaveRecords As String = ""
        Public Property AdvanceBalance As Double
        Public Property LoanBalance As Double
        Public Property PLConsumedCount As Double
        Public Property CLConsumedCount As Double
        Public Property SLConsumedCount As Double
        Public Property OtherLeaveConsumedCount As Double
        Public Property PLSanctionCount As Double
        Public Property CLSanctionCount As Double
        Public Property SLSanctionCount As Double
        Public Property OtherLeaveSanctionCount As Double
    End Class
End Namespace

Namespace Data.Admin
    Partial Public Class MasterSettings
        ''' <summary>The month ("1" to "12") in which the attendance year begins, on AttendanceYearStartDate.</summary>
        Public Property AttendanceYearStartMonth As String = "1"
    End Class
End Namespace
