' Plain holder for one week's label, start and end dates, and week, month and year numbers.
Imports Microsoft.VisualBasic

Public Class WeekRange

    Public Sub New()

    End Sub

    Public Property Range As String
    Public Property StartDate As DateTime
    Public Property EndDate As DateTime
    ''' <summary>
    ''' These are set independently and are never derived from or checked against StartDate or
    ''' EndDate.
    ''' </summary>
    Public Property Week As Integer
    Public Property Month As Integer
    Public Property Year As Integer

End Class
