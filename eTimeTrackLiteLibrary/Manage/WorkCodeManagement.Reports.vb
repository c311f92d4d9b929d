Namespace Manage
    ''' <summary>Work codes: what devices send with a punch ("0" when none was chosen), named in WorkCodes.</summary>
    Partial Public Class WorkCodeManagement
        Private Const WithCode As String = " and WorkCode NOT IN ('0','')"

        ''' <summary>The canteen's work codes: WorKCode, WorKCodeName.</summary>
        Public Shared Sub GetWorkCodeForCanteenList(ByRef WorkCodes As DataView, ByRef objError As ErrorObj)
            Try
                WorkCodes = DatabaseConnection.GetTable("SELECT WorkCode AS WorKCode, WorkCodeName AS WorKCodeName FROM WorkCodes WHERE IsCanteen<>0 ORDER BY WorkCode").DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The punches made with a work code (as ReportManagement.GetEmployeeLogDetailsByDatasset) and its name, DBNull when WorkCodes has none.</summary>
        Public Shared Sub GetLogsforWorkCodeAttCalculation(ByRef LogData As DataSet, FilterExpression As String, ByRef objError As ErrorObj, FromDate As String, ToDate As String, Order As String)
            Try
                If LogData Is Nothing Then LogData = New DataSet()
                LogData.Tables.Clear()
                LogData.Tables.Add(ReportManagement.DeviceLogRows(FilterExpression & WithCode, FromDate, ToDate, Order, ", w.WorkCodeName", " LEFT JOIN WorkCodes w ON w.WorkCode=l.WorkCode"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The work codes of those punches, each once, in order.</summary>
        Public Shared Sub GetDistinctWorkCodeFromDevicelogs(ByRef WorkCodes As ArrayList, FilterExpression As String, ByRef objError As ErrorObj, FromDate As String, ToDate As String)
            Try
                For Each row As DataRow In ReportManagement.DeviceLogRows(FilterExpression & WithCode, FromDate, ToDate, " asc").DefaultView.ToTable(True, "WorkCode").Select("", "WorkCode")
                    WorkCodes.Add(CStr(row(0)))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
