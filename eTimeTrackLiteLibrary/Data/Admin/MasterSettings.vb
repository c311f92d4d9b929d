Namespace Data.Admin
    ''' <summary>The product-wide settings row: licence, trial limits and cloud hosting.</summary>
    <Serializable()>
    Public Class MasterSettings
        Public Property LiecenecKey As String = ""
        Public Property ActivationCode As String = ""
        Public Property IsValidLicense As Boolean
        Public Property IsTrialLicense As Boolean
        Public Property IsCloud As Boolean
        Public Property CloudExpiryDate As String = ""
        Public Property ExpiryDate As Date
        Public Property LicenseStatus As String = ""
        Public Property LEmployees As Integer
        Public Property LDevices As Integer
        ''' <summary>"Web Application": devices' pushes are stored at once; otherwise kept as dumps for Global's loop.</summary>
        Public Property IsServiceOrWebApplication As String = ""
        Public Property IsAlphaNumericEmployeeCode As Boolean
        Public Property IsEmpCodeAndEmpCodeInDeviceIsSame As Boolean
    End Class
End Namespace
