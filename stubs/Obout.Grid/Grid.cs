// Stand-in for obout's Obout.Grid (Grid, Column, GridTemplate), which is not in the repo: an HTML
// table of the bound rows, a page at a time, with a check box a row whose records come back as
// SelectedRecords, delete buttons (DeleteCommand, then Rebind), paging (Rebind) and RowDataBound;
// a form field "<ID>$insert" posts the fields "<ID>$rec$<field>" as a record to InsertCommand.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Obout.Grid
{
    /// <summary>A column: the record field it shows, its header, and a template or delete button instead of the text.</summary>
    public class Column
    {
        public string ID { get; set; }
        public string DataField { get; set; } = "";
        public string HeaderText { get; set; } = "";
        public bool Visible { get; set; } = true;
        public string DataFormatString { get; set; } = "";
        /// <summary>The ID of the GridTemplate that renders this column's cells.</summary>
        public string TemplateId { get; set; } = "";
        /// <summary>The column's cells hold a button that deletes the row's record.</summary>
        public bool AllowDelete { get; set; }
    }

    /// <summary>What a template's binding expressions see: the cell's Value and the row's record as DataItem.</summary>
    public class TemplateContainer : Control, INamingContainer
    {
        public string Value { get; internal set; }
        public Hashtable DataItem { get; internal set; }
    }

    public class GridTemplate
    {
        public string ID { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(TemplateContainer))]
        public ITemplate Template { get; set; }
    }

    public class GridRow : TableRow { }

    public class GridRowEventArgs : EventArgs
    {
        public GridRowEventArgs(GridRow row) { Row = row; }
        public GridRow Row { get; }
    }

    public class GridRecordEventArgs : EventArgs
    {
        public GridRecordEventArgs(Hashtable record) { Record = record; }
        /// <summary>The record's fields; the handler puts the message to show under "Error".</summary>
        public Hashtable Record { get; }
    }

    public delegate void GridRowEventHandler(object sender, GridRowEventArgs e);
    public delegate void GridRecordEventHandler(object sender, GridRecordEventArgs e);

    [ParseChildren(true), PersistChildren(false)]
    public class Grid : WebControl, IPostBackDataHandler
    {
        private readonly List<Column> columns = new List<Column>();
        private readonly List<GridTemplate> templates = new List<GridTemplate>();
        private ArrayList selected = new ArrayList();
        private Hashtable deleted, inserted;
        private bool paged;

        public event GridRowEventHandler RowDataBound;
        public event GridRecordEventHandler DeleteCommand;
        /// <summary>A record added or edited in the page's form; its "Error" text is shown as the delete's is.</summary>
        public event GridRecordEventHandler InsertCommand;
        public event EventHandler Rebind;

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<Column> Columns => columns;
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<GridTemplate> Templates => templates;
        public object DataSource { get; set; }
        /// <summary>A JavaScript function given the record before a delete; the delete goes ahead when it answers true.</summary>
        public string OnBeforeClientDelete { get; set; } = "";
        public List<GridRow> Rows { get; } = new List<GridRow>();

        public int PageSize { get => (int?)ViewState["PageSize"] ?? 10; set => ViewState["PageSize"] = value; }
        public int CurrentPageIndex { get => (int?)ViewState["Page"] ?? 0; set => ViewState["Page"] = value; }
        public bool AllowPaging { get => (bool?)ViewState["Paging"] ?? true; set => ViewState["Paging"] = value; }
        public bool AllowRecordSelection { get => (bool?)ViewState["Select"] ?? true; set => ViewState["Select"] = value; }
        /// <summary>The text the last DeleteCommand handler put in the record's "Error" field.</summary>
        public string Message { get => (string)ViewState["Message"] ?? ""; set => ViewState["Message"] = value; }
        private int RecordCount { get => (int?)ViewState["Count"] ?? 0; set => ViewState["Count"] = value; }
        /// <summary>The records (column fields) of the shown rows, and the rows' cell texts and styles.</summary>
        private ArrayList Records
        {
            get
            {
                var fields = (string[])ViewState["Fields"] ?? new string[0];
                return new ArrayList(((ArrayList)ViewState["Values"] ?? new ArrayList()).Cast<object[]>().Select(values =>
                {
                    var record = new Hashtable();
                    for (int f = 0; f < fields.Length; f++) record[fields[f]] = values[f];
                    return record;
                }).ToList());
            }
            set
            {
                var fields = value.Count > 0 ? ((Hashtable)value[0]).Keys.Cast<string>().ToArray() : new string[0];
                ViewState["Fields"] = fields;
                ViewState["Values"] = new ArrayList(value.Cast<Hashtable>().Select(r => fields.Select(f => r[f] is byte[] ? r[f] : Convert.ToString(r[f])).ToArray()).ToList());
            }
        }

        private ArrayList Cells
        {
            get => new ArrayList(((ArrayList)ViewState["Cells"] ?? new ArrayList()).Cast<string>().Select(row => row.Split('\u001f').Select(c => c.Split('\u001e')).ToArray()).ToList());
            set => ViewState["Cells"] = new ArrayList(value.Cast<string[][]>().Select(row => string.Join("\u001f", row.Select(c => c[0] + "\u001e" + c[1]))).ToList());
        }

        /// <summary>The records whose rows were checked when the page was posted.</summary>
        public ArrayList SelectedRecords { get => selected; set => selected = value; }

        public override void DataBind()
        {
            OnDataBinding(EventArgs.Empty);
            object source = DataSource is IListSource listSource ? listSource.GetList() : DataSource;
            var items = source == null ? new List<object>() : ((IEnumerable)source).Cast<object>().ToList();
            RecordCount = items.Count;
            int size = AllowPaging && PageSize > 0 ? PageSize : Math.Max(1, items.Count);
            CurrentPageIndex = Math.Max(0, Math.Min(CurrentPageIndex, (items.Count - 1) / size));
            var fields = columns.Count > 0 ? columns.Select(c => c.DataField).Where(f => !string.IsNullOrEmpty(f)).Distinct().ToList() : Fields(items);
            var records = new ArrayList();
            var cells = new ArrayList();
            Rows.Clear();
            foreach (object item in items.Skip(CurrentPageIndex * size).Take(size))
            {
                var record = new Hashtable();
                foreach (string field in fields) record[field] = Value(item, field);
                var row = new GridRow();
                foreach (Column column in Shown(fields))
                    row.Cells.Add(new TableCell { Text = CellText(column, record) });
                RowDataBound?.Invoke(this, new GridRowEventArgs(row));
                records.Add(record);
                cells.Add(row.Cells.Cast<TableCell>().Select(c => new[] { c.Text, c.Style.Value ?? "" }).ToArray());
                Rows.Add(row);
            }
            Records = records;
            Cells = cells;
        }

        private static List<string> Fields(List<object> items)
        {
            if (items.Count > 0 && items[0] is DataRowView view) return view.Row.Table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToList();
            return items.Count == 0 ? new List<string>() : TypeDescriptor.GetProperties(items[0]).Cast<PropertyDescriptor>().Select(p => p.Name).ToList();
        }

        private static object Value(object item, string field)
        {
            object value = null;
            if (item is DataRowView view) { if (view.Row.Table.Columns.Contains(field)) value = view[field]; }
            else { try { value = DataBinder.GetPropertyValue(item, field); } catch (HttpException) { } }
            return value == null || value is DBNull ? "" : value;
        }

        /// <summary>The grid's columns, or one a field when none are declared.</summary>
        private IEnumerable<Column> Shown(List<string> fields) =>
            columns.Count > 0 ? (IEnumerable<Column>)columns : fields.Select(f => new Column { DataField = f, HeaderText = f });

        private string CellText(Column column, Hashtable record)
        {
            object raw = string.IsNullOrEmpty(column.DataField) ? "" : record[column.DataField];
            string value = column.DataFormatString != "" ? string.Format(column.DataFormatString, raw) : Convert.ToString(raw);
            if (column.AllowDelete) return "";
            GridTemplate template = templates.FirstOrDefault(t => t.ID == column.TemplateId);
            if (template?.Template == null) return HttpUtility.HtmlEncode(value);
            var container = new TemplateContainer { Value = value, DataItem = record };
            template.Template.InstantiateIn(container);
            Controls.Add(container);
            container.DataBind();
            var html = new StringWriter();
            container.RenderControl(new HtmlTextWriter(html));
            Controls.Remove(container);
            return html.ToString();
        }

        private string DeleteButton(Hashtable record, int index) =>
            "<button type=\"submit\" name=\"" + UniqueID + "$delete\" value=\"" + index + "\"" + (OnBeforeClientDelete == "" ? "" :
                " onclick=\"return " + OnBeforeClientDelete + "(" + HttpUtility.HtmlAttributeEncode(Json(record)) + ")\"") + ">Delete</button>";

        private static string Json(Hashtable record) => "{" + string.Join(",", record.Keys.Cast<string>().Where(k => !(record[k] is byte[]))
            .Select(k => "\"" + HttpUtility.JavaScriptStringEncode(k) + "\":\"" + HttpUtility.JavaScriptStringEncode(Convert.ToString(record[k])) + "\"")) + "}";

        protected override void LoadViewState(object savedState)
        {
            base.LoadViewState(savedState);
            Rows.Clear();
            foreach (string[][] texts in Cells)
            {
                var row = new GridRow();
                foreach (string[] cell in texts)
                {
                    var tableCell = new TableCell { Text = cell[0] };
                    tableCell.Style.Value = cell[1];
                    row.Cells.Add(tableCell);
                }
                Rows.Add(row);
            }
        }

        public bool LoadPostData(string postDataKey, System.Collections.Specialized.NameValueCollection postCollection)
        {
            ArrayList records = Records;
            Func<string, Hashtable> record = name =>
                int.TryParse(postCollection[UniqueID + "$" + name], out int i) && i >= 0 && i < records.Count ? (Hashtable)records[i] : null;
            selected = new ArrayList((postCollection.GetValues(UniqueID + "$sel") ?? new string[0])
                .SelectMany(v => v.Split(',')).Select(v => int.TryParse(v, out int i) && i >= 0 && i < records.Count ? records[i] : null).Where(r => r != null).ToList());
            deleted = record("delete");
            inserted = postCollection[UniqueID + "$insert"] == null ? null : new Hashtable(postCollection.AllKeys.Where(k => k != null && k.StartsWith(UniqueID + "$rec$"))
                .ToDictionary(k => k.Substring(UniqueID.Length + 5), k => (object)postCollection[k]));
            if (int.TryParse(postCollection[UniqueID + "$page"], out int page)) { CurrentPageIndex = page; paged = true; }
            Message = "";
            return deleted != null || inserted != null || paged;
        }

        public void RaisePostDataChangedEvent()
        {
            if (deleted != null || inserted != null)
            {
                var e = new GridRecordEventArgs(deleted ?? inserted);
                (deleted != null ? DeleteCommand : InsertCommand)?.Invoke(this, e);
                Message = Convert.ToString(e.Record["Error"]);
                selected = new ArrayList();
            }
            Rebind?.Invoke(this, EventArgs.Empty);
        }

        private bool IsSelected(Hashtable record) => selected != null && selected.Cast<Hashtable>().Any(s =>
            s.Count == record.Count && s.Keys.Cast<object>().All(k => Convert.ToString(s[k]) == Convert.ToString(record[k])));

        /// <summary>
        /// Paging and deleting here post the whole form back to the server, whereas obout's Grid by
        /// default does them through AJAX callbacks without a full page postback.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            var html = new StringBuilder();
            html.Append("<div id=\"").Append(ClientID).Append("\" class=\"grid\"><input type=\"hidden\" name=\"").Append(UniqueID).Append("\" value=\"\" />");
            if (Message != "") html.Append("<p id=\"").Append(ClientID).Append("_message\" class=\"grid-message\">").Append(HttpUtility.HtmlEncode(Message)).Append("</p>");
            var shown = columns.Count > 0 ? columns.Select(c => c.Visible).ToList() : null;
            html.Append("<table border=\"1\" cellspacing=\"0\" cellpadding=\"3\"><tr>").Append(AllowRecordSelection ? "<th></th>" : "");
            var headers = columns.Count > 0 ? columns.Where(c => c.Visible).Select(c => c.HeaderText) : (Records.Count > 0 ? ((Hashtable)Records[0]).Keys.Cast<string>() : new string[0]);
            foreach (string header in headers) html.Append("<th>").Append(HttpUtility.HtmlEncode(header)).Append("</th>");
            html.Append("</tr>");
            ArrayList records = Records, cells = Cells;
            for (int i = 0; i < cells.Count; i++)
            {
                html.Append("<tr>");
                if (AllowRecordSelection)
                    html.Append("<td><input type=\"checkbox\" name=\"").Append(UniqueID).Append("$sel\" value=\"").Append(i).Append("\"")
                        .Append(IsSelected((Hashtable)records[i]) ? " checked=\"checked\"" : "").Append(" /></td>");
                string[][] row = (string[][])cells[i];
                for (int c = 0; c < row.Length; c++)
                    if (shown == null || shown[c])
                        html.Append("<td").Append(row[c][1] == "" ? "" : " style=\"" + HttpUtility.HtmlAttributeEncode(row[c][1]) + "\"").Append(">")
                            .Append(shown != null && columns[c].AllowDelete ? DeleteButton((Hashtable)records[i], i) : row[c][0]).Append("</td>");
                html.Append("</tr>");
            }
            html.Append("</table>");
            int pages = AllowPaging && PageSize > 0 ? (RecordCount + PageSize - 1) / PageSize : 1;
            if (pages > 1)
            {
                html.Append("<p class=\"grid-pager\">Page ").Append(CurrentPageIndex + 1).Append(" of ").Append(pages).Append(" (").Append(RecordCount).Append(" records)");
                for (int p = 0; p < pages; p++)
                    html.Append(" <button type=\"submit\" name=\"").Append(UniqueID).Append("$page\" value=\"").Append(p).Append("\"")
                        .Append(p == CurrentPageIndex ? " disabled=\"disabled\"" : "").Append(">").Append(p + 1).Append("</button>");
                html.Append("</p>");
            }
            writer.Write(html.Append("</div>").ToString());
        }
    }
}
