Namespace Manage
    ''' <summary>One row of the lists the mobile app receives as JSON; each list fills the fields it needs.</summary>
    Public Class EmployeeObj
        ''' <summary>
        ''' The three ids here are Integers; every other field is a string, so dates, times,
        ''' durations and flags reach the JSON already formatted as text.
        ''' </summary>
        Public Property EmployeeId As Integer
        Public Property LeaveEntryId As Integer
        Public Property SpecialEntryId As Integer
        Public Property EmployeeCode As String
        Public Property EmployeeName As String
        Public Property AttendanceDate As String
        Public Property Status As String
        Public Property InTime As String
        Public Property OutTime As String
        Public Property Duration As String
        Public Property Shift As String
        Public Property LogDateTime As String
        Public Property Direction As String
        Public Property ShiftCode As String
        Public Property ShiftType As String
        Public Property FromDate As String
        Public Property ToDate As String
        Public Property LeaveTypeCode As String
        Public Property LeaveStatus As String
        Public Property IsApproved As String
        Public Property Remarks As String
        ''' <summary>
        ''' LeaveTypeId is a string, unlike the Integer ids above, so the JSON carries it as text.
        ''' </summary>
        Public Property LeaveTypeId As String
        Public Property ApprovedBy As String
        Public Property CreatedDate As String
        Public Property LeaveYear As String
        ''' <summary>
        ''' ActualLeaves, LeaveTaken and LeaveBalance are strings too, so the numbers they hold are
        ''' formatted before they reach the JSON.
        ''' </summary>
        Public Property ActualLeaves As String
        Public Property LeaveTaken As String
        Public Property LeaveBalance As String
        Public Property SpecialType As String
        Public Property BeginTime As String
        Public Property EndTime As String
        ''' <summary>
        ''' A second begin and end time, beside BeginTime and EndTime.
        ''' </summary>
        Public Property BeginTime2 As String
        Public Property EndTime2 As String
    End Class
End Namespace
