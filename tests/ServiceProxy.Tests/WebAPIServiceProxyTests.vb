Imports eTimeTrackWeb.eTimeTrackService
Imports Xunit

''' <summary>The site's client proxy for WebAPIService (Reference.vb, built in App.dll) against the running site.</summary>
Public Class WebAPIServiceProxyTests
    <Fact>
    Public Sub TheProxyQueuesAUserAndReadsTheCommandsStatusAndIsRefusedAWrongPassword()
        Dim serial = "P" & Guid.NewGuid().ToString("N").Substring(0, 10)
        WebSession.Sql("INSERT INTO Devices (SerialNumber) VALUES (@SN)", "@SN", serial)
        ' The settings name the site at its default address; the tests' site may listen elsewhere.
        Dim proxy As New WebAPIService() With {.Url = WebSession.BaseUrl & "WebAPIService.asmx"}

        Dim commandId As Integer? = 0
        Assert.Equal("success", proxy.AddEmployee("", "4711", "Proxy User", "", serial, "admin", "admin", commandId))
        Assert.StartsWith("C:UniqueId:DATA USER PIN=4711" & vbTab & "Name=Proxy User", CStr(WebSession.Sql("SELECT DeviceCommand FROM DeviceCommands WHERE DeviceCommandId=@Id", "@Id", commandId.Value)))
        Assert.Equal("Pending", proxy.GetCommandStatus(commandId, "admin", "admin"))

        Dim refused As Integer? = 0
        Assert.Equal("Unathorised User", proxy.AddEmployee("", "4711", "Proxy User", "", serial, "admin", "wrong", refused))
        WebSession.Sql("DELETE FROM Devices WHERE SerialNumber=@SN", "@SN", serial)
    End Sub
End Class
