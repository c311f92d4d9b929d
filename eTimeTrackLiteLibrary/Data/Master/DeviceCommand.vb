Namespace Data.Master
    ''' <summary>A command queued for a device; "UniqueId" in its text becomes its id when sent.</summary>
    <Serializable()>
    Public Class DeviceCommand
        Public Property DeviceCommandId As Integer
        Public Property Title As String = ""
        Public Property Type As String = ""
        Public Property DeviceCommand As String = ""
        Public Property DeviceCommandFace As String = ""
        Public Property DeviceFaceBio As String = ""
        Public Property DeviceFaceBioId As String = ""
        Public Property CreationDate As String = ""
    End Class
End Namespace
