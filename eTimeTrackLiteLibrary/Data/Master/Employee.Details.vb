Namespace Data.Master
    ''' <summary>What the employee pages add, change and export beyond the basic details.</summary>
    Partial Public Class Employee
        Public Property CategoryId As Integer
        ''' <summary>The name of the shift roster the employee works by ("" for none).</summary>
        Public Property ShiftRoaster As String = ""
        Public Property FatherName As String = ""
        Public Property MotherName As String = ""
        Public Property ContactNo As String = ""
        Public Property PlaceOfBirth As String = ""
        Public Property Nomenee1 As String = ""
        Public Property Nomenee2 As String = ""
        Public Property ResidentialAddress As String = ""
        Public Property PermanentAddress As String = ""
        Public Property BloodGroup As String = ""
        Public Property Remarks As String = ""
    End Class

    ''' <summary>A calculated day of an employee: Status is "yes" when there is one, else "no".</summary>
    <Serializable()>
    Public Class AttendenceLogs
        Public Property AttendanceLogId As Integer
        Public Property Status As String = "no"
    End Class

    ''' <summary>
    ''' A punch as the department head approves it (IsApproved -1, else 0): it is the row
    ''' ManualEntryId of the monthly table EntryTableName; EntryBy approved it, EntryStatus is the remark.
    ''' </summary>
    <Serializable()>
    Public Class ManualEntry
        Public Property ManualEntryId As Integer
        Public Property EmployeeId As Integer
        Public Property EmpDeviceId As String = ""
        Public Property DeviceId As String = ""
        Public Property Direction As String = ""
        Public Property ManualEntryDate As Date
        Public Property WorkCode As String = ""
        Public Property EntryStatus As String = ""
        Public Property EntryBy As String = ""
        Public Property IsApproved As Integer
        Public Property EntryTableName As String = ""
        Public Property CreatedDate As Date
    End Class
End Namespace
