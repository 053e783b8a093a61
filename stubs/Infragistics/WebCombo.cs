// Stands in for Infragistics.WebUI.WebCombo.WebCombo: a drop-down list (a <select>) of the rows of its data, showing
// its columns and keeping the chosen DataValue across postbacks. It asks for its data through InitializeDataSource.
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using Infragistics.WebUI.UltraWebGrid;

namespace Infragistics.WebUI.WebCombo
{
    public delegate void InitializeDataSourceEventHandler(object sender, WebComboEventArgs e);

    public class WebComboEventArgs : EventArgs { }

    public class DropDownLayout
    {
        public DropDownLayout() { AutoGenerateColumns = true; }

        public bool AutoGenerateColumns { get; set; }
        public AllowSorting AllowSorting { get; set; }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class WebCombo : WebControl, IPostBackDataHandler
    {
        private readonly ColumnsCollection _columns = new ColumnsCollection();
        private readonly DropDownLayout _dropDownLayout = new DropDownLayout();
        private readonly ArrayList _options = new ArrayList();

        /// <summary>
        /// This stub renders a plain select element, unlike the library's WebCombo, which draws a
        /// grid-style drop-down with its own client script.
        /// </summary>
        public WebCombo() : base(HtmlTextWriterTag.Select) { }

        public event InitializeDataSourceEventHandler InitializeDataSource;

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ColumnsCollection Columns { get { return _columns; } }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public DropDownLayout DropDownLayout { get { return _dropDownLayout; } }

        public object DataSource { get; set; }
        public string DataTextField { get; set; }
        public string DataValueField { get; set; }

        // The value of the chosen row, or null.
        public object DataValue
        {
            get { return ViewState["DataValue"]; }
            set { ViewState["DataValue"] = value; }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            InitializeDataSource?.Invoke(this, new WebComboEventArgs());
        }

        private static string Field(object item, string name)
        {
            if (string.IsNullOrEmpty(name)) return Convert.ToString(item, CultureInfo.CurrentCulture);
            PropertyDescriptor p = TypeDescriptor.GetProperties(item).Find(name, true);
            return p == null ? "" : Convert.ToString(p.GetValue(item), CultureInfo.CurrentCulture);
        }

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            _options.Clear();
            object source = DataSource;
            if (source is DataSet) source = ((DataSet)source).Tables.Count > 0 ? ((DataSet)source).Tables[0] : null;
            if (source is IListSource) source = ((IListSource)source).GetList();
            var data = source as IEnumerable;
            if (data == null) return;
            foreach (object item in data)
            {
                var text = new StringBuilder();
                if (_columns.Count > 0)
                    foreach (UltraGridColumn column in _columns)
                    {
                        if (column.Hidden) continue;
                        if (text.Length > 0) text.Append(" | ");
                        text.Append(Field(item, string.IsNullOrEmpty(column.BaseColumnName) ? column.Key : column.BaseColumnName));
                    }
                else
                    text.Append(Field(item, DataTextField));
                _options.Add(new Pair(Field(item, DataValueField), text.ToString()));
            }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            string selected = Convert.ToString(DataValue, CultureInfo.CurrentCulture);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, "");
            writer.RenderBeginTag(HtmlTextWriterTag.Option);
            writer.RenderEndTag();
            foreach (Pair option in _options)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Value, (string)option.First);
                if ((string)option.First == selected) writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected");
                writer.RenderBeginTag(HtmlTextWriterTag.Option);
                writer.WriteEncodedText((string)option.Second);
                writer.RenderEndTag();
            }
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null) return false;
            object value = posted.Length == 0 ? null : posted;
            if (Convert.ToString(value) == Convert.ToString(DataValue, CultureInfo.CurrentCulture)) return false;
            DataValue = value;
            return true;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent() { }
    }
}
