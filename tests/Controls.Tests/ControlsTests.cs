/*
 * Drives example pages through a WebSession browser. Each test fetches a page, checks fragments of
 * its rendered HTML, and follows the WebResource.axd addresses embedded in it to check the served
 * script, style or image. For the interactive controls it then posts form fields back and checks
 * the result texts, or the database rows through WebSession.Sql. Resource picks a resource address
 * out of the HTML and Text fetches such an address as text. Each test makes its own WebSession and
 * always calls Get on it before any Post.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Web.Tests;
using Xunit;

namespace Controls.Tests
{
    /// <summary>The server controls and modules 007-013, through the example pages under Examples/.</summary>
    public class ControlsTests
    {
        /// <summary>The URL of the first script or link whose address holds a WebResource.axd request, decoded.</summary>
        private static string Resource(string html, string after)
        {
            // The search starts only at the first occurrence of after, so the anchor decides which
            // resource is returned when a page holds several. The pattern stops at a double quote,
            // a single quote or a closing parenthesis, so it works inside src="...", src='...' and
            // CSS url(...). If after is absent, IndexOf gives -1 and Substring throws
            // ArgumentOutOfRangeException before the assertion is reached.
            Match m = Regex.Match(html.Substring(html.IndexOf(after)), "(/WebResource\\.axd\\?[^\"')]+)");
            Assert.True(m.Success, "no resource after " + after);
            // HTML writes the query's ampersands as &amp;, so they are turned back. The leading
            // slash is cut to make the path relative like the page paths given to Get:
            // "/WebResource.axd?d=x&amp;t=1" becomes "WebResource.axd?d=x&t=1".
            return m.Groups[1].Value.Replace("&amp;", "&").Substring(1);
        }

        /// <summary>
        /// Decodes the fetched bytes as UTF-8, for scripts and stylesheets. Binary resources such
        /// as the Show test's image are read through Bytes instead.
        /// </summary>
        private static string Text(WebSession browser, string path)
        {
            return Encoding.UTF8.GetString(browser.Bytes(path));
        }

        [Fact]
        public void EasyMenuRendersItemsAndSeparatorsAndKeepsAnAddedItemAcrossPostbacks()
        {
            var browser = new WebSession();
            string html = browser.Get("Examples/EasyMenu.aspx");
            Assert.Contains("<td emType=\"MenuItem\" class=\"easyMenuItem\" onclick=", html);
            Assert.Contains("<td emType=\"MenuSeparator\" class=\"easyMenuSeparator\"  nohide=\"true\" id=\"contextSeparator\">", html);
            Assert.Contains("new ob_EasyMenu('ContextMenu1',new Array('Target1')", html);
            // The script named in the first script tag must define the ob_EasyMenu constructor
            // that the page's inline call uses.
            Assert.Contains("function ob_EasyMenu(", Text(browser, Resource(html, "<script language=\"javascript\" src=")));
            // Adding the item is one postback. The second, plain postback shows that the added
            // item is still rendered from kept state, not only in the response to Add.
            browser.Post(WebSession.Fields("NewItemText", "Extra item", "AddItem", "Add item"));
            browser.Post(WebSession.Fields("PostBack", "Post back"));
            Assert.Contains("id=\"added5\"><table id=\"ob_em_mc\"><tr><td emType=\"lrc\" class=\"easyMenuItemLeftRoundCornerCell\" ></td><td emType=\"c\" colspan=\"2\" class=\"easyMenuItemContentCell\" >Extra item</td>", browser.Html);
            // ItemCount includes the added item, giving 5.
            Assert.Equal("5", browser.Text("ItemCount"));
        }

        [Fact]
        public void ImageZoomRendersItsLayersStyleAndScript()
        {
            var browser = new WebSession();
            string html = browser.Get("Examples/ImageZoom.aspx");
            Assert.Contains("<img id=\"Zoom1\" class=\" plainZoomOut\" src=\"/Examples/images/landscape.svg\"", html);
            Assert.Contains("<div id='Zoom1.zoompanel' class='oizZoomPanel' style='display:none;z-index:1004;'><div class=\"oizTitleBar\">", html);
            Assert.Contains("var Zoom2 = new ImageZoom('Zoom2','/Examples/images/harbour.svg',1,0,'Fading'", html);
            // The panel class used in the zoom markup must be defined by the plain theme's
            // stylesheet.
            Assert.Contains(".oizZoomPanel", Text(browser, "Examples/styles/plain/plain.css"));
            // Anchoring at "_libImageZoom" picks that library's script among the page's resources.
            Assert.Contains("function ImageZoom(", Text(browser, Resource(html, "_libImageZoom")));
        }

        [Fact]
        public void ShowRendersItsPanelsChangerScriptAndImages()
        {
            var browser = new WebSession();
            string html = browser.Get("Examples/Show.aspx");
            Assert.Contains("var Show1 = new obout_Show(\"Show1\", 3, \"320px\", \"224px\", \"Show\", 3000", html);
            Assert.Contains("<div imagepath=\"images/harbour.svg\" imagetitle=\"Harbour\"", html);
            Assert.Contains("onclick=\"Show1.MoveToPanel(3)\"", html);
            // The script must define MoveToPanel, which the rendered onclick handlers call.
            Assert.Contains("obout_Show.prototype.MoveToPanel", Text(browser, Resource(html, "<script type=\"text/javascript\" src=")));
            // The anchor is the CSS rule of the pause changer, and the match ends at the ')' of
            // its url(...). The first six bytes of the served file must be the GIF89a signature.
            Assert.Equal("GIF89a", Encoding.ASCII.GetString(browser.Bytes(Resource(html, ".ob_show_changerpause{")), 0, 6));
        }

        [Fact]
        public void SuperButtonRaisesClickAndCommandOnTheServer()
        {
            var browser = new WebSession();
            string html = browser.Get("Examples/SuperButton.aspx");
            Assert.Contains("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" id=\"SaveButton\" class=\"osb_normal\"", html);
            Assert.Contains("function alraRo(", Text(browser, Resource(html, "<script type=\"text/javascript\" src=")));
            // What the button's client script posts: its hidden field set to 1, the postback to its dummy field.
            browser.Post(WebSession.Fields("Note", "from the test", "button_submitted_SaveButton", "1", "__EVENTTARGET", "SaveButton$dummy", "__EVENTARGUMENT", ""));
            // The click handler writes a time of day and echoes the Note field.
            Assert.Matches("^Click at \\d\\d:\\d\\d:\\d\\d \\(from the test\\)$", browser.Text("ClickResult"));
            Assert.Equal("Command Save 42", browser.Text("CommandResult"));
            // This postback carries no button fields. Had the click fired again, the note would
            // read "no click", so ending with the earlier note shows that no click was raised.
            browser.Post(WebSession.Fields("Note", "no click"));
            Assert.EndsWith("(from the test)", browser.Text("ClickResult"));
        }

        [Fact]
        public void TreeDBAddsRenamesMovesAndRemovesNodesInTheTable()
        {
            var browser = new WebSession();
            browser.Get("Examples/TreeDB.aspx");
            // An eight-hex-digit suffix keeps the node names of one run apart from those of any
            // other run sharing the tree table.
            string name = "node " + Guid.NewGuid().ToString("N").Substring(0, 8);
            browser.Post(WebSession.Fields("ParentId", "root_", "NodeText", name, "Add", "Add"));
            // Result reads "Add: <id>", and only the new node's id is kept.
            int first = int.Parse(browser.Text("Result").Replace("Add: ", ""));
            browser.Post(WebSession.Fields("ParentId", "root_", "NodeText", name + " B", "Add", "Add"));
            int second = int.Parse(browser.Text("Result").Replace("Add: ", ""));
            // A node added under "root_" is expected in the table with ParentID 1 and NodeLevel 1.
            Assert.Equal(1, Convert.ToInt32(WebSession.Sql("SELECT NodeLevel FROM tree WHERE NodeID = @id AND ParentID = 1", "@id", first)));
            browser.Post(WebSession.Fields("NodeId", first.ToString(), "NodeText", name + " renamed", "Rename", "Rename"));
            Assert.Equal(name + " renamed", WebSession.Sql("SELECT NodeHTML FROM tree WHERE NodeID = @id", "@id", first));
            // Moving first under second puts it one level below second's level 1: Result reports
            // "UpdateLevel: 1" and the row becomes "second/2".
            browser.Post(WebSession.Fields("NodeId", first.ToString(), "ParentId", second.ToString(), "Move", "Move"));
            Assert.Equal("UpdateLevel: 1", browser.Text("Result"));
            Assert.Equal(second + "/2", WebSession.Sql("SELECT CONCAT(ParentID, '/', NodeLevel) FROM tree WHERE NodeID = @id", "@id", first));
            Assert.Contains("<li id=\"node_" + first + "\"><b>" + name + " renamed</b> <small>(id " + first + ", level 2, parent " + second + ")", browser.Html);
            // Only second is removed, yet neither row may remain, because first is now second's
            // child. COUNT(*) comes back as a long, hence 0L.
            browser.Post(WebSession.Fields("NodeId", second.ToString(), "Remove", "Remove"));
            Assert.Equal(0L, WebSession.Sql("SELECT COUNT(*) FROM tree WHERE NodeID IN (@a, @b)", "@a", first, "@b", second));
        }

        [Fact]
        public void SchedulerTemplatesRenderAndUserSettingsSaveThroughTheDataSource()
        {
            var browser = new WebSession();
            Assert.Contains("window.schedulerID='S\\u00271';schedulerHeight=300;</script><script type='text/javascript' src='/WebResource.axd?",
                browser.Get("Examples/SchedulerTemplates/Main.aspx?id=S'1&height=300"));
            Assert.Contains("calendarHeight=200;", browser.Get("Examples/SchedulerTemplates/SmallCalendar.aspx?height=200"));
            // Each of these template pages must include exactly two WebResource script tags.
            foreach (string page in new[] { "Days", "Agenda", "Settings" })
                Assert.Equal(2, Regex.Matches(browser.Get("Examples/SchedulerTemplates/" + page + ".aspx"), "<script type=\"text/javascript\" src=\"/WebResource.axd\\?").Count);
            browser.Get("Examples/Scheduler.aspx");
            foreach (string view in new[] { "Agenda", "Day" })
            {
                // The settings are saved once per view. The stored row is expected as Agenda → 4
                // or Day → 0, then "12h", Friday → 5 and the weekend flag 1.
                browser.Post(WebSession.Fields("DefaultView", view, "TimeFormat", "TwelveHours", "WeekStart", "Friday", "ShowWeekend", "on", "Save", "Save"));
                Assert.Equal("Saved.", browser.Text("Result"));
                Assert.Equal(view == "Agenda" ? "4 12h 5 1" : "0 12h 5 1",
                    WebSession.Sql("SELECT CONCAT_WS(' ', DefaultView, TimeFormat, WeekStart, ShowWeekend) FROM SchedulerUserSettings WHERE UserID = 1"));
            }
            // A fresh load must show the saved week start selected in its dropdown.
            browser.Get("Examples/Scheduler.aspx");
            Assert.Contains("<option selected=\"selected\" value=\"Friday\">", browser.Html);
        }

        [Fact]
        public void TheRequestLoggerModulesWriteTheirTimestampsWhileTheSiteRuns()
        {
            var browser = new WebSession();
            browser.Get("Examples/RequestLogger.aspx");
            string requests = browser.Text("RequestLog"), refreshes = browser.Text("RefreshLog");
            // The 11-second pause must let both logs gain a new line between the two page loads.
            Thread.Sleep(11000);
            browser.Get("Examples/RequestLogger.aspx");
            Assert.NotEqual(requests, browser.Text("RequestLog"));
            Assert.NotEqual(refreshes, browser.Text("RefreshLog"));
            // Prepending "\n" lets the pattern's leading newline match even a one-line log.
            // Without Multiline, $ anchors at the end, so only the last line's format is checked.
            Assert.Matches("\nRefreshed at \\d\\d \\w+ \\d{4} \\d\\d:\\d\\d:\\d\\d$", "\n" + browser.Text("RefreshLog"));
            Assert.Matches("\n\\S+ \\d\\d:\\d\\d:\\d\\d$", "\n" + browser.Text("RequestLog"));
        }
    }
}
