Imports System.Text.RegularExpressions
Imports Xunit

' The VB device pages and dashboards, used as a signed-in administrator would, then read back from the database.
Public Class DevicePagesTests
    Implements IDisposable

    ''' <summary>The devices a test registered go, so that they count against no licence limit.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Unique gives every device name a "DV" prefix, so this pattern removes exactly those
        ' devices.
        WebSession.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'DV%'")
    End Sub

    ''' <summary>The index of the grid's row that shows the text, turning the grid's pages until one does.</summary>
    Private Shared Function FindRow(browser As WebSession, grid As String, text As String) As Integer
        ' The search turns at most 101 pages before it gives up.
        For page As Integer = 0 To 100
            ' The grid's HTML runs from its div to the first closing table tag. Singleline lets
            ' "." span line breaks.
            Dim table As String = Regex.Match(browser.Html, "<div id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
            ' The checkbox value is the row index that the grid posts back. The text must fill a
            ' whole cell, between ">" and "<".
            For Each row As Match In Regex.Matches(table, "<tr><td><input type=""checkbox"" name=""" & Regex.Escape(grid) & "\$sel"" value=""(\d+)""[^>]*/></td>(.*?)</tr>")
                If row.Groups(2).Value.Contains(">" & text & "<") Then Return CInt(row.Groups(1).Value)
            Next
            ' The search stops when no pager control for the next page number is present.
            If Not browser.Html.Contains("name=""" & grid & "$page"" value=""" & (page + 1) & """") Then Exit For
            browser.Post(Fields(grid & "$page", (page + 1).ToString()))
        Next
        ' Throwing fails the test with the missing text and grid named in the message.
        Throw New Exception(text & " is not in " & grid)
    End Function

    Private Shared Function Unique(prefix As String) As String
        Return "DV" & prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Private Shared Function NewDevice(name As String, Optional extra As String = "", Optional values As String = "") As Integer
        ' The name serves as both the short name and the serial number. The extra and values texts
        ' are spliced into the SQL, so each one starts with a comma and carries SQL literals.
        ' LAST_INSERT_ID in the same batch returns the new DeviceId.
        Return CInt(WebSession.Sql("INSERT INTO Devices (DeviceSName, SerialNumber" & extra & ") VALUES (@Name, @Name" & values & "); SELECT LAST_INSERT_ID()", "@Name", name))
    End Function

    Private Shared Function Rows(browser As WebSession, grid As String) As String
        Return Regex.Match(browser.Html, "<div id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub DeviceCommandsListsADevicesCommandsAndDeletesOneAndTheSelected()
        Dim name = Unique("C"), id = NewDevice(name)
        ' The device's name is its serial number, as NewDevice stores it. CreationDate is moved
        ' back by the given number of days.
        Dim queue = Function(title As String, daysAgo As Integer) CInt(WebSession.Sql("INSERT INTO DeviceCommands (SerialNumber, Title, Type, DeviceCommand, CreationDate) " &
            "VALUES (@SN, @Title, @Title, 'C:UniqueId:REBOOT\n', NOW() - INTERVAL @Days DAY); SELECT LAST_INSERT_ID()", "@SN", name, "@Title", title, "@Days", daysAgo))
        Dim first = queue("First " & name, 0), second = queue("Second " & name, 0), third = queue("Third " & name, 0), old = queue("Old " & name, 3)
        Dim browser = SignIn("admin", "admin")
        browser.Get("Manage/DeviceCommands.aspx")
        browser.Post(Fields("drp_Devices", id.ToString()))
        Dim grid = Rows(browser, "Dg_DeviceCommands")
        Assert.Contains(">Third " & name & "<", grid)
        ' The command created three days back is not listed.
        Assert.DoesNotContain("Old " & name, grid)

        ' Hdn_DeviceCommandId names the command that the row delete removes.
        browser.Post(Fields("drp_Devices", id.ToString(), "Hdn_DeviceCommandId", first.ToString(), "Dg_DeviceCommands$delete", "0"))
        Assert.Equal("Device Command Deleted Successfully. ", browser.Text("Dg_DeviceCommands_message"))
        ' The two row indices are posted comma-joined as the checkbox field's value.
        Dim rowsOfTwo = FindRow(browser, "Dg_DeviceCommands", "Second " & name) & "," & FindRow(browser, "Dg_DeviceCommands", "Third " & name)
        browser.Post(Fields("drp_Devices", id.ToString(), "Dg_DeviceCommands$sel", rowsOfTwo, "btn_SelectedRecord", "Delete selected"))
        Assert.Contains("alert('Device Command Deleted Successfully. ')", browser.Html)
        Assert.Equal(1L, CLng(WebSession.Sql("SELECT COUNT(*) FROM DeviceCommands WHERE SerialNumber=@SN", "@SN", name)))
        ' The old command is the only one left after the single delete and the selected delete.
        Assert.Equal(old, CInt(WebSession.Sql("SELECT DeviceCommandId FROM DeviceCommands WHERE SerialNumber=@SN", "@SN", name)))
    End Sub

    <Fact>
    Public Sub UploadQueuesTheCheckedEmployeesAndTemplatesToTheCheckedDevicesAndSlavesFiltersAndExports()
        Dim code = Unique("U"), location = Unique("L"), department = Unique("D")
        Dim master = Unique("M"), slave = Unique("S")
        ' The master carries the location that the filter uses. The slave's MasterDeviceId points
        ' at the master.
        Dim masterId = NewDevice(master, ", DeviceLocation, MasterId", ", '" & location & "', 1")
        NewDevice(slave, ", MasterDeviceId", ", " & masterId)
        WebSession.Sql("INSERT INTO Departments (DepartmentFName, DepartmentSName) VALUES (@Name, @Name)", "@Name", department)
        ' The Resigned status and RFID number 7788 are what the filter and the expected Card=7788
        ' rely on.
        Dim employeeId = CInt(WebSession.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, EmployeeRFIDNumber, Status, DepartmentId) SELECT @Code, 'Upload Test', @Code, '7788', 'Resigned', DepartmentId FROM Departments WHERE DepartmentSName=@Name; SELECT LAST_INSERT_ID()", "@Code", code, "@Name", department))
        WebSession.Sql("INSERT INTO EmployeeBio (EmployeeId, BioType, BioId, Bio, BioVersion) VALUES (@Id, 'Fingerprint', 3, 'VEVNUExBVEU=', '10')", "@Id", employeeId)

        Dim browser = SignIn("admin", "admin")
        browser.Get("Manage/UploadUsersToMultipleDevice.aspx")
        browser.Post(Fields("drp_FilterStatus", "Resigned", "drp_FilterLocation", location))
        ' The slave is not listed in the device grid, yet the loop below expects commands for it.
        Assert.DoesNotContain(">" & slave & "<", Rows(browser, "grid_Devices"))
        Dim deviceRow = FindRow(browser, "grid_Devices", master)
        Dim employeeRow = FindRow(browser, "Dg_Employees", code)
        ' Card and fingerprint upload are both checked. drp_ToGroup and ddl_Verification become
        ' Grp=2 and Verify=1 in the command.
        browser.Post(Fields("drp_FilterStatus", "Resigned", "drp_FilterLocation", location, "Dg_Employees$sel", employeeRow.ToString(), "grid_Devices$sel", deviceRow.ToString(),
                            "chk_Card", "on", "chk_FingerPrints", "on", "drp_ToGroup", "2", "ddl_Verification", "1", "btn_Upload", "Upload"))
        Assert.Contains("alert('Command Added Successfully.')", browser.Html)
        For Each serial In {master, slave}
            Assert.Equal("C:UniqueId:DATA USER PIN=" & code & vbTab & "Name=Upload Test" & vbTab & "Pri=0" & vbTab & "Passwd=" & vbTab & "Card=7788" & vbTab & "Grp=2" & vbTab & "Verify=1" & vbTab & "Expires=0" & vbLf,
                         CStr(WebSession.Sql("SELECT DeviceCommand FROM DeviceCommands WHERE SerialNumber=@SN AND Title=@Title", "@SN", serial, "@Title", "Add User " & code)))
            ' FID is the stored BioId 3. Size=12 equals the length of the stored Bio text.
            Assert.Equal("C:UniqueId:DATA FP PIN=" & code & vbTab & "FID=3" & vbTab & "Valid=1" & vbTab & "Size=12" & vbTab & "TMP=VEVNUExBVEU=" & vbLf,
                         CStr(WebSession.Sql("SELECT DeviceCommand FROM DeviceCommands WHERE SerialNumber=@SN AND Title=@Title", "@SN", serial, "@Title", "Add User " & code & " Fingerprint 3")))
        Next

        browser.Post(Fields("drp_FilterStatus", "Resigned", "btnExportToExcel", "Export to Excel"))
        ' The export is tab-separated text with a header line, not a workbook.
        Assert.StartsWith("EmployeeCodeInDevice" & vbTab & "EmployeeCode" & vbTab & "EmployeeName", browser.Html)
        Dim line = browser.Html.Split(CChar(vbLf)).Single(Function(l) l.StartsWith(code & vbTab & code & vbTab & "Upload Test" & vbTab))
        ' The employee has no company set, so the Company column shows Default, and the department
        ' name follows it.
        Assert.Contains(vbTab & "Default" & vbTab & department & vbTab, line)
    End Sub

    <Fact>
    Public Sub WorkerPageAndDashboardShowCountsDevicesAndTheDaysPunches()
        Dim online = Unique("On"), offline = Unique("Off"), code = Unique("P"), location = Unique("L")
        ' Both devices share one location. One pinged just now, and the other pinged an hour back.
        Dim onlineId = NewDevice(online, ", LastPing, DeviceLocation", ", NOW(), '" & location & "'")
        NewDevice(offline, ", LastPing, DeviceLocation", ", NOW() - INTERVAL 1 HOUR, '" & location & "'")
        WebSession.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice) VALUES (@Code, 'Punch Test', @Code)", "@Code", code)
        ' The monthly table name uses the month without a leading zero, for example
        ' DeviceLogs_3_2025.
        Dim table = "DeviceLogs_" & Today.Month & "_" & Today.Year
        Dim browser = SignIn("admin", "admin")
        browser.Get("Dashboard.aspx")
        For Each punch In {"08:01:02", "17:30:00"}
            WebSession.Sql("INSERT INTO " & table & " (DeviceId, UserId, LogDate) VALUES (@Device, @Code, @Time)", "@Device", onlineId, "@Code", code, "@Time", Today.ToString("yyyy-MM-dd ") & punch)
        Next
        Dim registered = CInt(WebSession.Sql("SELECT COUNT(*) FROM Employees"))
        ' The label was rendered before the count was taken, so it may trail the count by up to
        ' five.
        Assert.InRange(CInt(browser.Text("lblRegEmployees")), registered - 5, registered)
        ' The dashboard lists the chosen device's punches for the date, one row per employee, with
        ' times joined by commas.
        browser.Post(Fields("ddlDevice", onlineId.ToString(), "txtFromDate", Today.ToString("yyyy-MM-dd"), "btnGo", "Show"))
        Assert.Contains("<td>" & code & "</td><td>Punch Test</td><td>08:01:02,17:30:00</td>", browser.Html)

        browser.Get("WorkerPage.aspx")
        ' The label must count at least the online device and no more than the devices that pinged
        ' in the last 5 minutes.
        Dim active = CInt(WebSession.Sql("SELECT COUNT(*) FROM Devices WHERE LastPing>=NOW() - INTERVAL 5 MINUTE"))
        Assert.InRange(CInt(browser.Text("lblActDevices")), 1, active)
        browser.Post(Fields("drp_Location", location, "drp_Status", "Online", "btnUpdate", "Refresh"))
        Assert.Matches(">" & online & "<.*>Online</td>", browser.Html)
        Assert.DoesNotContain(">" & offline & "<", browser.Html)
        browser.Post(Fields("drp_Location", location, "drp_Status", "Offline", "btnUpdate", "Refresh"))
        Assert.Matches(">" & offline & "<.*>Offline</td>", browser.Html)
        Assert.DoesNotContain(">" & online & "<", browser.Html)
    End Sub

    <Fact>
    Public Sub Covid19DashboardCountsNormalHighAndUnmaskedPunchesAndTheListFiltersThem()
        ' The day is 7 March two years back. The list URL fixes the temperature limit at 38, and
        ' the records type is appended per call.
        Dim day = New Date(Today.Year - 2, 3, 7), device = Unique("T"), list = "Manage/Covid19DeviceLogList.aspx?SelectedDate=" & day.ToString("yyyy-MM-dd") & "&MaxTemp=38&RecordsType="
        Dim deviceId = NewDevice(device, ", FaceDeviceType", ", 'FaceTMP'")
        Dim browser = SignIn("admin", "admin")
        browser.Get("Covid19Dashboard.aspx")
        Dim dateFields = Function(temp As String) Fields("Drp_DateDD", "7", "Drp_DateMM", "3", "Drp_DateYYYY", day.Year.ToString(), "txt_NormalTemp", temp, "btn_Refresh", "Refresh")
        browser.Post(dateFields("38"))
        ' The counts are read before inserting, because the day may already hold readings, and
        ' only the increase is checked.
        Dim before = {CInt(browser.Text("anchor_NormalTempCount")), CInt(browser.Text("anchor_HighTempCount")), CInt(browser.Text("anchor_WithoutMaskCount"))}
        browser.Get("Covid19Dashboard.aspx")
        ' The three readings are 36.5 masked, 38.6 masked and 37.0 unmasked.
        For Each punch In {({"801", "36.5", "1"}), ({"802", "38.6", "1"}), ({"803", "37.0", "0"})}
            WebSession.Sql("INSERT INTO DeviceLogs_3_" & day.Year & " (DeviceId, UserId, LogDate, BodyTemperature, IsMaskOn) VALUES (@Device, @User, @Time, @Temp, @Mask)",
                           "@Device", deviceId, "@User", punch(0), "@Time", day.AddHours(8), "@Temp", CDec(punch(1)), "@Mask", CInt(punch(2)))
        Next
        browser.Post(dateFields("38"))
        Assert.Matches("id=""Hidden_Date"" name=""Hidden_Date"" value=""" & day.ToString("yyyy-MM-dd") & """", browser.Html)
        ' With 38 as the normal limit, 36.5 and 37.0 add 2 to Normal, 38.6 adds 1 to High, and
        ' 803's unmasked reading adds 1 to Without Mask.
        Assert.Equal({before(0) + 2, before(1) + 1, before(2) + 1}, {CInt(browser.Text("anchor_NormalTempCount")), CInt(browser.Text("anchor_HighTempCount")), CInt(browser.Text("anchor_WithoutMaskCount"))})
        browser.Post(dateFields("37.5"))
        ' A posted limit is carried in Hidden_Temp.
        Assert.Matches("id=""Hidden_Temp"" name=""Hidden_Temp"" value=""37.5""", browser.Html)

        Dim shown = Function(type As String)
                        browser.Get(list & type)
                        browser.Post(Fields("drp_Devices", deviceId.ToString(), "btnGo", "Show"))
                        ' The user id is taken from each row's first cell, and the ids are sorted.
                        Return Regex.Matches(Rows(browser, "DG_DeviceLogRecords"), "<tr><td>(\d+)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).OrderBy(Function(u) u).ToArray()
                    End Function
        Assert.Equal({"802"}, shown("High"))
        Assert.Equal({"803"}, shown("WithoutMask"))
        ' The Normal list contains 803 as well, because its 37.0 is under the URL's MaxTemp of 38.
        Assert.Equal({"801", "803"}, shown("Normal"))
    End Sub

    <Fact>
    Public Sub WithoutTheDeviceManagementPermissionThePagesSendToUserPermissions()
        Dim browser = SignInWithout("DeviceManagement")
        For Each page In {"Manage/DeviceCommands.aspx", "Manage/UploadUsersToMultipleDevice.aspx"}
            browser.Get(page)
            ' Each page sends the user to UserPermissions.aspx instead of opening.
            Assert.EndsWith("/UserPermissions.aspx", browser.Url)
        Next
    End Sub
End Class
