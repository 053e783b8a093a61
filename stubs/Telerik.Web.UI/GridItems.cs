// Stands in for the Telerik.Web.UI RadGrid rows (GridItem and its kinds): table rows that are naming containers, so
// FindControl finds the controls of their templates, and that hand their button commands to the grid.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>
    /// This has fewer kinds than Telerik's GridItemType, which also has kinds such as EditItem,
    /// SelectedItem, GroupHeader and FilteringItem.
    /// </summary>
    public enum GridItemType { Item, AlternatingItem, Header, Footer, EditFormItem, CommandItem, Pager, NoRecordsItem, NestedView }

    /// <summary>
    /// Telerik's GridItem also has Selected and Expanded properties, and this stub has neither.
    /// </summary>
    public class GridItem : TableRow, INamingContainer, IDataItemContainer
    {
        private readonly GridTableView _owner;
        private readonly GridItemType _itemType;
        private readonly int _itemIndex;

        internal GridItem(GridTableView owner, GridItemType itemType, int itemIndex)
        {
            _owner = owner;
            _itemType = itemType;
            _itemIndex = itemIndex;
            EnableViewState = false;
            Display = true;
        }

        public GridTableView OwnerTableView { get { return _owner; } }
        public GridItemType ItemType { get { return _itemType; } }
        public int ItemIndex { get { return _itemIndex; } }
        public object DataItem { get; set; }

        // False hides the row in the page (it is still rendered).
        public bool Display { get; set; }

        public virtual bool IsInEditMode { get { return false; } }

        public virtual bool Edit
        {
            get { return _owner.EditIndexes.Contains(_itemIndex); }
            set
            {
                if (value) _owner.EditIndexes.Add(_itemIndex);
                else _owner.EditIndexes.Remove(_itemIndex);
            }
        }

        int IDataItemContainer.DataItemIndex { get { return _itemIndex; } }
        int IDataItemContainer.DisplayIndex { get { return _itemIndex; } }

        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            var command = args as CommandEventArgs;
            if (command == null || args is GridCommandEventArgs) return false;
            RaiseBubbleEvent(this, new GridCommandEventArgs(this, source, command));
            return true;
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            if (!Display) Style["display"] = "none";
            base.AddAttributesToRender(writer);
        }
    }

    public class GridEditableItem : GridItem
    {
        internal readonly Dictionary<string, TableCell> ColumnCells = new Dictionary<string, TableCell>(StringComparer.OrdinalIgnoreCase);

        internal GridEditableItem(GridTableView owner, GridItemType itemType, int itemIndex) : base(owner, itemType, itemIndex) { }

        // The cell of the column with this UniqueName.
        public TableCell this[string columnUniqueName]
        {
            get
            {
                TableCell cell;
                if (!ColumnCells.TryGetValue(columnUniqueName, out cell))
                    throw new InvalidOperationException("Cannot find a cell bound to column name '" + columnUniqueName + "'");
                return cell;
            }
        }

        public object GetDataKeyValue(string keyName)
        {
            return OwnerTableView.DataKeyValues[ItemIndex][keyName];
        }

        // Puts the edited values (column editors, two-way bound templates) into newValues, by field name.
        public virtual void ExtractValues(IDictionary newValues)
        {
            foreach (GridColumn column in OwnerTableView.RenderColumns)
            {
                TableCell cell;
                if (column.HasEditor && ColumnCells.TryGetValue(column.UniqueName, out cell)) column.ExtractValues(newValues, cell, this);
            }
        }
    }

    public class GridDataItem : GridEditableItem
    {
        internal GridDataItem(GridTableView owner, GridItemType itemType, int itemIndex) : base(owner, itemType, itemIndex) { }

        public override bool IsInEditMode { get { return Edit; } }

        public string OwnerGridID { get { return OwnerTableView.OwnerGrid.ClientID; } }
    }

    // The row for a new record when the table edits in place.
    public class GridDataInsertItem : GridDataItem
    {
        internal GridDataInsertItem(GridTableView owner) : base(owner, GridItemType.Item, -1) { }

        public override bool IsInEditMode { get { return true; } }

        public override bool Edit
        {
            get { return OwnerTableView.IsItemInserted; }
            set { if (!value) OwnerTableView.IsItemInserted = false; }
        }
    }

    public class GridEditFormItem : GridEditableItem
    {
        internal GridEditFormItem(GridTableView owner, int itemIndex) : base(owner, GridItemType.EditFormItem, itemIndex) { }

        public override bool IsInEditMode { get { return true; } }

        public override void ExtractValues(IDictionary newValues)
        {
            base.ExtractValues(newValues);
            var bindable = OwnerTableView.EditFormSettings.FormTemplate as IBindableTemplate;
            if (bindable != null && OwnerTableView.EditFormSettings.EditFormType == GridEditFormType.Template)
                foreach (DictionaryEntry entry in bindable.ExtractValues(this)) newValues[entry.Key] = entry.Value;
        }
    }

    public class GridEditFormInsertItem : GridEditFormItem
    {
        internal GridEditFormInsertItem(GridTableView owner) : base(owner, -1) { }

        public override bool Edit
        {
            get { return OwnerTableView.IsItemInserted; }
            set { if (!value) OwnerTableView.IsItemInserted = false; }
        }
    }

    public class GridHeaderItem : GridItem
    {
        internal GridHeaderItem(GridTableView owner) : base(owner, GridItemType.Header, -1) { }
    }

    public class GridCommandItem : GridItem
    {
        internal GridCommandItem(GridTableView owner) : base(owner, GridItemType.CommandItem, -1) { }
    }

    public class GridPagerItem : GridItem
    {
        internal GridPagerItem(GridTableView owner) : base(owner, GridItemType.Pager, -1) { }
    }

    public class GridNoRecordsItem : GridItem
    {
        internal GridNoRecordsItem(GridTableView owner) : base(owner, GridItemType.NoRecordsItem, -1) { }
    }

    // The row under an expanded item that holds its detail table.
    public class GridNestedViewItem : GridItem
    {
        internal GridNestedViewItem(GridTableView owner, int itemIndex) : base(owner, GridItemType.NestedView, itemIndex) { }
    }

    public class GridDataItemCollection : Collection<GridDataItem> { }

    // The data keys of a table's items, by item index.
    public class GridDataKeyArray : Collection<Hashtable> { }
}
