Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit

Public Class SmallPagesTests
    <Fact>
    Public Sub TestCloudAsksASumOnEachLoad()
        Dim browser As New WebSession()
        browser.Get("TESTCloud.aspx")
        ' The caption is two numbers of one or two digits and an equals sign, e.g. "7 + 12 = ".
        Assert.Matches("^\d{1,2} \+ \d{1,2} = $", browser.Text("lbl_Captcha"))
        browser.Post(New Dictionary(Of String, String) From {{"txt_Name", "Test"}, {"Button1", "Submit"}})
        ' The postback must show a sum again.
        Assert.Matches("^\d{1,2} \+ \d{1,2} = $", browser.Text("lbl_Captcha"))
    End Sub

    <Fact>
    Public Sub TestUpdatePanelTimerTickShowsTheBackgroundWork()
        Dim browser As New WebSession()
        browser.Get("testupdatepanel.aspx")
        browser.Post(New Dictionary(Of String, String) From {{"Button1", "Go"}})
        ' Right after the button, the label is still empty.
        Assert.Equal("", browser.Text("lable1"))
        ' Gives the background work time to advance before the timer's tick.
        Thread.Sleep(2500)
        ' The partial postback that the Timer's tick makes.
        browser.Post(New Dictionary(Of String, String) From {
            {"ScriptManager1", "UpdatePanel1|Timer1"}, {"__EVENTTARGET", "Timer1"}, {"__EVENTARGUMENT", ""}, {"__ASYNCPOST", "true"}})
        ' The response is the partial-postback format with an UpdatePanel1 section.
        Assert.Contains("|updatePanel|UpdatePanel1|", browser.Html)
        Dim count = CInt(browser.Text("lable1"))
        Assert.InRange(count, 75, 750)
        ' The count must be a multiple of 75 between 75 and 750, e.g. 150 passes and 100 fails.
        Assert.Equal(0, count Mod 75)
    End Sub

    <Fact>
    Public Sub DefaultTestAndTheDepartmentEntriesPagesOpen()
        Dim browser As New WebSession()
        browser.Get("Utilities/DefaultTest.aspx")
        Assert.Contains("<div id=""Flyout2"">", browser.Html)
        browser.Get("DepartmentEntries/ViewMobileLocationInMaps.aspx")
        Assert.Contains("id=""form1""", browser.Html)
        browser.Get("DepartmentEntries/EmployeeMessages.aspx")
        Assert.Contains("id=""form1""", browser.Html)
    End Sub
End Class
