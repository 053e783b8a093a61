// Stands in for Telerik.Web.UI.RadComboBox: a text input with a list of suggestions; the typed text is matched to an item
// (asking ItemsRequested for items when load-on-demand is on) to find the selected value.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public delegate void RadComboBoxItemsRequestedEventHandler(object sender, RadComboBoxItemsRequestedEventArgs e);

    [ParseChildren(true)]
    [PersistChildren(false)]
    [ValidationProperty("Text")]
    public class RadComboBox : WebControl, IPostBackDataHandler
    {
        private readonly RadComboBoxItemCollection _items = new RadComboBoxItemCollection();

        public RadComboBox() : base(HtmlTextWriterTag.Input) { }

        public event RadComboBoxItemsRequestedEventHandler ItemsRequested;
        public event EventHandler TextChanged;

        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        public string SelectedValue
        {
            get { return (string)ViewState["SelectedValue"] ?? ""; }
            set { ViewState["SelectedValue"] = value; }
        }

        public int SelectedIndex
        {
            get
            {
                for (int i = 0; i < _items.Count; i++)
                    if (_items[i].Value == SelectedValue) return i;
                return -1;
            }
            set
            {
                if (value < 0 || value >= _items.Count)
                {
                    SelectedValue = "";
                    Text = "";
                }
                else
                {
                    SelectedValue = _items[value].Value;
                    Text = _items[value].Text;
                }
            }
        }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadComboBoxItemCollection Items { get { return _items; } }

        public bool EnableLoadOnDemand
        {
            get { object o = ViewState["EnableLoadOnDemand"]; return o != null && (bool)o; }
            set { ViewState["EnableLoadOnDemand"] = value; }
        }

        public bool AutoPostBack
        {
            get { object o = ViewState["AutoPostBack"]; return o != null && (bool)o; }
            set { ViewState["AutoPostBack"] = value; }
        }

        public object DataSource { get; set; }
        public string DataTextField { get; set; }
        public string DataValueField { get; set; }

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            if (DataSource == null) return;
            _items.Clear();
            IEnumerable data = DataSource is IListSource ? ((IListSource)DataSource).GetList() : DataSource as IEnumerable;
            if (data == null) return;
            foreach (object row in data)
            {
                string text = string.IsNullOrEmpty(DataTextField) ? Convert.ToString(row) : Convert.ToString(DataBinder.Eval(row, DataTextField));
                string value = string.IsNullOrEmpty(DataValueField) ? text : Convert.ToString(DataBinder.Eval(row, DataValueField));
                _items.Add(new RadComboBoxItem(text, value));
            }
        }

        private RadComboBoxItem FindByText(string text)
        {
            foreach (RadComboBoxItem item in _items)
                if (string.Equals(item.Text, text, StringComparison.OrdinalIgnoreCase)) return item;
            return null;
        }

        /// <summary>
        /// ItemsRequested fires in this stub only from OnPreRender, when the list is empty, and
        /// from LoadPostData, when the posted text matches no item, whereas Telerik raises it from
        /// an AJAX callback while the user types. NumberOfItems is always 0 here, whereas Telerik
        /// passes the count of items the client has already loaded.
        /// </summary>
        private void RequestItems(string text)
        {
            if (ItemsRequested == null) return;
            ItemsRequested(this, new RadComboBoxItemsRequestedEventArgs(text, 0));
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (EnableLoadOnDemand && _items.Count == 0) RequestItems(Text);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text);
            writer.AddAttribute("list", ClientID + "_list");
            writer.AddAttribute(HtmlTextWriterAttribute.AutoComplete, "off");
            if (AutoPostBack && Page != null)
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(this, ""));
            base.AddAttributesToRender(writer);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID + "_list");
            writer.RenderBeginTag("datalist");
            foreach (RadComboBoxItem item in _items)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Value, item.Text);
                writer.RenderBeginTag(HtmlTextWriterTag.Option);
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == Text) return false;
            Text = posted;
            RadComboBoxItem match = FindByText(posted);
            if (match == null && EnableLoadOnDemand)
            {
                RequestItems(posted);
                match = FindByText(posted);
            }
            SelectedValue = match == null ? "" : match.Value;
            return true;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent()
        {
            TextChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override object SaveViewState()
        {
            var pairs = new string[_items.Count * 2];
            for (int i = 0; i < _items.Count; i++)
            {
                pairs[2 * i] = _items[i].Text;
                pairs[2 * i + 1] = _items[i].Value;
            }
            return new Pair(base.SaveViewState(), pairs);
        }

        protected override void LoadViewState(object savedState)
        {
            var pair = savedState as Pair;
            if (pair == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(pair.First);
            var pairs = (string[])pair.Second;
            _items.Clear();
            for (int i = 0; i + 1 < pairs.Length; i += 2)
                _items.Add(new RadComboBoxItem(pairs[i], pairs[i + 1]));
        }
    }

    public class RadComboBoxItem
    {
        public RadComboBoxItem() { }
        public RadComboBoxItem(string text) { Text = text; }
        public RadComboBoxItem(string text, string value) { Text = text; Value = value; }

        public string Text { get; set; }

        private string _value;
        public string Value
        {
            get { return _value ?? Text; }
            set { _value = value; }
        }
    }

    public class RadComboBoxItemCollection : Collection<RadComboBoxItem> { }

    public class RadComboBoxItemsRequestedEventArgs : EventArgs
    {
        public RadComboBoxItemsRequestedEventArgs(string text, int numberOfItems)
        {
            Text = text;
            NumberOfItems = numberOfItems;
        }

        public string Text { get; private set; }
        public int NumberOfItems { get; private set; }
        public string Message { get; set; }
    }
}
