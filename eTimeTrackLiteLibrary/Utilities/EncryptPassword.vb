Imports System.Security.Cryptography
Imports System.Text

Namespace Utilities
    ''' <summary>
    ''' One-way form of a login password, as stored in the user and employee rows.
    ''' </summary>
    Public Class EncryptPassword
        Public Shared Function getEncryptedPassword(password As String) As String
            Using sha As SHA256 = SHA256.Create()
                Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(If(password, "")))).Replace("-", "")
            End Using
        End Function
    End Class
End Namespace
