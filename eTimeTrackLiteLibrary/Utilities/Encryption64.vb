Imports System.Security.Cryptography
Imports System.Text

Namespace Utilities
    ''' <summary>
    ''' Reversible encryption of short texts: DES under the first eight bytes of the key, as Base64.
    ''' </summary>
    Public Class Encryption64
        ''' <summary>
        ''' One fixed IV is shared by Encrypt and Decrypt, so the same text under the same key gives
        ''' the same Base64 each time, and the ciphertext carries no IV of its own.
        ''' </summary>
        Private Shared ReadOnly IV As Byte() = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        Private Shared Function CreateDES(key As String) As DESCryptoServiceProvider
            ' The key is cut or padded to DES's eight bytes. Only the first eight UTF-8 bytes
            ' count, so two keys that share them act as one key, and a shorter key is filled out
            ' with zero bytes.
            Dim keyBytes(7) As Byte
            Dim source As Byte() = Encoding.UTF8.GetBytes(If(key, ""))
            Array.Copy(source, keyBytes, Math.Min(8, source.Length))
            Return New DESCryptoServiceProvider() With {.Key = keyBytes, .IV = IV}
        End Function

        Public Shared Function Encrypt(stringToEncrypt As String, key As String) As String
            Using des As DESCryptoServiceProvider = CreateDES(key)
                Dim input As Byte() = Encoding.UTF8.GetBytes(If(stringToEncrypt, ""))
                Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(input, 0, input.Length))
            End Using
        End Function

        Public Shared Function Decrypt(stringToDecrypt As String, key As String) As String
            ' Empty or Nothing input returns "" without decrypting. Text that isn't Base64 makes
            ' FromBase64String throw a FormatException.
            If String.IsNullOrEmpty(stringToDecrypt) Then Return ""
            Using des As DESCryptoServiceProvider = CreateDES(key)
                ' URL decoding turns a Base64 '+' into a space, so spaces are turned back into '+'
                ' before decoding.
                Dim input As Byte() = Convert.FromBase64String(If(stringToDecrypt, "").Replace(" ", "+"))
                Return Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(input, 0, input.Length))
            End Using
        End Function

        ''' <summary>Encrypt, made safe to stand as a query string value.</summary>
        Public Shared Function Encrypt_QueryString(stringToEncrypt As String) As String
            ' UrlEncode escapes the '+', '/' and '=' that Base64 can contain, so the value
            ' survives inside a query string.
            Return System.Web.HttpUtility.UrlEncode(Encrypt(stringToEncrypt, "ENCRYPTION_KEY_PLACEHOLDER"))
        End Function
    End Class
End Namespace
