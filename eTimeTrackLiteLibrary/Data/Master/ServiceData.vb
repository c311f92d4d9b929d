Namespace Data.Master
    Partial Public Class Employee
        Public Property DepartmentId As Integer
        ''' <summary>The departments (ids) this employee heads.</summary>
        Public Property EmployeeDepartmentList As New ArrayList()
        ''' <summary>The photo enrolled for the employee in the devices; Nothing when there is none.</summary>
        Public Property EmployeeEnrolledDevicePic As Byte()
        ''' <summary>1 when the stored login password is already in the new one-way form.</summary>
        Public Property MigrateToOtherCryptography As Integer = 1
        ''' <summary>The password in the new form, stored on a sign-in checked in the old one.</summary>
        Public Property LoginNewPassword As String = ""
        ''' <summary>"-1" when the employee, as a department head, is mailed about requests.</summary>
        Public Property IsRecieveNotification As String = "0"
    End Class

    ''' <summary>Where the mobile app may mark attendance: "latitude,longitude,metres" places separated by ":".</summary>
    <Serializable()>
    Public Class Geofence
        Public Property GeofenceId As Integer
        Public Property Locations As String = ""
    End Class

    <Serializable()>
    Public Class Department
        Public Property DepartmentId As Integer
        Public Property DepartmentShortName As String = ""
    End Class

    <Serializable()>
    Public Class Company
        Public Property CompanyId As Integer
        Public Property CompanySName As String = ""
    End Class

    <Serializable()>
    Public Class LeaveType
        Public Property LeaveTypeId As Integer
        Public Property LeaveTypeSName As String = ""
        Public Property LeaveTypeFName As String = ""
    End Class

    ''' <summary>A leave of the employees listed (ids) or of EmployeeId; IsApproved "-1" or "0".</summary>
    <Serializable()>
    Public Class LeaveEntry
        Public Property LeaveEntryId As Integer
        Public Property EmployeeId As Integer
        Public Property EmployeeCode As String = ""
        Public Property LeaveTypeId As Integer
        Public Property LeaveTypeSName As String = ""
        Public Property FromDate As Date
        Public Property ToDate As Date
        Public Property CreatedDate As Date
        ''' <summary>FullDay, HalfDay, QuarterDay or 3/4Day.</summary>
        Public Property LeaveStatus As String = ""
        Public Property LeaveDuration As String = ""
        Public Property IsApproved As String = "0"
        Public Property Remarks As String = ""
        Public Property ApprovedBy As String = ""
        Public Property LastModifiedBy As String = ""
        Public Property EmployeeList As New ArrayList()
    End Class

    ''' <summary>An outdoor duty ("OD") or other day off the premises; IsApproved "-1" or "0".</summary>
    <Serializable()>
    Public Class SpecialEntry
        Public Property SpecialEntryId As Integer
        Public Property EmployeeId As Integer
        Public Property SpecialType As String = "OD"
        Public Property FromDate As Date
        Public Property ToDate As Date
        Public Property BeginTime As String = ""
        Public Property EndTime As String = ""
        Public Property Duration As String = ""
        Public Property IsApproved As String = "0"
        Public Property Remarks As String = ""
        Public Property ApprovedBy As String = ""
        Public Property LastModifiedBy As String = ""
        Public Property EmployeeList As New ArrayList()
    End Class

    ''' <summary>A holiday; CompanyId 0 for every company, HolidayDate as yyyy-MM-dd.</summary>
    <Serializable()>
    Public Class Holiday
        Public Property HolidayId As Integer
        Public Property HolidayName As String = ""
        Public Property HolidayDate As String = ""
        Public Property CompanyId As Integer
        Public Property HolidayGroups As String = ""
        Public Property Description As String = ""
    End Class
End Namespace
