Namespace Data.Master
    ''' <summary>One biometric template (fingerprint, palm or face) of an employee.</summary>
    <Serializable()>
    Public Class BioDataBioTemplate
        Public Property Biotype As String = ""
        Public Property BiodataType As String = ""
        Public Property Version As String = ""
        Public Property Valid As Integer = 1
        Public Property BiodataIndex As Integer
        Public Property BiodataTemplate As String = ""
    End Class
End Namespace
