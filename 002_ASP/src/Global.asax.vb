' When an ASP.NET session ends, saves the login time kept in session state as the logged-in
' employee's last login, through the employee management layer.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Routing
Imports eTimeTrackLiteLibrary.Data.Common

Namespace ASP
Public Class global_asax
    Inherits System.Web.HttpApplication


    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs) ' ทดลองเพิม 21/10/2015
        ' Only a non-empty session is handled, and it must then hold a LoginEmployee, because the
        ' cast result is read directly.
        If Session.Count > 0 Then  ' ทดลองเพิม20151103
            Dim objErrorObj As New ErrorObj
            Dim EmployeeId As Int32 = CType(Session("LoginEmployee"), eTimeTrackLiteLibrary.Data.Master.Employee).EmployeeId
            Dim NowLogin As String = CType(Session("NowLogin"), String)
            eTimeTrackLiteLibrary.Manage.EmployeeManagement.UpdateEmployeeLastLoginByEmployeeId(EmployeeId, NowLogin, objErrorObj)
        End If
    End Sub
End Class
End Namespace
