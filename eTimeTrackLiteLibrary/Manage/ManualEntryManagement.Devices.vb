Namespace Manage
    Partial Public Class ManualEntryManagement
        ''' <summary>The devices (Id, and their name, else short name, else serial number) that the SQL where clause (e.g. " where FaceDeviceType='FaceTMP' ") chooses.</summary>
        Public Shared Sub GetDeviceList(ByRef DeviceList As ArrayList, ByRef objError As ErrorObj, Optional WhereClause As String = "")
            Fill(DeviceList, objError, "SELECT DeviceId, COALESCE(NULLIF(DeviceFName,''), NULLIF(DeviceSName,''), SerialNumber) FROM Devices " & WhereClause & " ORDER BY 2")
        End Sub
    End Class
End Namespace
