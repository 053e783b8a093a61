// Stands in for the Telerik.Web.UI RadGrid event arguments and their handlers.
using System;
using System.Collections.Generic;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public delegate void GridNeedDataSourceEventHandler(object sender, GridNeedDataSourceEventArgs e);
    public delegate void GridItemEventHandler(object sender, GridItemEventArgs e);
    public delegate void GridCommandEventHandler(object sender, GridCommandEventArgs e);
    public delegate void GridInsertedEventHandler(object sender, GridInsertedEventArgs e);
    public delegate void GridUpdatedEventHandler(object sender, GridUpdatedEventArgs e);
    public delegate void GridDetailTableDataBindEventHandler(object sender, GridDetailTableDataBindEventArgs e);
    public delegate void GridDragDropEventHandler(object sender, GridDragDropEventArgs e);

    /// <summary>
    /// This is empty in the stub, unlike Telerik, whose NeedDataSource arguments also carry
    /// RebindReason and IsFromDetailTable.
    /// </summary>
    public class GridNeedDataSourceEventArgs : EventArgs { }

    public class GridItemEventArgs : EventArgs
    {
        public GridItemEventArgs(GridItem item) : this(item, null) { }

        public GridItemEventArgs(GridItem item, object eventInfo)
        {
            Item = item;
            EventInfo = eventInfo;
        }

        public GridItem Item { get; private set; }
        public object EventInfo { get; private set; }
    }

    public class GridCommandEventArgs : CommandEventArgs
    {
        public GridCommandEventArgs(GridItem item, object commandSource, CommandEventArgs originalArgs) : base(originalArgs)
        {
            Item = item;
            CommandSource = commandSource;
        }

        public GridItem Item { get; private set; }
        public object CommandSource { get; private set; }
        public bool Canceled { get; set; }
    }

    /// <summary>
    /// Telerik's inserted and updated arguments also carry Exception, ExceptionHandled and
    /// AffectedRows. This stub gives only the item and the keep-in-mode flag.
    /// </summary>
    public class GridInsertedEventArgs : EventArgs
    {
        internal GridInsertedEventArgs(GridEditableItem item) { Item = item; }

        public GridEditableItem Item { get; private set; }
        public bool KeepInInsertMode { get; set; }
    }

    public class GridUpdatedEventArgs : EventArgs
    {
        internal GridUpdatedEventArgs(GridEditableItem item) { Item = item; }

        public GridEditableItem Item { get; private set; }
        public bool KeepInEditMode { get; set; }
    }

    public class GridDetailTableDataBindEventArgs : EventArgs
    {
        internal GridDetailTableDataBindEventArgs(GridTableView detailTableView) { DetailTableView = detailTableView; }

        public GridTableView DetailTableView { get; private set; }
    }

    public class GridDragDropEventArgs : EventArgs
    {
        internal GridDragDropEventArgs(IList<GridDataItem> draggedItems, GridDataItem destDataItem, string htmlElement)
        {
            DraggedItems = draggedItems;
            DestDataItem = destDataItem;
            HtmlElement = htmlElement;
        }

        public IList<GridDataItem> DraggedItems { get; private set; }
        public GridDataItem DestDataItem { get; private set; }
        public string HtmlElement { get; private set; }
    }

    // The ItemEvent info raised when the pager of a table is made.
    public class GridInitializePagerItem
    {
        internal GridInitializePagerItem(GridPagingManager pagingManager) { PagingManager = pagingManager; }

        public GridPagingManager PagingManager { get; private set; }
    }

    public class GridPagingManager
    {
        internal GridPagingManager(int dataSourceCount) { DataSourceCount = dataSourceCount; }

        // Rows after filtering, over all pages.
        public int DataSourceCount { get; private set; }
    }
}
