Namespace Data.Master
    ''' <summary>A biometric device, known by its serial number.</summary>
    <Serializable()>
    Public Class Device
        ''' <summary>
        ''' DeviceLogs carries an Integer DeviceId of the same name.
        ''' </summary>
        Public Property DeviceId As Integer
        Public Property SerialNumber As String = ""
        Public Property DeviceSName As String = ""
        Public Property DeviceFName As String = ""
        ''' <summary>
        ''' ConnectionType, BaudRate and IpAddress are all strings, so numeric values such as the
        ''' baud rate are kept as text.
        ''' </summary>
        Public Property ConnectionType As String = ""
        Public Property BaudRate As String = ""
        Public Property IpAddress As String = ""
        Public Property TimeZone As String = "330"
    End Class
End Namespace
