Namespace Data.Master
    ''' <summary>
    ''' Serializable lets the runtime's serializers copy an Employee together with the members that
    ''' the Partial declarations of this class add, such as CompanyLogo, DOB and
    ''' EmployeeDepartmentList. Every string property starts as "", so none is Nothing on a new
    ''' instance.
    ''' </summary>
    <Serializable()>
    Public Class Employee
        ''' <summary>
        ''' EmployeeId and CompanyId are Integers with no initializer, so they are 0 until they are
        ''' set.
        ''' </summary>
        Public Property EmployeeId As Integer
        Public Property EmployeeCode As String = ""
        Public Property EmployeeName As String = ""
        Public Property DeviceCode As String = ""
        Public Property CompanyId As Integer
        Public Property CompanySName As String = ""
        Public Property DepartmentSName As String = ""
        Public Property CategorySName As String = ""
        Public Property Designation As String = ""
        Public Property Division As String = ""
        Public Property SubDepartment As String = ""
        Public Property Location As String = ""
        Public Property Grade As String = ""
        Public Property Team As String = ""
        Public Property Gender As String = ""
        Public Property Status As String = ""
        Public Property EmployementType As String = ""
        Public Property ShiftRosterMasterName As String = ""
        Public Property HolidayGroup As Integer
        ''' <summary>
        ''' DOJ, DOC and DOR have no initializer, so they start at Date.MinValue (0001-01-01). DOB
        ''' is different and defaults to 1900-01-01.
        ''' </summary>
        Public Property DOJ As Date
        Public Property DOC As Date
        Public Property DOR As Date
        Public Property LoginName As String = ""
        Public Property LoginPassword As String = ""
        Public Property Email As String = ""
        Public Property EmployeeRFIDNumber As String = ""
        Public Property EmployeeDevicePassword As String = ""
        Public Property EmployeeDeviceGroup As String = ""
        Public Property Privilege As String = ""
        ''' <summary>
        ''' DeviceExpiryRule is an Integer, but the start and end dates beside it are kept as text,
        ''' so their format is whatever the writer puts there.
        ''' </summary>
        Public Property DeviceExpiryRule As Integer
        Public Property DeviceExpirySartDate As String = ""
        Public Property DeviceExpiryEndDate As String = ""
    End Class
End Namespace
