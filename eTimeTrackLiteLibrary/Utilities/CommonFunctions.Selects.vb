Imports System.Globalization
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace Utilities
    Partial Public Class CommonFunctions
        ''' <summary>Years from 80 back to 20 ahead, months "01".."12" (named) and days "01".."31", for the pages' HTML selects.</summary>
        Public Shared Sub LoadCalender(YearList As HtmlSelect, MonthList As HtmlSelect, DayList As HtmlSelect)
            For year As Integer = Now.Year - 80 To Now.Year + 20
                YearList.Items.Add(year.ToString())
            Next
            For month As Integer = 1 To 12
                ' Text and value differ here: the text is the invariant English abbreviation
                ' ("Jan"), the value is the padded number ("01"). LoadMonthsDropDown gives
                ' unpadded "1", so callers reading SelectedValue get a different form from each.
                MonthList.Items.Add(New ListItem(CultureInfo.InvariantCulture.DateTimeFormat.GetAbbreviatedMonthName(month), month.ToString("00")))
            Next
            For day As Integer = 1 To 31
                ' Every month offers all 31 days, so a value such as 31 February can still be
                ' chosen here.
                DayList.Items.Add(day.ToString("00"))
            Next
        End Sub
    End Class
End Namespace
