Namespace Data.Master
    ''' <summary>
    ''' The parallel database that punches are copied to: its connection and which of its
    ''' columns (empty when not mapped) take each value, in which format.
    ''' </summary>
    <Serializable()>
    Public Class ParallelDatabaseDetails
        ''' <summary>
        ''' IsParallelDatabaseDowload, IsReservedField1 and IsReservedField2 are Integers, so they
        ''' default to 0. Every string setting defaults to "", which here means the column is not
        ''' mapped.
        ''' </summary>
        Public Property IsParallelDatabaseDowload As Integer
        Public Property DatabaseType As String = ""
        Public Property ServerName As String = ""
        ''' <summary>
        ''' Port and Service are kept as text, the same form that DatabaseConnection.TestOracleDB
        ''' splices into its descriptor as PORT and SERVICE_NAME.
        ''' </summary>
        Public Property Port As String = ""
        Public Property Service As String = ""
        Public Property DatabaseName As String = ""
        Public Property DatabaseUserName As String = ""
        Public Property DatabasePassword As String = ""
        Public Property TableName As String = ""
        ''' <summary>
        ''' EmployeeCode and EmployeeCodeInDevice name two separate target columns, so the same
        ''' punch can carry both codes.
        ''' </summary>
        Public Property EmployeeCode As String = ""
        Public Property EmployeeCodeInDevice As String = ""
        ''' <summary>
        ''' Each column property from here on pairs with its own ...Format property. LogDateTime2,
        ''' LogDate2 and LogTime2 repeat the date/time set, so a second column of each kind can be
        ''' filled, each in its own format.
        ''' </summary>
        Public Property LogDateTime As String = ""
        Public Property LogDateTimeFormat As String = ""
        Public Property LogDate As String = ""
        Public Property LogDateFormat As String = ""
        Public Property LogTime As String = ""
        Public Property LogTimeFormat As String = ""
        Public Property LogDateTime2 As String = ""
        Public Property LogDateTime2Format As String = ""
        Public Property LogDate2 As String = ""
        Public Property LogDate2Format As String = ""
        Public Property LogTime2 As String = ""
        Public Property LogTime2Format As String = ""
        Public Property DownloadDate As String = ""
        Public Property DownloadDateFormat As String = ""
        ''' <summary>
        ''' InValue and OutValue sit beside Direction as plain text, not as column names. Like the
        ''' other strings, they start as "".
        ''' </summary>
        Public Property Direction As String = ""
        Public Property InValue As String = ""
        Public Property OutValue As String = ""
        Public Property WorkCode As String = ""
        Public Property SerialNumb As String = ""
        Public Property DeviceShortName As String = ""
        Public Property DeviceId As String = ""
        Public Property VerifyMode As String = ""
        ''' <summary>
        ''' The reserved fields come as two triples of flag, column and value:
        ''' IsReservedField1/ReservedField1/ReservedField1Value, and the same again for 2.
        ''' </summary>
        Public Property IsReservedField1 As Integer
        Public Property ReservedField1 As String = ""
        Public Property ReservedField1Value As String = ""
        Public Property IsReservedField2 As Integer
        Public Property ReservedField2 As String = ""
        Public Property ReservedField2Value As String = ""
    End Class
End Namespace
