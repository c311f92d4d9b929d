Imports eTimeTrackLiteLibrary.Data.Admin

Namespace Manage
    Public Class MasterSettingsManagement
        Public Shared Sub GetMasterSettingsDetails(ByRef objMasterSettings As MasterSettings, ByRef objError As ErrorObj, IsLicenseDetails As Boolean)
            Try
                DatabaseConnection.ReadSettingsRow("MasterSettings", objMasterSettings)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub UpdateLastAccessedDateForCloud()
            DatabaseConnection.Execute("UPDATE MasterSettings SET LastAccessedDate=@Now", "@Now", Now)
        End Sub

        ''' <summary>
        ''' Checks a licence key and its activation code. No key can be validated here: the
        ''' key's format and the maker's activation service are not available, so every key is
        ''' refused and the product stays on its own evaluation path.
        ''' </summary>
        Public Shared Function ValidateLicense(LicenseKey As String, ActivationCode As String, ByRef MaxCount As Integer, ByRef CurrentCount As Integer, ByRef IsTrialLicense As Boolean, ByRef IsExpired As Boolean, ByRef IsCloud As Boolean) As Boolean
            MaxCount = 0
            CurrentCount = 0
            IsTrialLicense = False
            IsExpired = False
            IsCloud = False
            Return False
        End Function
    End Class
End Namespace
