// Stands in for Telerik.Web.UI.RadGrid: a data grid rendered as a plain HTML table. It asks for its data through
// NeedDataSource (or a data source control named by DataSourceID), rebuilds its rows on every postback so that the
// buttons in them raise ItemCommand, EditCommand, UpdateCommand, InsertCommand and DeleteCommand, and keeps edit,
// insert, page, sort, expand and filter state (and columns added in code) in view state.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public class GridExportSettings
    {
        public bool IgnorePaging { get; set; }
        public bool ExportOnlyData { get; set; }
        public string FileName { get; set; }
    }

    public class GridGroupingSettings
    {
        public GridGroupingSettings() { CaseSensitive = true; }

        public bool CaseSensitive { get; set; }
    }

    public class GridClientSettings
    {
        public bool AllowRowsDragDrop { get; set; }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadGrid : WebControl, INamingContainer, IPostBackEventHandler
    {
        private readonly GridTableView _master;
        private readonly GridExportSettings _exportSettings = new GridExportSettings();
        private readonly GridGroupingSettings _groupingSettings = new GridGroupingSettings();
        private readonly GridClientSettings _clientSettings = new GridClientSettings();
        private Table _table;
        private bool _bound;

        public RadGrid() : base(HtmlTextWriterTag.Div)
        {
            _master = new GridTableView(this);
            AutoGenerateColumns = true;
            PageSize = 10;
        }

        public event GridNeedDataSourceEventHandler NeedDataSource;
        public event GridItemEventHandler ItemCreated;
        public event GridItemEventHandler ItemDataBound;
        public event GridItemEventHandler ItemEvent;
        public event GridCommandEventHandler ItemCommand;
        public event GridCommandEventHandler EditCommand;
        public event GridCommandEventHandler UpdateCommand;
        public event GridCommandEventHandler InsertCommand;
        public event GridCommandEventHandler DeleteCommand;
        public event GridInsertedEventHandler ItemInserted;
        public event GridUpdatedEventHandler ItemUpdated;
        public event GridDetailTableDataBindEventHandler DetailTableDataBind;
        public event GridDragDropEventHandler RowDrop;

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridTableView MasterTableView { get { return _master; } }

        public GridColumnCollection Columns { get { return _master.Columns; } }

        public GridDataItemCollection Items { get { return _master.Items; } }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridExportSettings ExportSettings { get { return _exportSettings; } }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridGroupingSettings GroupingSettings { get { return _groupingSettings; } }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridClientSettings ClientSettings { get { return _clientSettings; } }

        public object DataSource { get; set; }
        public string DataSourceID { get; set; }
        public string DataMember { get; set; }
        public bool AutoGenerateColumns { get; set; }
        public bool AllowPaging { get; set; }
        public int PageSize { get; set; }
        public bool AllowSorting { get; set; }

        internal void RaiseItemCreated(GridItem item) { ItemCreated?.Invoke(this, new GridItemEventArgs(item)); }
        internal void RaiseItemDataBound(GridItem item) { ItemDataBound?.Invoke(this, new GridItemEventArgs(item)); }
        internal void RaiseItemEvent(GridItem item, object eventInfo) { ItemEvent?.Invoke(this, new GridItemEventArgs(item, eventInfo)); }
        internal void RaiseDetailTableDataBind(GridTableView view) { DetailTableDataBind?.Invoke(this, new GridDetailTableDataBindEventArgs(view)); }

        // ---- binding --------------------------------------------------------------------------------------------

        private DataSourceView FindDataSourceView()
        {
            Control found = null;
            for (Control container = NamingContainer; container != null && found == null; container = container.NamingContainer)
                found = container.FindControl(DataSourceID);
            var source = found as IDataSource;
            if (source == null) throw new InvalidOperationException("DataSourceID '" + DataSourceID + "' of '" + ID + "' names no data source control.");
            return source.GetView(DataMember ?? "");
        }

        private void BuildFrom(object data)
        {
            int index = 0;
            if (_table != null)
            {
                index = Controls.IndexOf(_table);
                Controls.Remove(_table);
            }
            _table = _master.Build(this, Math.Max(index, 0), "T", data);
            _bound = true;
        }

        private void Bind(bool askForData)
        {
            if (!string.IsNullOrEmpty(DataSourceID))
            {
                FindDataSourceView().Select(DataSourceSelectArguments.Empty, data => BuildFrom(data));
                return;
            }
            if (askForData || DataSource == null) NeedDataSource?.Invoke(this, new GridNeedDataSourceEventArgs());
            BuildFrom(DataSource);
        }

        public override void DataBind()
        {
            OnDataBinding(EventArgs.Empty);
            Bind(false);
        }

        // Asks for the data again (NeedDataSource) and rebuilds the rows.
        public void Rebind()
        {
            Bind(true);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (Page != null && Page.IsPostBack && !_bound) Bind(true);
        }

        protected override void OnPreRender(EventArgs e)
        {
            if (!_bound) Bind(true);
            if (_clientSettings.AllowRowsDragDrop)
            {
                Attributes["data-rg-uid"] = UniqueID;
                Page.ClientScript.GetPostBackEventReference(this, "");
            }
            base.OnPreRender(e);
        }

        // ---- commands -------------------------------------------------------------------------------------------

        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            var e = args as GridCommandEventArgs;
            if (e == null) return false;
            HandleCommand(e);
            return true;
        }

        private static IOrderedDictionary Copy(IDictionary values)
        {
            var copy = new OrderedDictionary();
            if (values != null) foreach (DictionaryEntry entry in values) copy[entry.Key] = entry.Value;
            return copy;
        }

        private void HandleCommand(GridCommandEventArgs e)
        {
            ItemCommand?.Invoke(this, e);
            if (e.Canceled) return;
            GridTableView view = e.Item.OwnerTableView;
            var editable = e.Item as GridEditableItem;
            switch (e.CommandName)
            {
                case "Edit":
                    EditCommand?.Invoke(this, e);
                    if (e.Canceled) return;
                    e.Item.Edit = true;
                    Rebind();
                    break;
                case "Update":
                case "UpdateEdited":
                    UpdateCommand?.Invoke(this, e);
                    if (e.Canceled || editable == null) return;
                    if (!string.IsNullOrEmpty(DataSourceID))
                    {
                        var values = new OrderedDictionary();
                        editable.ExtractValues(values);
                        // Here and in the insert below, the callback returns false, so ASP.NET
                        // rethrows an exception from the data source instead of handing it to
                        // ItemUpdated or ItemInserted. Telerik's event args for those events carry
                        // Exception and ExceptionHandled.
                        FindDataSourceView().Update(Copy(view.DataKeyValues[editable.ItemIndex]), values, new OrderedDictionary(), (affected, ex) =>
                        {
                            var updated = new GridUpdatedEventArgs(editable);
                            ItemUpdated?.Invoke(this, updated);
                            if (!updated.KeepInEditMode) editable.Edit = false;
                            return false;
                        });
                    }
                    else
                        e.Item.Edit = false;
                    Rebind();
                    break;
                case "PerformInsert":
                    InsertCommand?.Invoke(this, e);
                    if (e.Canceled || editable == null) return;
                    if (!string.IsNullOrEmpty(DataSourceID))
                    {
                        var values = new OrderedDictionary();
                        editable.ExtractValues(values);
                        FindDataSourceView().Insert(values, (affected, ex) =>
                        {
                            var inserted = new GridInsertedEventArgs(editable);
                            ItemInserted?.Invoke(this, inserted);
                            if (!inserted.KeepInInsertMode) view.IsItemInserted = false;
                            return false;
                        });
                    }
                    else
                        view.IsItemInserted = false;
                    Rebind();
                    break;
                case "InitInsert":
                    view.IsItemInserted = true;
                    Rebind();
                    break;
                case "Cancel":
                    e.Item.Edit = false;
                    if (e.Item is GridEditFormInsertItem || e.Item is GridDataInsertItem) view.IsItemInserted = false;
                    Rebind();
                    break;
                case "Delete":
                    DeleteCommand?.Invoke(this, e);
                    if (e.Canceled) return;
                    if (!string.IsNullOrEmpty(DataSourceID) && editable != null)
                        FindDataSourceView().Delete(Copy(view.DataKeyValues[editable.ItemIndex]), new OrderedDictionary(), (affected, ex) => false);
                    Rebind();
                    break;
                case "Page":
                    // This stub accepts only a number, used directly as CurrentPageIndex, so a
                    // word such as Next makes int.Parse throw, whereas Telerik also accepts First,
                    // Prev, Next and Last.
                    view.CurrentPageIndex = int.Parse(Convert.ToString(e.CommandArgument), CultureInfo.InvariantCulture);
                    view.EditIndexes.Clear();
                    Rebind();
                    break;
                case "Sort":
                    string field = Convert.ToString(e.CommandArgument);
                    // This stub only toggles between ASC and DESC, whereas Telerik, with its
                    // default natural sort, cycles ascending, descending, then unsorted.
                    view.SortExpression = view.SortExpression == field + " ASC" ? field + " DESC" : field + " ASC";
                    Rebind();
                    break;
                case "ExpandCollapse":
                    if (!view.ExpandedIndexes.Remove(e.Item.ItemIndex)) view.ExpandedIndexes.Add(e.Item.ItemIndex);
                    Rebind();
                    break;
            }
        }

        // Row drag and drop (web-controls.js posts "RowDrop:<dragged index>:<target index>").
        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            string[] parts = (eventArgument ?? "").Split(':');
            if (parts.Length != 3 || parts[0] != "RowDrop" || RowDrop == null) return;
            int from, to;
            if (!int.TryParse(parts[1], out from) || !int.TryParse(parts[2], out to)) return;
            if (from < 0 || from >= Items.Count) return;
            GridDataItem dest = to >= 0 && to < Items.Count ? Items[to] : null;
            // This stub passes only the one row at the dragged index as the dragged items, whereas
            // Telerik passes every selected row being dragged.
            RowDrop(this, new GridDragDropEventArgs(new List<GridDataItem> { Items[from] }, dest, ""));
        }

        // ---- state ----------------------------------------------------------------------------------------------

        protected override void TrackViewState()
        {
            base.TrackViewState();
            _master.Columns.Tracking = true;
        }

        protected override object SaveViewState()
        {
            var added = new List<object>();
            foreach (GridColumn column in _master.Columns)
                if (column.AddedInCode) added.Add(new object[] { column.GetType().FullName, column.State });
            var edit = new int[_master.EditIndexes.Count];
            _master.EditIndexes.CopyTo(edit);
            var expanded = new int[_master.ExpandedIndexes.Count];
            _master.ExpandedIndexes.CopyTo(expanded);
            return new object[]
            {
                base.SaveViewState(), edit, expanded, _master.IsItemInserted, _master.CurrentPageIndex,
                _master.SortExpression, _master.FilterExpression, added.ToArray(), _master.DataKeyNames
            };
        }

        protected override void LoadViewState(object savedState)
        {
            var state = savedState as object[];
            if (state == null || state.Length != 9) { base.LoadViewState(savedState); return; }
            base.LoadViewState(state[0]);
            foreach (int i in (int[])state[1]) _master.EditIndexes.Add(i);
            foreach (int i in (int[])state[2]) _master.ExpandedIndexes.Add(i);
            _master.IsItemInserted = (bool)state[3];
            _master.CurrentPageIndex = (int)state[4];
            _master.SortExpression = (string)state[5];
            _master.FilterExpression = (string)state[6];
            _master.DataKeyNames = (string[])state[8];
            foreach (object[] saved in (object[])state[7])
            {
                var column = (GridColumn)Activator.CreateInstance(typeof(GridColumn).Assembly.GetType((string)saved[0], true));
                foreach (DictionaryEntry entry in (Hashtable)saved[1]) column.State[entry.Key] = entry.Value;
                _master.Columns.Add(column);
            }
        }
    }
}
