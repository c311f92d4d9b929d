Namespace Data.Master
    ''' <summary>One punch: who (the code in the device), when, where and how.</summary>
    <Serializable()>
    Public Class DeviceLogs
        Public Property DeviceId As Integer
        Public Property PunchDirectionId As Integer
        Public Property VerifyMode As Integer
        ''' <summary>
        ''' Both the device's own code and EmployeeCode are kept.
        ''' MasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame records whether the two match.
        ''' </summary>
        Public Property DeviceEmpCode As String = ""
        Public Property EmployeeCode As String = ""
        ''' <summary>
        ''' The punch time is held as text. Nothing in this class parses or checks it.
        ''' </summary>
        Public Property LogDateInString As String = ""
        Public Property DeviceDirection As String = ""
        Public Property WorkCode As String = "0"
        Public Property DownloadDate As String = ""
        Public Property VerifyModeName As String = ""
        Public Property FileName As String = ""
    End Class
End Namespace
