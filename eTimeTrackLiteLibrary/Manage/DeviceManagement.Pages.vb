Imports System.Text.RegularExpressions

Namespace Manage
    ''' <summary>What the device pages list and change: devices, their commands, COVID-19 punches.</summary>
    Partial Public Class DeviceManagement
        ''' <summary>The devices' columns; LastPing is 1900-01-01 for a device that never called.</summary>
        Private Const DeviceColumns As String = "SELECT * FROM (SELECT DeviceId, DeviceSName, DeviceFName, SerialNumber, DeviceDirection, DeviceType, FaceDeviceType, " &
            "DeviceLocation, ConnectionType, IpAddress, CompanyId, MasterId, MasterDeviceId, IFNULL(LastPing, CAST('1900-01-01' AS DATETIME)) AS LastPing FROM Devices) d"

        ''' <summary>" ORDER BY x [asc|desc]" when x is a plain column name, else "".</summary>
        Private Shared Function OrderBy(SortBy As String, Optional SortOrder As String = "") As String
            ' Either part may be Nothing; they are joined and trimmed, so SortBy "DeviceSName" and
            ' SortOrder "DESC" give "DeviceSName DESC".
            Dim order As String = (If(SortBy, "") & " " & If(SortOrder, "")).Trim()
            ' Only one letter-led name, possibly dotted like d.LastPing, and one optional asc or
            ' desc pass; text with commas or other signs is dropped and the rows come unsorted.
            Return If(Regex.IsMatch(order, "^[A-Za-z_][\w.]*(\s+(asc|desc))?$", RegexOptions.IgnoreCase), " ORDER BY " & order, "")
        End Function

        Public Shared Sub GetDeviceDetails(ByRef objDataView As DataView, ByRef objError As ErrorObj, SortBy As String, FilterExpression As String)
            Try
                ' DeviceColumns wraps Devices in the derived table d, so the filter and the sort
                ' work on the output columns, with LastPing already 1900-01-01 where it was NULL.
                objDataView = DatabaseConnection.GetTable(DeviceColumns & " WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & OrderBy(SortBy)).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetDashboardDeviceDetails(ByRef objDataView As DataView, ByRef objError As ErrorObj, SortBy As String, FilterExpression As String)
            GetDeviceDetails(objDataView, objError, SortBy, FilterExpression)
        End Sub

        ''' <summary>The devices as Id (DeviceId) and Name (DeviceSName) entries.</summary>
        Public Shared Sub GetDeviceNamesList(ByRef DeviceList As ArrayList, ByRef objError As ErrorObj)
            Fill(DeviceList, objError, "SELECT DeviceId, DeviceSName FROM Devices ORDER BY DeviceSName")
        End Sub

        ''' <summary>The locations that devices are at, each once.</summary>
        Public Shared Sub GetLocationlist(ByRef LocationList As ArrayList, ByRef objError As ErrorObj)
            Try
                ' Empty and NULL locations fail the <> test and are left out; names are appended
                ' without clearing LocationList, so items already in it stay.
                For Each row As DataRow In DatabaseConnection.GetTable("SELECT DISTINCT DeviceLocation FROM Devices WHERE DeviceLocation<>'' ORDER BY 1").Rows
                    LocationList.Add(CStr(row(0)))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Deletes the device and the list of its users.</summary>
        Public Shared Sub DeleteDeviceById(DeviceId As Integer, ByRef objError As ErrorObj)
            Try
                ' A count of 0 deleted rows means no such device, and DeviceUsers is left alone;
                ' the deletes are separate statements, so if the second throws, the device is gone
                ' but its users stay.
                If DatabaseConnection.Execute("DELETE FROM Devices WHERE DeviceId=@Id", "@Id", DeviceId) = 0 Then
                    objError.Message = "Device not found."
                Else
                    DatabaseConnection.Execute("DELETE FROM DeviceUsers WHERE DeviceId=@Id", "@Id", DeviceId)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub UpdateDeviceAttPhotoStampBySerialNumber(SerialNumber As String, ByRef PhotoStamp As String, ByRef objError As ErrorObj)
            UpdateDevicePhotoStampBySerialNumber(SerialNumber, PhotoStamp, objError)
        End Sub

        Public Shared Sub UpdateDeviceIpAddressById(IpAddress As String, DeviceId As Integer, ByRef objError As ErrorObj)
            Try
                ' The affected rows are not checked, so an unknown DeviceId changes nothing and
                ' reports no error.
                DatabaseConnection.Execute("UPDATE Devices SET IpAddress=@Ip WHERE DeviceId=@Id", "@Ip", IpAddress, "@Id", DeviceId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The commands of the devices, newest first, with the device's id and name.</summary>
        Public Shared Sub GetDeviceCommands(ByRef objDataView As DataView, FilterExpression As String, ByRef objError As ErrorObj)
            Try
                ' The inner join on SerialNumber leaves out commands whose serial matches no
                ' device; the outer select lets the filter name DeviceSName and the other output
                ' columns directly.
                objDataView = DatabaseConnection.GetTable("SELECT * FROM (SELECT c.DeviceCommandId, d.DeviceId, d.DeviceSName, c.SerialNumber, c.Title, c.Type, " &
                    "c.DeviceCommand, c.CreationDate, c.ExecutionDate, c.Status FROM DeviceCommands c JOIN Devices d ON d.SerialNumber=c.SerialNumber) c" &
                    " WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY DeviceCommandId DESC").DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub DeleteDeviceCommandById(DeviceCommandId As Integer, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("DELETE FROM DeviceCommands WHERE DeviceCommandId=@Id", "@Id", DeviceCommandId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Verification mode codes, and the names stored with punches, to their names.</summary>
        Public Shared Sub GetVerificationMode(ByRef VerifyModes As Dictionary(Of String, String), ByRef objError As ErrorObj)
            Try
                ' Each mode goes in under its id and under its name, so a row (7, Name) gives "7"
                ' to Name and Name to Name; the indexer overwrites repeats instead of throwing.
                For Each row As DataRow In DatabaseConnection.GetTable("SELECT VerificationModeId, VerificationModeName FROM VerificationModes").Rows
                    VerifyModes(CStr(row(0))) = CStr(row(1))
                    VerifyModes(CStr(row(1))) = CStr(row(1))
                Next
            Catch ex As Exception
                ' Only this method checks for a Nothing objError; a failure is then silent, and
                ' VerifyModes keeps the entries added before it.
                If objError IsNot Nothing Then objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The attendance states of the push protocol, by code and by the direction stored with punches.</summary>
        Public Shared Sub GetAttendanceStates(ByRef States As Dictionary(Of String, String))
            ' Push codes "0" to "5" and the stored directions "in" and "out" share one dictionary,
            ' so "0" and "in" both give "Check In"; keys the caller already had are overwritten.
            For Each state As String() In {({"0", "Check In"}), ({"1", "Check Out"}), ({"2", "Break Out"}), ({"3", "Break In"}),
                                            ({"4", "OT In"}), ({"5", "OT Out"}), ({"in", "Check In"}), ({"out", "Check Out"})}
                States(state(0)) = state(1)
            Next
        End Sub

        ''' <summary>
        ''' The punches of the month's table (dl) joined to their devices (d) that meet the criteria,
        ''' of one device unless DeviceId is "0" or "", sorted, at most DataLimit of them.
        ''' </summary>
        Public Shared Sub GetCovid19DeviceLogListForWeb(ByRef objDataView As DataView, Month As String, Year As String, DeviceId As String, ByRef objError As ErrorObj,
                                                        DataLimit As String, SqlCriteria As String, SortBy As String, SortOrder As String)
            Try
                ' CInt throws on text that is not a number, and New Date on a month outside 1 to
                ' 12; the message then goes to objError and objDataView is left as it was.
                Dim table As String = DeviceLogsTable(New Date(CInt(Year), CInt(Month), 1))
                Dim conditions As New List(Of String)
                ' The criteria sit in parentheses so an OR inside them cannot escape the AND with
                ' the device test.
                conditions.Add("(" & DatabaseConnection.AccessFilter(SqlCriteria) & ")")
                ' Val reads the leading number, so "0", "" and text with no digits all mean every
                ' device, and "12abc" means device 12.
                If Val(DeviceId) <> 0 Then conditions.Add("dl.DeviceId=@Device")
                ' The table name is spliced into FROM and also sent as @Table, so each row carries
                ' TableName; sorting precedes LIMIT, and an empty, zero or negative DataLimit
                ' returns one row.
                objDataView = DatabaseConnection.GetTable("SELECT * FROM (SELECT dl.DeviceLogId, dl.DownloadDate, dl.DeviceId, dl.UserId, dl.LogDate, d.DeviceSName, " &
                    "d.SerialNumber, dl.Direction, dl.VerificationMode, dl.BodyTemperature, dl.IsMaskOn, dl.Latitude, dl.Longitude, @Table AS TableName, dl.FileName " &
                    "FROM " & table & " dl JOIN Devices d ON d.DeviceId=dl.DeviceId" & If(conditions.Count = 0, "", " WHERE " & String.Join(" AND ", conditions)) & ") l" &
                    OrderBy(SortBy, SortOrder) & " LIMIT @Limit", "@Device", CInt(Val(DeviceId)), "@Table", table, "@Limit", Math.Max(1, CInt(Val(DataLimit)))).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The day's punches at temperature-measuring devices that meet the condition; a failing query throws (the callers take no ErrorObj).</summary>
        Private Shared Function Covid19Count(LogDate As String, Condition As String, Temperature As String) As Integer
            ' The time of day in LogDate is dropped, and that day's month picks the table.
            Dim day As Date = CDate(LogDate).Date
            Dim table As String = DeviceLogsTable(day)
            ' "@Table" in Condition becomes the table name before the query runs, so subqueries
            ' read the same month; @Temp is Val of the text, e.g. "37.5" gives 37.5 and
            ' non-numeric text gives 0.
            Return CInt(DatabaseConnection.GetTable("SELECT COUNT(*) FROM " & table & " dl JOIN Devices d ON d.DeviceId=dl.DeviceId WHERE dl.LogDate>=@From AND dl.LogDate<@To " &
                "AND d.FaceDeviceType IN ('FaceTMP','ExternalTMP') AND " & Condition.Replace("@Table", table),
                "@From", day, "@To", day.AddDays(1), "@Temp", Val(Temperature)).Rows(0)(0))
        End Function

        ''' <summary>Punches at or below the temperature by people with no approved high reading that day.</summary>
        Public Shared Function GetDeviceLogsNormalTempCount(LogDate As String, Temperature As String) As Integer
            ' Counts punches, not people; a person with an approved reading above the temperature
            ' that day is left out entirely, while an unapproved high reading does not exclude
            ' their normal punches.
            Return Covid19Count(LogDate, "dl.BodyTemperature<=@Temp AND dl.UserId NOT IN (SELECT UserId FROM @Table WHERE BodyTemperature>@Temp AND IsApproved<>0 " &
                "AND LogDate>=@From AND LogDate<@To)", Temperature)
        End Function

        Public Shared Function GetDeviceLogsHighTempCount(LogDate As String, Temperature As String) As Integer
            ' Every punch above the temperature counts, approved or not, so the same person can
            ' appear here and in the normal count.
            Return Covid19Count(LogDate, "dl.BodyTemperature>@Temp", Temperature)
        End Function

        Public Shared Function GetDeviceLogsWithoutMaskCount(LogDate As String) As Integer
            ' Temperature "0" only fills @Temp, which this condition does not use; a NULL IsMaskOn
            ' fails the test and is not counted.
            Return Covid19Count(LogDate, "dl.IsMaskOn=0", "0")
        End Function
    End Class
End Namespace
