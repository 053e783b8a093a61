// Stands in for Telerik.Web.UI.RadNumericTextBox: a number box rendered as a text input that keeps its value across postbacks.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    [ValidationProperty("Text")]
    public class RadNumericTextBox : WebControl, IPostBackDataHandler
    {
        private readonly NumberFormat _numberFormat = new NumberFormat();

        public RadNumericTextBox() : base(HtmlTextWriterTag.Input) { }

        public event EventHandler TextChanged;

        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        public double? Value
        {
            get
            {
                double d;
                if (double.TryParse(Text, NumberStyles.Any, CultureInfo.CurrentCulture, out d)) return d;
                return null;
            }
            set
            {
                Text = value.HasValue ? value.Value.ToString("F" + _numberFormat.DecimalDigits, CultureInfo.CurrentCulture) : "";
            }
        }

        public NumberFormat NumberFormat { get { return _numberFormat; } }

        public bool AutoPostBack
        {
            get { object o = ViewState["AutoPostBack"]; return o != null && (bool)o; }
            set { ViewState["AutoPostBack"] = value; }
        }

        /// <summary>
        /// Writes one plain text input and no client script, unlike Telerik, which renders the
        /// control with its own client-side object and script.
        /// </summary>
        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text);
            writer.AddAttribute("inputmode", "decimal");
            if (AutoPostBack && Page != null)
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(this, ""));
            base.AddAttributesToRender(writer);
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == Text) return false;
            Text = posted;
            return true;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent()
        {
            TextChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    public class NumberFormat
    {
        public NumberFormat() { DecimalDigits = 2; }

        public int DecimalDigits { get; set; }
    }
}
