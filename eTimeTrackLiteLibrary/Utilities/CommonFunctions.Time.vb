Imports System.Web.UI.WebControls

Namespace Utilities
    Partial Public Class CommonFunctions
        ''' <summary>The hours "00".."23" and minutes "00".."59" of a time of day.</summary>
        Public Shared Sub LoadTime(HourList As DropDownList, MinuteList As DropDownList)
            For hour As Integer = 0 To 23
                HourList.Items.Add(hour.ToString("00"))
            Next
            For minute As Integer = 0 To 59
                MinuteList.Items.Add(minute.ToString("00"))
            Next
        End Sub
    End Class
End Namespace
