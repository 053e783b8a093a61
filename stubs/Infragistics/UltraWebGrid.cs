// Stands in for Infragistics.WebUI.UltraWebGrid: a read-only data grid rendered as a plain HTML table, with paging and
// a double-click on a row posting back. Its rows (values and the texts set in InitializeRow) are kept in view state.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Infragistics.WebUI.UltraWebGrid
{
    public enum ScrollBar { NotSet, Auto, Always, Hidden }

    public enum AllowSorting { NotSet, No, Yes, OnClient }

    public delegate void InitializeRowEventHandler(object sender, RowEventArgs e);
    public delegate void ClickEventHandler(object sender, ClickEventArgs e);
    public delegate void PageIndexChangedEventHandler(object sender, PageEventArgs e);

    public class RowEventArgs : EventArgs
    {
        internal RowEventArgs(UltraGridRow row, object data) { Row = row; Data = data; }

        public UltraGridRow Row { get; private set; }

        // The data item the row was made from (a DataRowView for DataTable, DataView or DataSet data).
        public object Data { get; private set; }
    }

    public class ClickEventArgs : EventArgs
    {
        internal ClickEventArgs(UltraGridRow row) { Row = row; }

        public UltraGridRow Row { get; private set; }
    }

    public class PageEventArgs : EventArgs
    {
        internal PageEventArgs(int newPageIndex) { NewPageIndex = newPageIndex; }

        public int NewPageIndex { get; private set; }
    }

    public class UltraGridColumn
    {
        public UltraGridColumn() { }

        public UltraGridColumn(string key, string headerText)
        {
            Key = key;
            HeaderText = headerText;
        }

        public string Key { get; set; }
        public string BaseColumnName { get; set; }
        public string HeaderText { get; set; }
        public bool Hidden { get; set; }
        public Unit Width { get; set; }

        internal bool Generated;
        internal ColumnsCollection Owner;

        public int Index { get { return Owner == null ? -1 : Owner.IndexOf(this); } }

        internal string Field { get { return string.IsNullOrEmpty(BaseColumnName) ? Key : BaseColumnName; } }
    }

    public class ColumnsCollection : Collection<UltraGridColumn>
    {
        protected override void InsertItem(int index, UltraGridColumn item)
        {
            item.Owner = this;
            base.InsertItem(index, item);
        }

        // Adds a column and gives its index.
        public int Add(string key, string headerText)
        {
            Add(new UltraGridColumn(key, headerText));
            return Count - 1;
        }

        // The column with this key, or null.
        public UltraGridColumn FromKey(string key)
        {
            foreach (UltraGridColumn column in this)
                if (string.Equals(column.Key, key, StringComparison.OrdinalIgnoreCase)) return column;
            return null;
        }
    }

    public class UltraGridBand
    {
        internal UltraGridBand(UltraWebGrid grid) { Grid = grid; }

        public UltraWebGrid Grid { get; private set; }
    }

    public class UltraGridCell
    {
        private string _text;

        internal UltraGridCell(UltraGridColumn column, UltraGridBand band, object value)
        {
            Column = column;
            Band = band;
            Value = value;
        }

        public UltraGridColumn Column { get; private set; }
        public UltraGridBand Band { get; private set; }
        public object Value { get; set; }

        // The cell's HTML; by default the value as text.
        public string Text
        {
            get { return _text ?? (Value == null || Value is DBNull ? "" : HttpUtility.HtmlEncode(Convert.ToString(Value, CultureInfo.CurrentCulture))); }
            set { _text = value; }
        }

        public string Title { get; set; }

        internal string SetText { get { return _text; } }
    }

    public class CellsCollection : Collection<UltraGridCell>
    {
        public UltraGridCell FromKey(string key)
        {
            foreach (UltraGridCell cell in this)
                if (cell.Column != null && string.Equals(cell.Column.Key, key, StringComparison.OrdinalIgnoreCase)) return cell;
            return null;
        }
    }

    public class UltraGridRow
    {
        private readonly CellsCollection _cells = new CellsCollection();

        public CellsCollection Cells { get { return _cells; } }
    }

    public class RowsCollection : Collection<UltraGridRow> { }

    public class PagerSettings
    {
        public PagerSettings() { PageSize = 20; }

        public bool AllowPaging { get; set; }
        public int PageSize { get; set; }
        internal int CurrentPageIndex;
    }

    public class UltraGridLayout
    {
        private readonly PagerSettings _pager = new PagerSettings();

        public UltraGridLayout() { AutoGenerateColumns = true; }

        public bool AutoGenerateColumns { get; set; }
        public ScrollBar ScrollBar { get; set; }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public PagerSettings Pager { get { return _pager; } }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class UltraWebGrid : WebControl, IPostBackEventHandler
    {
        private readonly ColumnsCollection _columns = new ColumnsCollection();
        private readonly RowsCollection _rows = new RowsCollection();
        private readonly UltraGridLayout _layout = new UltraGridLayout();
        private readonly UltraGridBand _band;

        public UltraWebGrid() : base(HtmlTextWriterTag.Div) { _band = new UltraGridBand(this); }

        public event InitializeRowEventHandler InitializeRow;
        public event ClickEventHandler DblClick;
        public event PageIndexChangedEventHandler PageIndexChanged;

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ColumnsCollection Columns { get { return _columns; } }

        public RowsCollection Rows { get { return _rows; } }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public UltraGridLayout DisplayLayout { get { return _layout; } }

        public object DataSource { get; set; }

        // Removes the rows and the columns made from the data.
        public void Clear()
        {
            _rows.Clear();
            for (int i = _columns.Count - 1; i >= 0; i--)
                if (_columns[i].Generated) _columns.RemoveAt(i);
        }

        private static IEnumerable Resolve(object dataSource)
        {
            if (dataSource == null) return new object[0];
            var set = dataSource as DataSet;
            // Only the first table of a DataSet is bound, as one flat band. Infragistics' grid can
            // also show tables linked by the DataSet's relations as child bands, which this stub
            // does not do.
            if (set != null) return set.Tables.Count == 0 ? new object[0] : (IEnumerable)set.Tables[0].DefaultView;
            var table = dataSource as DataTable;
            if (table != null) return table.DefaultView;
            var source = dataSource as IListSource;
            if (source != null) return source.GetList();
            return dataSource as IEnumerable ?? new object[] { dataSource };
        }

        private void AddGenerated(string field)
        {
            if (_columns.FromKey(field) != null) return;
            _columns.Add(new UltraGridColumn(field, field) { BaseColumnName = field, Generated = true });
        }

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            IEnumerable data = Resolve(DataSource);
            var items = new List<object>();
            foreach (object item in data) items.Add(item);
            if (_layout.AutoGenerateColumns)
            {
                var view = data as DataView;
                if (view != null)
                    foreach (DataColumn c in view.Table.Columns) AddGenerated(c.ColumnName);
                else if (items.Count > 0)
                    foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(items[0])) AddGenerated(p.Name);
            }
            _rows.Clear();
            foreach (object item in items)
            {
                var row = new UltraGridRow();
                foreach (UltraGridColumn column in _columns)
                {
                    object value = null;
                    if (!string.IsNullOrEmpty(column.Field))
                    {
                        PropertyDescriptor p = TypeDescriptor.GetProperties(item).Find(column.Field, true);
                        if (p != null) value = p.GetValue(item);
                    }
                    row.Cells.Add(new UltraGridCell(column, _band, value));
                }
                _rows.Add(row);
                InitializeRow?.Invoke(this, new RowEventArgs(row, item));
            }
            int pageCount = PageCount;
            if (_layout.Pager.CurrentPageIndex >= pageCount) _layout.Pager.CurrentPageIndex = Math.Max(0, pageCount - 1);
        }

        private int PageCount
        {
            get
            {
                if (!_layout.Pager.AllowPaging || _layout.Pager.PageSize <= 0) return 1;
                return Math.Max(1, (_rows.Count + _layout.Pager.PageSize - 1) / _layout.Pager.PageSize);
            }
        }

        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            string[] parts = (eventArgument ?? "").Split(':');
            int n;
            if (parts.Length != 2 || !int.TryParse(parts[1], out n)) return;
            if (parts[0] == "DblClick" && n >= 0 && n < _rows.Count)
                DblClick?.Invoke(this, new ClickEventArgs(_rows[n]));
            else if (parts[0] == "Page" && n >= 0)
            {
                _layout.Pager.CurrentPageIndex = n;
                PageIndexChanged?.Invoke(this, new PageEventArgs(n));
            }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Page != null) Page.ClientScript.GetPostBackEventReference(this, "");
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            if (_layout.ScrollBar == ScrollBar.Hidden) writer.AddStyleAttribute(HtmlTextWriterStyle.Overflow, "hidden");
            else if (_layout.ScrollBar == ScrollBar.Auto) writer.AddStyleAttribute(HtmlTextWriterStyle.Overflow, "auto");
            else if (_layout.ScrollBar == ScrollBar.Always) writer.AddStyleAttribute(HtmlTextWriterStyle.Overflow, "scroll");
            base.AddAttributesToRender(writer);
        }

        private string PostBack(string argument)
        {
            return "__doPostBack('" + UniqueID + "','" + argument + "')";
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "0");
            writer.RenderBeginTag(HtmlTextWriterTag.Table);
            writer.RenderBeginTag(HtmlTextWriterTag.Tr);
            foreach (UltraGridColumn column in _columns)
            {
                if (column.Hidden) continue;
                if (!column.Width.IsEmpty) writer.AddStyleAttribute(HtmlTextWriterStyle.Width, column.Width.ToString(CultureInfo.InvariantCulture));
                writer.RenderBeginTag(HtmlTextWriterTag.Th);
                writer.WriteEncodedText(column.HeaderText ?? column.Key ?? "");
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
            int first = 0, last = _rows.Count;
            if (_layout.Pager.AllowPaging && _layout.Pager.PageSize > 0)
            {
                first = _layout.Pager.CurrentPageIndex * _layout.Pager.PageSize;
                last = Math.Min(_rows.Count, first + _layout.Pager.PageSize);
            }
            for (int r = first; r < last; r++)
            {
                writer.AddAttribute("ondblclick", PostBack("DblClick:" + r));
                writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                UltraGridRow row = _rows[r];
                for (int c = 0; c < row.Cells.Count && c < _columns.Count; c++)
                {
                    if (_columns[c].Hidden) continue;
                    if (!string.IsNullOrEmpty(row.Cells[c].Title)) writer.AddAttribute(HtmlTextWriterAttribute.Title, row.Cells[c].Title);
                    writer.RenderBeginTag(HtmlTextWriterTag.Td);
                    writer.Write(row.Cells[c].Text);
                    writer.RenderEndTag();
                }
                writer.RenderEndTag();
            }
            int pageCount = PageCount;
            if (pageCount > 1)
            {
                writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                writer.AddAttribute(HtmlTextWriterAttribute.Colspan, Math.Max(1, _columns.Count).ToString(CultureInfo.InvariantCulture));
                writer.RenderBeginTag(HtmlTextWriterTag.Td);
                for (int p = 0; p < pageCount; p++)
                {
                    if (p > 0) writer.Write(" ");
                    if (p == _layout.Pager.CurrentPageIndex) { writer.Write(p + 1); continue; }
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, "javascript:" + PostBack("Page:" + p));
                    writer.RenderBeginTag(HtmlTextWriterTag.A);
                    writer.Write(p + 1);
                    writer.RenderEndTag();
                }
                writer.RenderEndTag();
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
        }

        // Columns made from the data, the page shown and the rows (values, texts, titles) are kept between requests.
        protected override object SaveViewState()
        {
            var columns = new List<object>();
            foreach (UltraGridColumn c in _columns)
                columns.Add(new object[] { c.Key, c.BaseColumnName, c.HeaderText, c.Hidden, c.Width.ToString(CultureInfo.InvariantCulture), c.Generated });
            var rows = new List<object>();
            foreach (UltraGridRow row in _rows)
            {
                var cells = new object[row.Cells.Count * 3];
                for (int i = 0; i < row.Cells.Count; i++)
                {
                    cells[3 * i] = row.Cells[i].Value;
                    cells[3 * i + 1] = row.Cells[i].SetText;
                    cells[3 * i + 2] = row.Cells[i].Title;
                }
                rows.Add(cells);
            }
            return new object[] { base.SaveViewState(), columns.ToArray(), rows.ToArray(), _layout.Pager.CurrentPageIndex };
        }

        protected override void LoadViewState(object savedState)
        {
            var state = savedState as object[];
            if (state == null || state.Length != 4) { base.LoadViewState(savedState); return; }
            base.LoadViewState(state[0]);
            _columns.Clear();
            foreach (object[] c in (object[])state[1])
                _columns.Add(new UltraGridColumn((string)c[0], (string)c[2])
                {
                    BaseColumnName = (string)c[1],
                    Hidden = (bool)c[3],
                    Width = Unit.Parse((string)c[4], CultureInfo.InvariantCulture),
                    Generated = (bool)c[5]
                });
            _rows.Clear();
            foreach (object[] cells in (object[])state[2])
            {
                var row = new UltraGridRow();
                for (int i = 0; i * 3 + 2 < cells.Length; i++)
                {
                    var cell = new UltraGridCell(i < _columns.Count ? _columns[i] : null, _band, cells[3 * i]);
                    if (cells[3 * i + 1] != null) cell.Text = (string)cells[3 * i + 1];
                    cell.Title = (string)cells[3 * i + 2];
                    row.Cells.Add(cell);
                }
                _rows.Add(row);
            }
            _layout.Pager.CurrentPageIndex = (int)state[3];
        }
    }
}
