Imports eTimeTrackLiteLibrary.Data.Admin

Namespace Manage
    Public Class MasterSettingsManagement
        Public Shared Sub GetMasterSettingsDetails(ByRef objMasterSettings As MasterSettings, ByRef objError As ErrorObj, IsLicenseDetails As Boolean)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT * FROM MasterSettings")
                If rows.Rows.Count = 0 Then Return
                Dim row As DataRow = rows.Rows(0)
                objMasterSettings.LiecenecKey = CStr(row("LiecenecKey"))
                objMasterSettings.ActivationCode = CStr(row("ActivationCode"))
                objMasterSettings.IsValidLicense = CInt(row("IsValidLicense")) <> 0
                objMasterSettings.IsCloud = CInt(row("IsCloud")) <> 0
                objMasterSettings.CloudExpiryDate = CStr(row("CloudExpiryDate"))
                If Not IsDBNull(row("ExpiryDate")) Then objMasterSettings.ExpiryDate = CDate(row("ExpiryDate"))
                objMasterSettings.LicenseStatus = CStr(row("LicenseStatus"))
                objMasterSettings.LEmployees = CInt(row("LEmployees"))
                objMasterSettings.LDevices = CInt(row("LDevices"))
                objMasterSettings.IsServiceOrWebApplication = CStr(row("IsServiceOrWebApplication"))
                objMasterSettings.IsAlphaNumericEmployeeCode = CInt(row("IsAlphaNumericEmployeeCode")) <> 0
                objMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame = CInt(row("IsEmpCodeAndEmpCodeInDeviceIsSame")) <> 0
                objMasterSettings.AttendanceYearStartDate = CStr(row("AttendanceYearStartDate"))
                objMasterSettings.AttendanceYearStartMonth = CStr(row("AttendanceYearStartMonth"))
                objMasterSettings.MinDiffBetweenTwoPunch = CInt(row("MinDiffBetweenTwoPunch"))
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
