Imports System.Web.UI.WebControls

Namespace Utilities
    Partial Public Class CommonFunctions
        ''' <summary>Fills date drop-downs: years from 30 back to 5 ahead, months 1-12, days 1-31 (text and value alike, no leading zeros).</summary>
        Public Shared Sub LoadCalender(Year As DropDownList, Month As DropDownList, Day As DropDownList)
            For Each item As Object() In {New Object() {Year, Now.Year - 30, Now.Year + 5}, New Object() {Month, 1, 12}, New Object() {Day, 1, 31}}
                Dim list As DropDownList = CType(item(0), DropDownList)
                list.Items.Clear()
                For i As Integer = CInt(item(1)) To CInt(item(2))
                    list.Items.Add(i.ToString())
                Next
            Next
        End Sub
    End Class
End Namespace
