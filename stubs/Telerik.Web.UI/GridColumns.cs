// Stands in for the Telerik.Web.UI RadGrid columns (GridBoundColumn, GridTemplateColumn, GridEditCommandColumn,
// GridButtonColumn, GridHyperLinkColumn) and the enums their settings take.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public enum GridButtonColumnType { LinkButton, PushButton, ImageButton }

    public enum GridHeaderButtonType { None, LinkButton, PushButton, TextButton }

    /// <summary>
    /// This stub has only five filter functions, while Telerik's GridKnownFunction also has others
    /// such as EndsWith, GreaterThan, Between, IsNull and Custom.
    /// </summary>
    public enum GridKnownFunction { NoFilter, Contains, StartsWith, EqualTo, NotEqualTo }

    public abstract class GridColumn
    {
        // Settings are kept by name so that a column added in code can be saved in the grid's view state.
        internal readonly Hashtable State = new Hashtable();

        protected T Get<T>(string key, T defaultValue)
        {
            object o = State[key];
            return o == null ? defaultValue : (T)o;
        }

        protected void Set(string key, object value) { State[key] = value; }

        internal bool AddedInCode;

        public string UniqueName
        {
            get { return Get("UniqueName", DefaultUniqueName); }
            set { Set("UniqueName", value); }
        }

        protected virtual string DefaultUniqueName { get { return ""; } }

        public string HeaderText
        {
            get { return Get("HeaderText", ""); }
            set { Set("HeaderText", value); }
        }

        public bool Visible
        {
            get { return Get("Visible", true); }
            set { Set("Visible", value); }
        }

        public string SortExpression
        {
            get { return Get("SortExpression", DefaultSortExpression); }
            set { Set("SortExpression", value); }
        }

        protected virtual string DefaultSortExpression { get { return ""; } }

        public GridKnownFunction CurrentFilterFunction
        {
            get { return Get("CurrentFilterFunction", GridKnownFunction.NoFilter); }
            set { Set("CurrentFilterFunction", value); }
        }

        public string CurrentFilterValue
        {
            get { return Get("CurrentFilterValue", ""); }
            set { Set("CurrentFilterValue", value); }
        }

        // Whether the column gives an editor in an edit form or in-place edit row.
        internal virtual bool HasEditor { get { return false; } }

        // Fills a cell of an item when the item is created (controls only; data comes in DataBindCell).
        internal virtual void InitializeCell(TableCell cell, GridItem item, bool inEdit) { }

        // Puts the item's data into the cell, after the item's own DataBind.
        internal virtual void DataBindCell(TableCell cell, GridItem item, bool inEdit) { }

        internal virtual void ExtractValues(IDictionary values, TableCell cell, GridItem item) { }

        // The text an Excel export shows for a data item, or null when the column is not exported.
        internal virtual string ExportText(object dataItem) { return null; }

        protected static Control MakeButton(GridButtonColumnType type, string text, string commandName, string commandArgument)
        {
            IButtonControl button;
            // Only PushButton gets a Button, so ImageButton falls through to a LinkButton that
            // shows the text; Telerik renders an image button for that type instead.
            if (type == GridButtonColumnType.PushButton) button = new Button { UseSubmitBehavior = false };
            else button = new LinkButton();
            button.Text = text;
            button.CommandName = commandName;
            button.CommandArgument = commandArgument;
            button.CausesValidation = commandName == "Update" || commandName == "PerformInsert";
            return (Control)button;
        }
    }

    public class GridBoundColumn : GridColumn
    {
        public string DataField
        {
            get { return Get("DataField", ""); }
            set { Set("DataField", value); }
        }

        public string DataFormatString
        {
            get { return Get("DataFormatString", ""); }
            set { Set("DataFormatString", value); }
        }

        public bool ReadOnly
        {
            get { return Get("ReadOnly", false); }
            set { Set("ReadOnly", value); }
        }

        protected override string DefaultUniqueName { get { return DataField; } }
        protected override string DefaultSortExpression { get { return DataField; } }

        internal override bool HasEditor { get { return !ReadOnly; } }

        internal string FormatValue(object dataItem)
        {
            if (dataItem == null || DataField.Length == 0) return "";
            object value = DataBinder.Eval(dataItem, DataField);
            if (value == null || value is DBNull) return "";
            if (DataFormatString.Length > 0) return string.Format(CultureInfo.CurrentCulture, DataFormatString, value);
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        internal override void InitializeCell(TableCell cell, GridItem item, bool inEdit)
        {
            if (inEdit && !ReadOnly) cell.Controls.Add(new TextBox { ID = "TB_" + UniqueName });
        }

        internal override void DataBindCell(TableCell cell, GridItem item, bool inEdit)
        {
            string text = FormatValue(item.DataItem);
            if (inEdit && !ReadOnly)
            {
                if (cell.Controls.Count > 0 && cell.Controls[0] is TextBox) ((TextBox)cell.Controls[0]).Text = text;
            }
            else
                cell.Text = text.Length == 0 ? "&nbsp;" : text;
        }

        internal override void ExtractValues(IDictionary values, TableCell cell, GridItem item)
        {
            if (ReadOnly || cell == null || cell.Controls.Count == 0 || !(cell.Controls[0] is TextBox)) return;
            string text = ((TextBox)cell.Controls[0]).Text;
            values[DataField] = text.Length == 0 ? null : text;
        }

        internal override string ExportText(object dataItem) { return FormatValue(dataItem); }
    }

    public class GridTemplateColumn : GridColumn
    {
        public string DataField
        {
            get { return Get("DataField", ""); }
            set { Set("DataField", value); }
        }

        protected override string DefaultSortExpression { get { return DataField; } }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateContainer(typeof(GridItem))]
        public ITemplate ItemTemplate { get; set; }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateContainer(typeof(GridItem), BindingDirection.TwoWay)]
        public ITemplate EditItemTemplate { get; set; }

        internal override bool HasEditor { get { return EditItemTemplate != null; } }

        internal override void InitializeCell(TableCell cell, GridItem item, bool inEdit)
        {
            ITemplate template = inEdit && EditItemTemplate != null ? EditItemTemplate : ItemTemplate;
            if (template != null) template.InstantiateIn(cell);
        }

        internal override void ExtractValues(IDictionary values, TableCell cell, GridItem item)
        {
            var bindable = EditItemTemplate as IBindableTemplate;
            if (bindable == null) return;
            foreach (DictionaryEntry entry in bindable.ExtractValues(item)) values[entry.Key] = entry.Value;
        }

        internal override string ExportText(object dataItem)
        {
            if (DataField.Length == 0 || dataItem == null) return null;
            return Convert.ToString(DataBinder.Eval(dataItem, DataField), CultureInfo.CurrentCulture);
        }
    }

    public class GridEditCommandColumn : GridColumn
    {
        public GridButtonColumnType ButtonType
        {
            get { return Get("ButtonType", GridButtonColumnType.LinkButton); }
            set { Set("ButtonType", value); }
        }

        public GridHeaderButtonType HeaderButtonType
        {
            get { return Get("HeaderButtonType", GridHeaderButtonType.None); }
            set { Set("HeaderButtonType", value); }
        }

        public string EditText
        {
            get { return Get("EditText", "Edit"); }
            set { Set("EditText", value); }
        }

        public string UpdateText
        {
            get { return Get("UpdateText", "Update"); }
            set { Set("UpdateText", value); }
        }

        public string InsertText
        {
            get { return Get("InsertText", "Insert"); }
            set { Set("InsertText", value); }
        }

        public string CancelText
        {
            get { return Get("CancelText", "Cancel"); }
            set { Set("CancelText", value); }
        }

        protected override string DefaultUniqueName { get { return "EditCommandColumn"; } }

        internal override void InitializeCell(TableCell cell, GridItem item, bool inEdit)
        {
            if (!(item is GridDataItem)) return;
            if (!inEdit)
            {
                cell.Controls.Add(MakeButton(ButtonType, EditText, "Edit", ""));
                return;
            }
            bool insert = item is GridDataInsertItem;
            cell.Controls.Add(MakeButton(ButtonType, insert ? InsertText : UpdateText, insert ? "PerformInsert" : "Update", ""));
            cell.Controls.Add(new LiteralControl(" "));
            cell.Controls.Add(MakeButton(ButtonType, CancelText, "Cancel", ""));
        }
    }

    public class GridButtonColumn : GridColumn
    {
        public GridButtonColumnType ButtonType
        {
            get { return Get("ButtonType", GridButtonColumnType.LinkButton); }
            set { Set("ButtonType", value); }
        }

        public string CommandName
        {
            get { return Get("CommandName", ""); }
            set { Set("CommandName", value); }
        }

        public string CommandArgument
        {
            get { return Get("CommandArgument", ""); }
            set { Set("CommandArgument", value); }
        }

        public string Text
        {
            get { return Get("Text", ""); }
            set { Set("Text", value); }
        }

        public string ConfirmText
        {
            get { return Get("ConfirmText", ""); }
            set { Set("ConfirmText", value); }
        }

        protected override string DefaultUniqueName { get { return CommandName + "Column"; } }

        internal override void InitializeCell(TableCell cell, GridItem item, bool inEdit)
        {
            if (!(item is GridDataItem) || item is GridDataInsertItem) return;
            Control button = MakeButton(ButtonType, Text, CommandName, CommandArgument);
            if (ConfirmText.Length > 0)
                ((WebControl)button).Attributes["onclick"] = "if(!confirm('" + HttpUtility.JavaScriptStringEncode(ConfirmText) + "'))return false;";
            cell.Controls.Add(button);
        }
    }

    public class GridHyperLinkColumn : GridColumn
    {
        [TypeConverter(typeof(StringArrayConverter))]
        public string[] DataNavigateUrlFields
        {
            get { return Get<string[]>("DataNavigateUrlFields", new string[0]); }
            set { Set("DataNavigateUrlFields", value); }
        }

        public string DataNavigateUrlFormatString
        {
            get { return Get("DataNavigateUrlFormatString", ""); }
            set { Set("DataNavigateUrlFormatString", value); }
        }

        public string DataTextField
        {
            get { return Get("DataTextField", ""); }
            set { Set("DataTextField", value); }
        }

        public string DataTextFormatString
        {
            get { return Get("DataTextFormatString", ""); }
            set { Set("DataTextFormatString", value); }
        }

        public string Text
        {
            get { return Get("Text", ""); }
            set { Set("Text", value); }
        }

        public string NavigateUrl
        {
            get { return Get("NavigateUrl", ""); }
            set { Set("NavigateUrl", value); }
        }

        public string Target
        {
            get { return Get("Target", ""); }
            set { Set("Target", value); }
        }

        protected override string DefaultSortExpression { get { return DataTextField; } }

        internal override void InitializeCell(TableCell cell, GridItem item, bool inEdit)
        {
            if (item is GridDataItem && !(item is GridDataInsertItem)) cell.Controls.Add(new HyperLink { Target = Target });
        }

        private string LinkText(object dataItem)
        {
            if (DataTextField.Length == 0 || dataItem == null) return Text;
            object value = DataBinder.Eval(dataItem, DataTextField);
            return DataTextFormatString.Length > 0 ? string.Format(CultureInfo.CurrentCulture, DataTextFormatString, value) : Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        internal override void DataBindCell(TableCell cell, GridItem item, bool inEdit)
        {
            var link = cell.Controls.Count > 0 ? cell.Controls[0] as HyperLink : null;
            if (link == null || item.DataItem == null) return;
            link.Text = LinkText(item.DataItem);
            string[] fields = DataNavigateUrlFields;
            if (fields.Length > 0)
            {
                var args = new object[fields.Length];
                for (int i = 0; i < fields.Length; i++) args[i] = DataBinder.Eval(item.DataItem, fields[i]);
                link.NavigateUrl = string.Format(CultureInfo.CurrentCulture, DataNavigateUrlFormatString.Length > 0 ? DataNavigateUrlFormatString : "{0}", args);
            }
            else
                link.NavigateUrl = NavigateUrl;
        }

        internal override string ExportText(object dataItem) { return LinkText(dataItem); }
    }

    public class GridColumnCollection : Collection<GridColumn>
    {
        internal bool Tracking;

        protected override void InsertItem(int index, GridColumn item)
        {
            if (Tracking) item.AddedInCode = true;
            base.InsertItem(index, item);
        }

        public GridColumn FindByUniqueName(string uniqueName)
        {
            GridColumn column = FindByUniqueNameSafe(uniqueName);
            if (column == null) throw new InvalidOperationException("Cannot find a column with UniqueName '" + uniqueName + "'");
            return column;
        }

        /// <summary>
        /// This is internal in the stub, while Telerik's GridColumnCollection makes
        /// FindByUniqueNameSafe public. Here it returns null when no column matches, where
        /// FindByUniqueName throws.
        /// </summary>
        internal GridColumn FindByUniqueNameSafe(string uniqueName)
        {
            foreach (GridColumn column in this)
                if (string.Equals(column.UniqueName, uniqueName, StringComparison.OrdinalIgnoreCase)) return column;
            return null;
        }
    }
}
