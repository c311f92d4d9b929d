Imports System.Globalization
Imports System.Web.UI.WebControls

Namespace Utilities
    ''' <summary>Date checks and the day, month and year lists of the report pages (values unpadded: "5", "3", "2024").</summary>
    Partial Public Class CommonFunctions
        ''' <summary>True when the text is a real date written yyyy-M-d, or a time of one, yyyy-M-d H:mm.</summary>
        Public Shared Function ValidateTime(strDate As String) As Boolean
            Dim value As Date
            Return Date.TryParseExact(strDate, {"yyyy-M-d", "yyyy-M-d H:mm"}, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        Public Shared Sub LoadCalender(YearList As DropDownList, MonthList As DropDownList, DayList As DropDownList)
            LoadYearsDropDown(YearList)
            LoadMonthsDropDown(MonthList)
            For day As Integer = 1 To 31
                DayList.Items.Add(day.ToString())
            Next
        End Sub

        ''' <summary>Ten years back to next year.</summary>
        Public Shared Sub LoadYearsDropDown(YearList As DropDownList)
            For year As Integer = Now.Year - 10 To Now.Year + 1
                YearList.Items.Add(year.ToString())
            Next
        End Sub

        Public Shared Sub LoadMonthsDropDown(ByRef MonthList As DropDownList)
            For month As Integer = 1 To 12
                MonthList.Items.Add(New ListItem(CultureInfo.InvariantCulture.DateTimeFormat.GetAbbreviatedMonthName(month), month.ToString()))
            Next
        End Sub

        ''' <summary>Pads the text with leading zeros to the given number of digits.</summary>
        Public Shared Sub PrefixZeroInString(ByRef Value As String, Digits As Integer)
            Value = Value.PadLeft(Digits, "0"c)
        End Sub
    End Class
End Namespace
