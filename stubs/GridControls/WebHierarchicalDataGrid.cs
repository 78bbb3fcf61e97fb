// Stand-in for the grid library that the pages use, which can't be had here, written from the pages'
// calls. The grid binds a table of a DataSet, with a child band for each of its relations, and renders
// plain HTML tables with summary rows and form fields for adding, changing and deleting rows, which a
// browser posts back without any script.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Infragistics.Web.UI.GridControls
{
    // The rows of one band bound under one parent: the grid's top rows, or a row's child rows.
    class ContainerGrid
    {
        /// <summary>
        /// DataBind, or LoadViewState on a postback, runs the top band's InitializeBand once. Build
        /// then calls Fill, which makes a ContainerGrid of the top rows and, for each row, recurses
        /// into one ContainerGrid per relation that has child rows, raising InitializeRow after
        /// each row is filled. Child bands are kept per relation in _childBands, so InitializeBand
        /// fires once for each relation in a request. With EnableDataViewState, SaveViewState
        /// stores the whole DataSet as XML. LoadViewState reads it back, applies the posted form
        /// fields and rebuilds, and Render then writes nested tables from _top.
        /// </summary>
        internal IBand Band;
        internal List<BoundDataField> Columns;
        internal List<GridRecord> Rows = new List<GridRecord>();
    }

    class ChildBand : IBand
    {
        public BehaviorCollection Behaviors { get; } = new BehaviorCollection();
        public string DataMember { get; set; }
        public string DataKeyFields { get; set; }
        internal DataRelation Relation;
    }

    /// <summary>
    /// Empty in this stub, so it exports nothing, whereas the library's exporter writes a grid out
    /// to an Excel workbook.
    /// </summary>
    public class WebExcelExporter : Control { }

    public class WebHierarchicalDataGrid : Control, IBand
    {
        DataTable _table;
        ContainerGrid _top;
        readonly Dictionary<DataRelation, ChildBand> _childBands = new Dictionary<DataRelation, ChildBand>();

        public event EventHandler<BandEventArgs> InitializeBand;
        public event EventHandler<RowEventArgs> InitializeRow;
        public event EventHandler<DataBindingEventArgs> ContainerGridDataBinding;
        public event CustomSummaryEventHandler CalculateCustomSummary;

        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string DataKeyFields { get; set; }
        public BehaviorCollection Behaviors { get; private set; }
        public List<BoundDataField> Columns { get; } = new List<BoundDataField>();
        public List<GridRecord> Rows => _top?.Rows ?? new List<GridRecord>();
        public bool AutoGenerateBands { get; set; } = true;
        public bool AutoGenerateColumns { get; set; } = true;
        public bool EnableDataViewState { get; set; }
        /// <summary>
        /// EnableAjax and EnableAjaxViewState are stored but never read in this stub, so they
        /// change nothing here, whereas in the library they turn on the grid's AJAX callbacks.
        /// </summary>
        public bool EnableAjax { get; set; }
        public bool EnableAjaxViewState { get; set; }
        public int InitialDataBindDepth { get; set; }
        public string StyleSetName { get; set; }
        public Unit DefaultColumnWidth { get; set; }

        // Behaviours are read as the grid renders, so there is nothing to apply ahead of that.
        public void RefreshBehaviors() { }

        public override void DataBind()
        {
            EnsureBand();
            // Only a DataSet is accepted here, and any other DataSource fails this cast, whereas
            // the library's grid can also bind other hierarchical sources.
            var data = (DataSet)DataSource;
            _table = string.IsNullOrEmpty(DataMember) ? data.Tables[0] : data.Tables[DataMember];
            Build();
        }

        // The top band's InitializeBand, once a request, before its rows are bound or posted to.
        void EnsureBand()
        {
            if (Behaviors != null) return;
            Behaviors = new BehaviorCollection();
            InitializeBand?.Invoke(this, new BandEventArgs { Band = this });
        }

        void Build() => _top = Fill(this, _table, _table?.Rows.Cast<DataRow>() ?? new DataRow[0]);

        ContainerGrid Fill(IBand band, DataTable table, IEnumerable<DataRow> rows)
        {
            ContainerGridDataBinding?.Invoke(this, new DataBindingEventArgs());
            var grid = new ContainerGrid { Band = band, Columns = ColumnsOf(band, table) };
            foreach (var row in rows)
            {
                var record = new GridRecord { DataRow = row };
                foreach (var column in grid.Columns)
                    record.Items[column.Key] = new ControlDataItem { Value = row[column.DataFieldName] };
                foreach (var child in ChildBands(table))
                {
                    var children = row.GetChildRows(child.Relation);
                    if (children.Length > 0) record.Children.Add(Fill(child, child.Relation.ChildTable, children));
                }
                grid.Rows.Add(record);
                InitializeRow?.Invoke(this, new RowEventArgs { Row = record });
            }
            return grid;
        }

        List<BoundDataField> ColumnsOf(IBand band, DataTable table)
        {
            if (table == null || band == this && !AutoGenerateColumns) return Columns;
            return table.Columns.Cast<DataColumn>().Where(c => c.ColumnMapping != MappingType.Hidden).Select(c =>
            {
                var field = new BoundDataField { Key = c.ColumnName, DataFieldName = c.ColumnName };
                field.Header.Text = c.ColumnName;
                return field;
            }).ToList();
        }

        IEnumerable<ChildBand> ChildBands(DataTable table)
        {
            if (!AutoGenerateBands) yield break;
            foreach (DataRelation relation in table.ChildRelations)
            {
                if (!_childBands.TryGetValue(relation, out var band))
                {
                    band = new ChildBand { DataMember = relation.ChildTable.TableName, Relation = relation };
                    _childBands[relation] = band;
                    InitializeBand?.Invoke(this, new BandEventArgs { Band = band });
                }
                yield return band;
            }
        }

        protected override object SaveViewState()
        {
            string data = null;
            if (EnableDataViewState && _table != null)
            {
                var writer = new StringWriter();
                _table.DataSet.WriteXml(writer, XmlWriteMode.WriteSchema);
                data = writer.ToString();
            }
            return new object[] { AutoGenerateColumns, AutoGenerateBands, DataMember, StyleSetName,
                DefaultColumnWidth.ToString(), Columns.SelectMany(c => new[] { c.Key, c.DataFieldName, c.Header.Text }).ToArray(),
                data, _table?.TableName };
        }

        protected override void LoadViewState(object savedState)
        {
            var state = (object[])savedState;
            AutoGenerateColumns = (bool)state[0];
            AutoGenerateBands = (bool)state[1];
            DataMember = (string)state[2];
            StyleSetName = (string)state[3];
            DefaultColumnWidth = Unit.Parse((string)state[4], CultureInfo.InvariantCulture);
            var columns = (string[])state[5];
            for (int i = 0; i < columns.Length; i += 3)
            {
                var field = new BoundDataField { Key = columns[i], DataFieldName = columns[i + 1] };
                field.Header.Text = columns[i + 2];
                Columns.Add(field);
            }
            EnsureBand();
            if (state[6] == null) return;
            var data = new DataSet();
            data.ReadXml(new StringReader((string)state[6]), XmlReadMode.ReadSchema);
            _table = data.Tables[(string)state[7]];
            ApplyPostedChanges();
            Build();
        }

        string KeyOf(DataRow row, int index) =>
            string.IsNullOrEmpty(DataKeyFields) ? index.ToString(CultureInfo.InvariantCulture) : Text(row[DataKeyFields]);

        // The name of a form field of the grid's: "c" for a cell, "d" for deletions, "a" for the add-new row, "u" for Update.
        string Field(params string[] parts) => UniqueID + "$" + string.Join("$", parts);

        static string Text(object value) => Convert.ToString(value, CultureInfo.InvariantCulture);

        static object Parse(string text, DataColumn column) =>
            text == "" ? DBNull.Value : Convert.ChangeType(text, column.DataType, CultureInfo.InvariantCulture);

        // The cells, deletions and add-new row that the page posted, applied to the rows kept in view state.
        void ApplyPostedChanges()
        {
            var form = Page.Request.Form;
            var editing = Behaviors.EditingCore?.Behaviors;
            var columns = ColumnsOf(this, _table);
            var deleted = form.GetValues(Field("d")) ?? new string[0];
            var rows = _table.Rows.Cast<DataRow>().ToList();
            for (int i = 0; i < rows.Count; i++)
            {
                string key = KeyOf(rows[i], i);
                if (editing?.CellEditing?.Enabled == true)
                    foreach (var column in columns)
                    {
                        string text = form[Field("c", key, column.Key)];
                        if (text != null && text != Text(rows[i][column.DataFieldName]))
                            rows[i][column.DataFieldName] = Parse(text, _table.Columns[column.DataFieldName]);
                    }
                if (editing?.RowDeleting?.Enabled == true && deleted.Contains(key)) _table.Rows.Remove(rows[i]);
            }
            var added = columns.Select(c => form[Field("a", c.Key)]).ToList();
            if (editing?.RowAdding?.Enabled != true || added.All(string.IsNullOrEmpty)) return;
            var row = _table.NewRow();
            for (int i = 0; i < columns.Count; i++)
                row[columns[i].DataFieldName] = Parse(added[i] ?? "", _table.Columns[columns[i].DataFieldName]);
            _table.Rows.Add(row);
        }

        protected override void OnPreRender(EventArgs e)
        {
            if (DataSource != null && _top == null) DataBind();
            EnsureBand();
            if (_top == null) Build();
            base.OnPreRender(e);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.AddAttribute("id", ClientID);
            Render(writer, _top);
        }

        void Render(HtmlTextWriter writer, ContainerGrid grid)
        {
            var editing = grid.Band == this ? Behaviors.EditingCore?.Behaviors : null;
            bool editCells = editing?.CellEditing?.Enabled == true, delete = editing?.RowDeleting?.Enabled == true;
            var adding = editing?.RowAdding?.Enabled == true ? editing.RowAdding : null;
            int width = grid.Columns.Count + (delete ? 1 : 0);
            if (StyleSetName != null) writer.AddAttribute("class", StyleSetName);
            writer.RenderBeginTag("table");
            writer.RenderBeginTag("tr");
            foreach (var column in grid.Columns)
            {
                if (!DefaultColumnWidth.IsEmpty) writer.AddStyleAttribute("width", DefaultColumnWidth.ToString());
                Cell(writer, "th", column.Header.Text);
            }
            if (delete) Cell(writer, "th", "Delete");
            writer.RenderEndTag();
            if (adding?.Alignment == AddNewRowAlignment.Top) RenderAddNewRow(writer, grid);
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                var record = grid.Rows[i];
                // Only the top band is edited, and only its table holds the DataKeyFields.
                string key = editing == null ? null : KeyOf(record.DataRow, i);
                writer.RenderBeginTag("tr");
                foreach (var column in grid.Columns)
                {
                    string text = Text(record.Items[column.Key].Value);
                    if (editCells) InputCell(writer, "text", Field("c", key, column.Key), text);
                    else Cell(writer, "td", text);
                }
                if (delete) InputCell(writer, "checkbox", Field("d"), key);
                writer.RenderEndTag();
                foreach (var child in record.Children)
                {
                    writer.RenderBeginTag("tr");
                    writer.AddAttribute("colspan", width.ToString(CultureInfo.InvariantCulture));
                    writer.RenderBeginTag("td");
                    Render(writer, child);
                    writer.RenderEndTag();
                    writer.RenderEndTag();
                }
            }
            if (adding?.Alignment == AddNewRowAlignment.Bottom) RenderAddNewRow(writer, grid);
            RenderSummaries(writer, grid);
            writer.RenderEndTag();
            if (editing == null) return;
            writer.AddAttribute("type", "submit");
            writer.AddAttribute("name", Field("u"));
            writer.AddAttribute("value", "Update");
            writer.RenderBeginTag("input");
            writer.RenderEndTag();
        }

        void RenderAddNewRow(HtmlTextWriter writer, ContainerGrid grid)
        {
            writer.AddAttribute("class", "addNewRow");
            writer.RenderBeginTag("tr");
            foreach (var column in grid.Columns) InputCell(writer, "text", Field("a", column.Key), "");
            writer.RenderEndTag();
        }

        // The n-th summary of every column on the n-th summary row, each with its column's format.
        void RenderSummaries(HtmlTextWriter writer, ContainerGrid grid)
        {
            var summaryRow = grid.Band.Behaviors.SummaryRow;
            if (summaryRow == null) return;
            var infos = grid.Columns.Select(c => summaryRow.ColumnSummaries[c.Key]).ToList();
            var formats = grid.Columns.Select(c =>
                summaryRow.ColumnSettings.LastOrDefault(s => s.ColumnKey == c.Key)?.FormatString ?? summaryRow.FormatString).ToList();
            int count = infos.Select(info => info?.Summaries.Count ?? 0).DefaultIfEmpty().Max();
            for (int n = 0; n < count; n++)
            {
                writer.AddAttribute("class", "summaryRow");
                writer.RenderBeginTag("tr");
                for (int i = 0; i < infos.Count; i++)
                {
                    if (infos[i] == null || n >= infos[i].Summaries.Count) { Cell(writer, "td", summaryRow.EmptyFooterText); continue; }
                    var summary = infos[i].Summaries[n];
                    object value = summary.SummaryType == SummaryType.Count ? grid.Rows.Count
                        : CalculateCustomSummary?.Invoke(this, new CustomSummaryEventArgs { Summary = summary });
                    Cell(writer, "td", string.Format(CultureInfo.InvariantCulture, formats[i], summary.Name, value));
                }
                writer.RenderEndTag();
            }
        }

        static void Cell(HtmlTextWriter writer, string tag, string text)
        {
            writer.RenderBeginTag(tag);
            writer.WriteEncodedText(text ?? "");
            writer.RenderEndTag();
        }

        static void InputCell(HtmlTextWriter writer, string type, string name, string value)
        {
            writer.RenderBeginTag("td");
            writer.AddAttribute("type", type);
            writer.AddAttribute("name", name);
            writer.AddAttribute("value", value);
            writer.RenderBeginTag("input");
            writer.RenderEndTag();
            writer.RenderEndTag();
        }
    }
}
