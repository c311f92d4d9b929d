Imports eTimeTrackLiteLibrary.Data.Admin

Namespace Manage
    Public Class UserManagement
        ''' <summary>Records the library's version as the product version in the master settings.</summary>
        Public Shared Sub AutoUpdateProductVersion(ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE MasterSettings SET ProductVersion=@Version", "@Version", GetType(UserManagement).Assembly.GetName().Version.ToString())
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Tells whether the user's stored password is already in the new one-way form.</summary>
        Public Shared Sub CheckForMigratedToOtherCryptography(ByRef objUser As User, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT MigrateToOtherCryptography FROM Users WHERE Login=@Login", "@Login", objUser.Login)
                If rows.Rows.Count > 0 Then objUser.MigrateToOtherCryptography = CInt(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Signs the user in: on a matching login and password fills UserId, companies and
        ''' permissions (UserId stays 0 otherwise). A password checked in the old form is
        ''' stored again in the new one.
        ''' </summary>
        Public Shared Sub GetLoginDetails(ByRef objUser As User, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT UserId, Login, CompanyIdList, AccessInvisible, C1Email FROM Users WHERE Login=@Login AND Password=@Password", "@Login", objUser.Login, "@Password", objUser.Password)
                If rows.Rows.Count = 0 Then Return
                Dim row As DataRow = rows.Rows(0)
                objUser.UserId = CInt(row("UserId"))
                objUser.Login = CStr(row("Login"))
                objUser.CompanyIdList = CStr(row("CompanyIdList"))
                objUser.AccessInvisible = CInt(row("AccessInvisible")) <> 0
                objUser.C1Email = CStr(row("C1Email"))
                objUser.PermissionNameList = New ArrayList()
                For Each permission As DataRow In DatabaseConnection.GetTable("SELECT PermissionName FROM UserPermissions WHERE UserId=@UserId", "@UserId", objUser.UserId).Rows
                    objUser.PermissionNameList.Add(CStr(permission(0)))
                Next
                If objUser.NewPassword <> "" Then
                    DatabaseConnection.Execute("UPDATE Users SET Password=@Password, MigrateToOtherCryptography=1 WHERE UserId=@UserId", "@Password", objUser.NewPassword, "@UserId", objUser.UserId)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Finds the user whose e-mail address this is; Login stays "" when none is.</summary>
        Public Shared Sub CheckValidEmailID(ByRef objUser As User, EmailId As String, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT UserId, Login, C1Email FROM Users WHERE C1Email=@Email", "@Email", EmailId)
                If rows.Rows.Count = 0 Then Return
                objUser.UserId = CInt(rows.Rows(0)("UserId"))
                objUser.Login = CStr(rows.Rows(0)("Login"))
                objUser.C1Email = CStr(rows.Rows(0)("C1Email"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Stores the code that the password reset link must carry.</summary>
        Public Shared Sub UpdateUniqueCodeToValidateForgotPasswordLink(objUser As User, UniqueCode As String, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE Users SET UniqueCode=@Code WHERE UserId=@UserId", "@Code", UniqueCode, "@UserId", objUser.UserId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Tells whether a password reset link names the user, its e-mail address and the code stored for it.</summary>
        Public Shared Function CheckForgotPasswordLink(objUser As User, UniqueCode As String, ByRef objError As ErrorObj) As Boolean
            Try
                Return DatabaseConnection.GetTable("SELECT UserId FROM Users WHERE UserId=@UserId AND C1Email=@Email AND UniqueCode=@Code AND UniqueCode<>''", "@UserId", objUser.UserId, "@Email", objUser.C1Email, "@Code", UniqueCode).Rows.Count > 0
            Catch ex As Exception
                objError.Message = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Stores the user's new password (in its one-way form) and clears the code, so that the reset link serves once.</summary>
        Public Shared Sub ResetForgotPassword(objUser As User, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE Users SET Password=@Password, MigrateToOtherCryptography=1, UniqueCode='' WHERE UserId=@UserId", "@Password", objUser.Password, "@UserId", objUser.UserId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
