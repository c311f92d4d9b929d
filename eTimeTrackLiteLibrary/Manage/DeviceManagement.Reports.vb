Namespace Manage
    Partial Public Class DeviceManagement
        ''' <summary>The devices that match the filter, ordered by the column named ("" for their ids).</summary>
        Public Shared Sub GetDeviceDetails(ByRef Devices As DataView, ByRef objError As ErrorObj, SortColumn As String, FilterExpression As String)
            Try
                Devices = DatabaseConnection.GetTable("SELECT * FROM Devices WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY " & If(SortColumn = "", "DeviceId", SortColumn)).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
