Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>The settings page of the daily FTP/SFTP export of punches (Manage_FTPCustomFormat).</summary>
    Partial Public Class DeviceManagement
        ''' <summary>
        ''' The stored export settings, in objSettings and each in its own argument.
        ''' UploadLogToTxtFile is UploadlogToTxtFile = "True". There is nothing stored for
        ''' IncludeInOutDirAsColumn, LoadEmpSpecificShiftData and EnableSendMailWithoutAtdLogs; they
        ''' are left as given.
        ''' </summary>
        Public Shared Sub GetFTPRecordsFormatSettings(ByRef UploadLogToTxtFile As Boolean, ByRef FileName As String, ByRef PrefixFileName As String, ByRef FileExtension As String, ByRef FieldSeperator As String,
                ByRef Field1Name As String, ByRef Field2Name As String, ByRef Field3Name As String, ByRef Field4Name As String, ByRef Field5Name As String, ByRef Field6Name As String, ByRef Field7Name As String, ByRef Field8Name As String, ByRef Field9Name As String,
                ByRef Field1Format As String, ByRef Field2Format As String, ByRef Field3Format As String, ByRef Field4Format As String, ByRef Field5Format As String, ByRef Field6Format As String, ByRef Field7Format As String, ByRef Field8Format As String, ByRef Field9Format As String,
                ByRef OutDirLabelName As String, ByRef OutDirTextBoxName As String, ByRef InDirValue As String, ByRef OutDirValue As String, ByRef BreakInValue As String, ByRef BreakOutValue As String,
                ByRef IncludeInOutDirAsColumn As Boolean, ByRef LoadEmpSpecificShiftData As Boolean, ByRef EnableSendMailWithoutAtdLogs As Boolean,
                ByRef EnableFTPSettings As String, ByRef SettingsType As String, ByRef HostName As String, ByRef UserName As String, ByRef UserPassword As String, ByRef Port As String, ByRef Directory As String,
                ByRef EnableProxy As String, ByRef ProxyAddress As String, ByRef ProxyUserName As String, ByRef ProxyPassword As String, ByRef DailyRunTime As String, ByRef FTPReportType As String, ByRef LastRunTime As String,
                ByRef objError As ErrorObj, ByRef objSettings As FormatSettings)
            ' A failure anywhere, in the read or in the copies, goes to objError.Message; the
            ' arguments not yet assigned then keep the values the caller gave.
            Try
                DatabaseConnection.ReadSettingsRow("FormatSettings", objSettings)
                With objSettings
                    ' The flag is stored as text: only the value "True" makes this True, so "1" or
                    ' an empty value give False; SaveFTPFormatSettings writes every property
                    ' through CStr, which turns a Boolean True into "True".
                    UploadLogToTxtFile = .UploadlogToTxtFile = "True"
                    ' The argument names differ from the property names (FileExtenstion,
                    ' Field_1_Name, Out_Dir_lbl_Name and so on), so a new setting needs its own
                    ' ByRef parameter and its own copy here.
                    FileName = .FileName : PrefixFileName = .PrefixFileName : FileExtension = .FileExtenstion : FieldSeperator = .FieldSeperator
                    Field1Name = .Field_1_Name : Field2Name = .Field_2_Name : Field3Name = .Field_3_Name : Field4Name = .Field_4_Name : Field5Name = .Field_5_Name
                    Field6Name = .Field_6_Name : Field7Name = .Field_7_Name : Field8Name = .Field_8_Name : Field9Name = .Field_9_Name
                    Field1Format = .Field_1_Format : Field2Format = .Field_2_Format : Field3Format = .Field_3_Format : Field4Format = .Field_4_Format : Field5Format = .Field_5_Format
                    Field6Format = .Field_6_Format : Field7Format = .Field_7_Format : Field8Format = .Field_8_Format : Field9Format = .Field_9_Format
                    OutDirLabelName = .Out_Dir_lbl_Name : OutDirTextBoxName = .Out_Dir_txtBox_name : InDirValue = .In_Dir_txtbox_Value : OutDirValue = .Out_Dir_txtbox_Value
                    BreakInValue = .BreakIn_txtbx_value : BreakOutValue = .BreakOut_txtbx_value
                    EnableFTPSettings = .EnableFTPSettings : SettingsType = .SettingsType : HostName = .HostName : UserName = .UserName : UserPassword = .UserPassword
                    Port = .Port : Directory = .Directory : EnableProxy = .EnableProxy : ProxyAddress = .ProxyAddress : ProxyUserName = .ProxyUserName : ProxyPassword = .ProxyPassword
                    DailyRunTime = .DailyRunTime : FTPReportType = .FTPReportType : LastRunTime = .LastRunTime
                End With
            Catch ex As Exception
                ' objError must be an instance whenever this can fail; the message replaces
                ' whatever the object held.
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Stores every setting of objSettings in the one FormatSettings row.</summary>
        Public Shared Sub SaveFTPFormatSettings(objSettings As FormatSettings, ByRef objError As ErrorObj)
            Try
                Dim columns As New List(Of String), values As New List(Of Object)
                ' Every public property of FormatSettings becomes a column of the same name, so
                ' each one needs a matching column in the FormatSettings table, or the whole
                ' UPDATE fails and nothing is stored.
                For Each field As Reflection.PropertyInfo In GetType(FormatSettings).GetProperties()
                    columns.Add(field.Name & "=@" & field.Name)
                    ' Values go as text: a Nothing property is stored as "", a Boolean as "True"
                    ' or "False", which is the text GetFTPRecordsFormatSettings tests for.
                    values.AddRange({"@" & field.Name, If(CStr(field.GetValue(objSettings)), "")})
                Next
                ' With no WHERE clause every row of the table is set, so the settings rely on the
                ' table holding its single row; an empty table stays empty and reports no error.
                DatabaseConnection.Execute("UPDATE FormatSettings SET " & String.Join(", ", columns), values.ToArray())
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>As ServiceManagement.GetLastDirection, for a punch time given as text.</summary>
        Public Shared Function GetLastDirection(PunchDateTime As String, EmployeeCodeInDevice As String, ByRef objError As ErrorObj) As String
            ' CDate reads the text in the current culture and throws on text that is not a date;
            ' that exception is not caught here, so it reaches the caller instead of objError.
            Return ServiceManagement.GetLastDirection(CDate(PunchDateTime), EmployeeCodeInDevice, objError, "", "")
        End Function
    End Class
End Namespace
