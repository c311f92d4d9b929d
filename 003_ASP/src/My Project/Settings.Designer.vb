' The project's settings: the address of the site's WebAPIService.asmx, where the client proxy
' eTimeTrackWeb/eTimeTrackService/Reference.vb sends its calls (the site at its default address;
' an applicationSettings entry for My.MySettings in the caller's configuration overrides it).
Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Global.System.Configuration.SettingsBase.Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8080/WebAPIService.asmx")>
        Public ReadOnly Property eTimeTrackWeb_eTimeTrackService_WebAPIService() As String
            Get
                Return CType(Me("eTimeTrackWeb_eTimeTrackService_WebAPIService"), String)
            End Get
        End Property
    End Class
End Namespace
