// Stand-in for Microsoft.Reporting.WebForms (ReportViewer, LocalReport, ReportDataSource,
// ReportParameter), which is not in the repo. No .rdlc layouts exist, so a report is its title
// (the layout's name), its parameters and the rows of each data source as a table, leaving out the
// columns that are empty in every row: rendered as PDF, as an Excel (SpreadsheetML) workbook, or as
// HTML, which is also what the control shows on its page.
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
                parameters.RemoveAll(p => p.Name == value.Name);
                parameters.Add(value);
            }
        }

        /// <summary>Renders the report as "PDF", "Excel" or "HTML4.0"/"HTML5".</summary>
        public byte[] Render(string format, string deviceInfo, out string mimeType, out string encoding, out string fileNameExtension, out string[] streams, out Warning[] warnings)
        {
            streams = new string[0];
            warnings = new Warning[0];
            encoding = "utf-8";
            switch ((format ?? "").ToUpperInvariant())
            {
                case "PDF":
                    mimeType = "application/pdf"; fileNameExtension = "pdf"; encoding = "";
                    return Pdf();
                case "EXCEL":
                    mimeType = "application/vnd.ms-excel"; fileNameExtension = "xls";
                    return Encoding.UTF8.GetBytes(Excel());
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

        private string Excel()
        {
            var xml = new StringBuilder("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<?mso-application progid=\"Excel.Sheet\"?>\n" +
                "<Workbook xmlns=\"urn:schemas-microsoft-com:office:spreadsheet\" xmlns:ss=\"urn:schemas-microsoft-com:office:spreadsheet\">\n");
            var names = new HashSet<string>();
            foreach (var table in Tables())
            {
                var name = new string((table.Name ?? "Sheet").Split('_').Last().Where(c => "[]:*?/\\".IndexOf(c) < 0).Take(28).ToArray());
                while (!names.Add(name)) name += "1";
                xml.Append("<Worksheet ss:Name=\"" + WebUtility.HtmlEncode(name) + "\"><Table>\n");
                foreach (var row in new[] { new[] { Title }, new[] { ParameterLine }, table.Columns }.Concat(table.Rows).Where(r => r.Length > 0))
                    xml.Append("<Row>" + string.Concat(row.Select(v => "<Cell><Data ss:Type=\"String\">" + WebUtility.HtmlEncode(v) + "</Data></Cell>")) + "</Row>\n");
                xml.Append("</Table></Worksheet>\n");
            }
            return xml.Append("</Workbook>\n").ToString();
        }

        /// <summary>A text table in Courier on landscape A4 pages; lines too long for the page go on below.</summary>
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
            var pages = lines.Select((l, i) => new { l, i }).GroupBy(x => x.i / perPage, x => x.l).ToList();
            var objects = new List<string>
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select((p, i) => (4 + 2 * i) + " 0 R")) + "] /Count " + pages.Count + " >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>"
            };
            foreach (var page in pages)
            {
                var text = "BT /F1 7 Tf 9 TL 30 565 Td\n" + string.Join("\n", page.Select(l => "(" + PdfText(l) + ") Tj T*")) + "\nET";
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 842 595] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (objects.Count + 2) + " 0 R >>");
                objects.Add("<< /Length " + text.Length + " >>\nstream\n" + text + "\nendstream");
            }
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Count; i++)
            {
                offsets.Add(pdf.Length);
                pdf.Append((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
            }
            var xref = pdf.Length;
            pdf.Append("xref\n0 " + (objects.Count + 1) + "\n0000000000 65535 f \n");
            foreach (var offset in offsets) pdf.Append(offset.ToString("D10") + " 00000 n \n");
            pdf.Append("trailer\n<< /Size " + (objects.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            return Encoding.GetEncoding("ISO-8859-1").GetBytes(pdf.ToString());
        }

        private static string PdfText(string value)
        {
            var text = new StringBuilder();
            foreach (var c in value)
            {
                if (c == '\\' || c == '(' || c == ')') text.Append('\\').Append(c);
                else if (c < 32 || c > 255) text.Append('?');
                else if (c > 126) text.Append("\\" + Convert.ToString(c, 8));
                else text.Append(c);
            }
            return text.ToString();
        }
    }
}
