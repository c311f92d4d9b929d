Namespace Data.Master
    Partial Public Class Employee
        Public Property CompanyAddress As String = ""
        ''' <summary>The company's logo as Base64, "" when it has none.</summary>
        Public Property CompanyLogo As String = ""
    End Class
End Namespace
