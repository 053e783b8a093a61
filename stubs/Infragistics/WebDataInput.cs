// Stands in for Infragistics.WebUI.WebDataInput (WebTextEdit, WebNumericEdit, WebCurrencyEdit): edit boxes rendered
// as text inputs that keep their value across postbacks; web-controls.js gives the pages igedit_getById() over them.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Infragistics.WebUI.WebDataInput
{
    public delegate void ValueChangeEventHandler(object sender, ValueChangeEventArgs e);

    public class ValueChangeEventArgs : EventArgs { }

    // Names of page script functions the browser calls on editor events.
    public class ClientSideEvents
    {
        // Called as f(editor, oldValue, event) when the value changes.
        public string ValueChange { get; set; }
    }

    [ValidationProperty("Text")]
    public abstract class TextEditorBase : WebControl, IPostBackDataHandler
    {
        private readonly ClientSideEvents _clientSideEvents = new ClientSideEvents();

        /// <summary>
        /// This stub renders each editor as a plain text input, unlike the library's editors, which
        /// draw script-driven edit boxes.
        /// </summary>
        protected TextEditorBase() : base(HtmlTextWriterTag.Input) { }

        public event ValueChangeEventHandler ValueChange;

        public bool ReadOnly
        {
            get { object o = ViewState["ReadOnly"]; return o != null && (bool)o; }
            set { ViewState["ReadOnly"] = value; }
        }

        public bool AutoPostBack
        {
            get { object o = ViewState["AutoPostBack"]; return o != null && (bool)o; }
            set { ViewState["AutoPostBack"] = value; }
        }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ClientSideEvents ClientSideEvents { get { return _clientSideEvents; } }

        // The text the input shows.
        protected abstract string DisplayText { get; }

        // "text", "number" or "currency": how igedit_getById reads and writes the value in the browser.
        protected abstract string Kind { get; }

        // Takes the posted text; true when the value changed.
        protected abstract bool TakePostedText(string text);

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, DisplayText);
            writer.AddAttribute("data-ig-kind", Kind);
            if (ReadOnly) writer.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly");
            string onchange = "";
            if (!string.IsNullOrEmpty(_clientSideEvents.ValueChange))
                onchange = "igedit_valueChange(this,'" + HttpUtility.JavaScriptStringEncode(_clientSideEvents.ValueChange) + "');";
            if (AutoPostBack && Page != null)
                onchange += Page.ClientScript.GetPostBackEventReference(this, "") + ";";
            if (onchange.Length > 0) writer.AddAttribute(HtmlTextWriterAttribute.Onchange, onchange);
            base.AddAttributesToRender(writer);
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || ReadOnly) return false;
            return TakePostedText(posted);
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent()
        {
            ValueChange?.Invoke(this, new ValueChangeEventArgs());
        }

        // The client-side handler names are kept across postbacks, like the control's other settings.
        protected override object SaveViewState()
        {
            return new Pair(base.SaveViewState(), _clientSideEvents.ValueChange);
        }

        protected override void LoadViewState(object savedState)
        {
            var pair = savedState as Pair;
            if (pair == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(pair.First);
            if (pair.Second != null) _clientSideEvents.ValueChange = (string)pair.Second;
        }
    }

    public class WebTextEdit : TextEditorBase
    {
        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        protected override string DisplayText { get { return Text; } }
        protected override string Kind { get { return "text"; } }

        protected override bool TakePostedText(string text)
        {
            if (text == Text) return false;
            Text = text;
            return true;
        }
    }

    public class WebNumericEdit : TextEditorBase
    {
        private NumberFormatInfo _numberFormat;

        // The value, or null when the box is empty.
        public object Value
        {
            get { return ViewState["Value"]; }
            set
            {
                if (value == null || value is DBNull || value is string && ((string)value).Trim().Length == 0)
                    ViewState["Value"] = null;
                else
                    ViewState["Value"] = Convert.ToDecimal(value, CultureInfo.CurrentCulture);
            }
        }

        public decimal ValueDecimal
        {
            get { object o = ViewState["Value"]; return o == null ? 0m : (decimal)o; }
            set { ViewState["Value"] = value; }
        }

        public int ValueInt
        {
            get { return (int)Math.Round(ValueDecimal); }
            set { ViewState["Value"] = (decimal)value; }
        }

        public double MinValue
        {
            get { object o = ViewState["MinValue"]; return o == null ? double.MinValue : (double)o; }
            set { ViewState["MinValue"] = value; }
        }

        public NumberFormatInfo NumberFormat
        {
            get { return _numberFormat ?? (_numberFormat = (NumberFormatInfo)CultureInfo.CurrentCulture.NumberFormat.Clone()); }
            set { _numberFormat = value; }
        }

        // The value as the box shows it; setting it parses the text.
        public string Text
        {
            get { return DisplayText; }
            set { Value = Parse(value); }
        }

        protected virtual string Format(decimal value)
        {
            return value.ToString("G", NumberFormat);
        }

        protected override string DisplayText
        {
            get { object o = ViewState["Value"]; return o == null ? "" : Format((decimal)o); }
        }

        protected override string Kind { get { return "number"; } }

        // Reads a number as typed or as shown (with or without the currency symbol and group separators).
        private object Parse(string text)
        {
            string t = (text ?? "").Trim();
            if (NumberFormat.CurrencySymbol.Length > 0) t = t.Replace(NumberFormat.CurrencySymbol, "");
            t = t.Replace("$", "").Trim();
            if (t.Length == 0) return null;
            decimal d;
            if (decimal.TryParse(t, NumberStyles.Currency, NumberFormat, out d)
                || decimal.TryParse(t, NumberStyles.Currency, CultureInfo.InvariantCulture, out d))
                return d;
            throw new FormatException("'" + text + "' is not a number.");
        }

        protected override bool TakePostedText(string text)
        {
            object parsed;
            try { parsed = Parse(text); }
            catch (FormatException) { return false; }
            if (parsed != null && (double)(decimal)parsed < MinValue) parsed = (decimal)MinValue;
            if (Equals(parsed, ViewState["Value"])) return false;
            ViewState["Value"] = parsed;
            return true;
        }

        // The number format is kept as its symbols, so a format set in code holds across postbacks.
        protected override object SaveViewState()
        {
            object format = _numberFormat == null ? null : new object[]
            {
                _numberFormat.CurrencySymbol, _numberFormat.CurrencyDecimalDigits, _numberFormat.CurrencyNegativePattern,
                _numberFormat.CurrencyPositivePattern, _numberFormat.NumberDecimalDigits, _numberFormat.NegativeSign
            };
            return new Pair(base.SaveViewState(), format);
        }

        protected override void LoadViewState(object savedState)
        {
            var pair = savedState as Pair;
            if (pair == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(pair.First);
            var format = pair.Second as object[];
            if (format == null) return;
            NumberFormat.CurrencySymbol = (string)format[0];
            NumberFormat.CurrencyDecimalDigits = (int)format[1];
            NumberFormat.CurrencyNegativePattern = (int)format[2];
            NumberFormat.CurrencyPositivePattern = (int)format[3];
            NumberFormat.NumberDecimalDigits = (int)format[4];
            NumberFormat.NegativeSign = (string)format[5];
        }
    }

    public class WebCurrencyEdit : WebNumericEdit
    {
        protected override string Format(decimal value)
        {
            return value.ToString("C", NumberFormat);
        }

        protected override string Kind { get { return "currency"; } }
    }
}
