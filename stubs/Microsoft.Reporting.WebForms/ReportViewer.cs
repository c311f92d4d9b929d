// Stand-in for Microsoft.Reporting.WebForms (ReportViewer, LocalReport, ReportDataSource,
// ReportParameter), which is not in the repo. No .rdlc layouts exist, so a report is its title
// (the layout's name), its parameters and the rows of each data source as a table, leaving out the
// columns that are empty in every row: rendered as PDF (through PdfSharpCore), as an Excel workbook
// (through ClosedXML), or as HTML, which is also what the control shows on its page.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using ClosedXML.Excel;
using PdfSharpCore;
using PdfSharpCore.Drawing;
using PdfSharpCore.Pdf;

namespace Microsoft.Reporting.WebForms
{
    public class ReportViewer : WebControl
    {
        public LocalReport LocalReport { get; } = new LocalReport();
        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.Div;

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (LocalReport.DataSources.Count > 0) writer.Write(LocalReport.Html());
        }
    }

    public class Warning
    {
        public string Message { get; set; }
    }

    public class ReportParameter
    {
        public ReportParameter(string name, string value) { Name = name; Values.Add(value); }
        public string Name { get; set; }
        public List<string> Values { get; } = new List<string>();
    }

    public class ReportDataSource
    {
        public ReportDataSource() { }
        public ReportDataSource(string name, DataTable dataSourceValue) { Name = name; Value = dataSourceValue; }
        public string Name { get; set; }
        /// <summary>A DataTable or DataView.</summary>
        public object Value { get; set; }
    }

    public class ReportDataSourceCollection : Collection<ReportDataSource> { }

    public class LocalReport
    {
        private readonly List<ReportParameter> parameters = new List<ReportParameter>();
        public ReportDataSourceCollection DataSources { get; } = new ReportDataSourceCollection();
        public string ReportPath { get; set; }
        public bool EnableExternalImages { get; set; }

        public void SetParameters(IEnumerable<ReportParameter> values)
        {
            foreach (var value in values)
            {
                // Any parameter name is accepted here, and a later value replaces an earlier one
                // of the same name; the real LocalReport checks each name against the parameters
                // that the report defines and throws for an unknown one.
                parameters.RemoveAll(p => p.Name == value.Name);
                parameters.Add(value);
            }
        }

        /// <summary>Renders the report as "PDF", "Excel" or "HTML4.0"/"HTML5".</summary>
        public byte[] Render(string format, string deviceInfo, out string mimeType, out string encoding, out string fileNameExtension, out string[] streams, out Warning[] warnings)
        {
            // The deviceInfo argument is ignored here, and streams and warnings always come back
            // empty; the real LocalReport.Render reads rendering settings such as page size and
            // margins from deviceInfo.
            streams = new string[0];
            warnings = new Warning[0];
            encoding = "utf-8";
            switch ((format ?? "").ToUpperInvariant())
            {
                case "PDF":
                    mimeType = "application/pdf"; fileNameExtension = "pdf"; encoding = "";
                    return Pdf();
                // In this stub "Excel" gives an .xlsx workbook; in the real LocalReport, "Excel"
                // gives the older .xls format, and "EXCELOPENXML" gives .xlsx.
                case "EXCEL":
                    mimeType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"; fileNameExtension = "xlsx"; encoding = "";
                    return Excel();
                case "HTML4.0":
                case "HTML5":
                    mimeType = "text/html"; fileNameExtension = "html";
                    return Encoding.UTF8.GetBytes(Html());
                default:
                    throw new NotSupportedException("The rendering extension '" + format + "' is not supported.");
            }
        }

        private string Title => string.IsNullOrEmpty(ReportPath) ? "Report" : Path.GetFileNameWithoutExtension(ReportPath);
        private string ParameterLine => string.Join(", ", parameters.Select(p => p.Name + ": " + string.Join(" ", p.Values)));

        private class Table
        {
            public string Name;
            public string[] Columns;
            public List<string[]> Rows = new List<string[]>();
        }

        private IEnumerable<Table> Tables()
        {
            foreach (var source in DataSources)
            {
                var view = source.Value as DataView ?? (source.Value as DataTable)?.DefaultView;
                var table = new Table { Name = source.Name, Columns = new string[0] };
                if (view != null)
                {
                    var all = view.Cast<DataRowView>().Select(r => view.Table.Columns.Cast<DataColumn>().Select(c => Convert.ToString(r[c.ColumnName])).ToArray()).ToList();
                    var kept = Enumerable.Range(0, view.Table.Columns.Count).Where(i => all.Any(r => r[i] != "")).ToArray();
                    table.Columns = kept.Select(i => view.Table.Columns[i].ColumnName).ToArray();
                    table.Rows = all.Select(r => kept.Select(i => r[i]).ToArray()).ToList();
                }
                yield return table;
            }
        }

        internal string Html()
        {
            var html = new StringBuilder("<div class=\"report\"><h2>" + WebUtility.HtmlEncode(Title) + "</h2><p>" + WebUtility.HtmlEncode(ParameterLine) + "</p>");
            foreach (var table in Tables())
            {
                html.Append("<h3>" + WebUtility.HtmlEncode(table.Name) + "</h3><table border=\"1\"><tr>");
                foreach (var column in table.Columns) html.Append("<th>" + WebUtility.HtmlEncode(column) + "</th>");
                html.Append("</tr>");
                foreach (var row in table.Rows) html.Append("<tr>" + string.Concat(row.Select(v => "<td>" + WebUtility.HtmlEncode(v) + "</td>")) + "</tr>");
                html.Append("</table>");
            }
            return html.Append("</div>").ToString();
        }

        /// <summary>A workbook with a sheet a data source: the title, the parameters, the columns' row, then the rows, all as text.</summary>
        private byte[] Excel()
        {
            using (var book = new XLWorkbook())
            using (var stream = new MemoryStream())
            {
                var names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                foreach (var table in Tables())
                {
                    var name = new string((table.Name ?? "Sheet").Split('_').Last().Where(c => "[]:*?/\\".IndexOf(c) < 0).Take(28).ToArray());
                    while (!names.Add(name)) name += "1";
                    var sheet = book.Worksheets.Add(name);
                    var rows = new[] { new[] { Title }, new[] { ParameterLine }, table.Columns }.Concat(table.Rows).Where(r => r.Length > 0).ToList();
                    for (int r = 0; r < rows.Count; r++)
                        for (int c = 0; c < rows[r].Length; c++) sheet.Cell(r + 1, c + 1).Value = rows[r][c];
                }
                book.SaveAs(stream);
                return stream.ToArray();
            }
        }

        /// <summary>A text table in DejaVu Sans Mono on landscape A4 pages; lines too long for the page go on below.</summary>
        private byte[] Pdf()
        {
            const int width = 185, perPage = 60;
            var lines = new List<string> { Title, ParameterLine };
            foreach (var table in Tables())
            {
                var widths = table.Columns.Select((c, i) => Math.Max(c.Length, table.Rows.Select(r => r[i].Length).DefaultIfEmpty(0).Max())).ToArray();
                lines.Add("");
                lines.Add(table.Name);
                // Columns too many for the page's width go in further bands, each with its heading.
                for (int first = 0, used = 0; first < widths.Length; first += used)
                {
                    used = 1;
                    for (int sum = widths[first]; first + used < widths.Length && sum + 3 + widths[first + used] <= width; used++) sum += 3 + widths[first + used];
                    foreach (var row in new[] { table.Columns }.Concat(table.Rows))
                    {
                        var line = string.Join(" | ", row.Skip(first).Take(used).Select((v, i) => v.PadRight(widths[first + i])));
                        for (int at = 0; at == 0 || at < line.Length; at += width)
                            lines.Add((at > 0 ? "    " : "") + line.Substring(at, Math.Min(width, line.Length - at)));
                    }
                }
            }
            using (var document = new PdfDocument())
            using (var stream = new MemoryStream())
            {
                var font = new XFont("DejaVu Sans Mono", 7, XFontStyle.Regular, new XPdfFontOptions(PdfFontEncoding.Unicode));
                for (int first = 0; first < lines.Count; first += perPage)
                {
                    var page = document.AddPage();
                    page.Size = PageSize.A4;
                    page.Orientation = PageOrientation.Landscape;
                    using (var graphics = XGraphics.FromPdfPage(page))
                        for (int i = first; i < Math.Min(first + perPage, lines.Count); i++)
                            graphics.DrawString(lines[i], font, XBrushes.Black, 30, 30 + 9 * (i - first), XStringFormats.TopLeft);
                }
                document.Save(stream);
                return stream.ToArray();
            }
        }
    }
}
