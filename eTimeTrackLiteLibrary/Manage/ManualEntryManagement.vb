Namespace Manage
    ''' <summary>Punches entered by hand, and the lists their pages choose from.</summary>
    Partial Public Class ManualEntryManagement
        ''' <summary>The devices (all, or those the where clause picks) as Id and Name entries.</summary>
        Public Shared Sub GetDeviceList(ByRef DeviceList As ArrayList, ByRef objError As ErrorObj, Optional Condition As String = "")
            Try
                For Each row As DataRow In DatabaseConnection.GetTable("SELECT DeviceId, DeviceSName FROM Devices" & " WHERE " & DatabaseConnection.AccessFilter(Condition) & " ORDER BY DeviceSName").Rows
                    DeviceList.Add(New RecordList With {.Id = CInt(row(0)), .Name = CStr(row(1))})
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
