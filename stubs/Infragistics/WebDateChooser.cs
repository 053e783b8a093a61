// Stands in for Infragistics.WebUI.WebSchedule.WebDateChooser: a date box rendered as <input type="date"> that keeps
// its date across postbacks.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Infragistics.WebUI.WebSchedule
{
    [ValidationProperty("Value")]
    public class WebDateChooser : WebControl, IPostBackDataHandler
    {
        public delegate void ValueChangedEventHandler(object sender, WebDateChooserEventArgs e);

        public class WebDateChooserEventArgs : EventArgs
        {
            internal WebDateChooserEventArgs(object value) { Value = value; }

            public object Value { get; private set; }
        }

        /// <summary>
        /// This stub relies on the browser's own date input, unlike the library's WebDateChooser,
        /// which draws its own drop-down calendar with client script.
        /// </summary>
        public WebDateChooser() : base(HtmlTextWriterTag.Input) { }

        public event ValueChangedEventHandler ValueChanged;

        // The date (a DateTime), or null when none is chosen; a string set here is read as a date.
        public object Value
        {
            get { return ViewState["Value"]; }
            set
            {
                if (value == null || value is DBNull || value is string && ((string)value).Trim().Length == 0)
                    ViewState["Value"] = null;
                else
                    ViewState["Value"] = Convert.ToDateTime(value, CultureInfo.CurrentCulture);
            }
        }

        public DateTime MinDate
        {
            get { object o = ViewState["MinDate"]; return o == null ? DateTime.MinValue : (DateTime)o; }
            set { ViewState["MinDate"] = value; }
        }

        public DateTime MaxDate
        {
            get { object o = ViewState["MaxDate"]; return o == null ? DateTime.MaxValue : (DateTime)o; }
            set { ViewState["MaxDate"] = value; }
        }

        public bool ReadOnly
        {
            get { object o = ViewState["ReadOnly"]; return o != null && (bool)o; }
            set { ViewState["ReadOnly"] = value; }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "date");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            object value = Value;
            if (value != null) writer.AddAttribute(HtmlTextWriterAttribute.Value, ((DateTime)value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            if (MinDate > DateTime.MinValue) writer.AddAttribute("min", MinDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            if (MaxDate < DateTime.MaxValue) writer.AddAttribute("max", MaxDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            if (ReadOnly) writer.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly");
            base.AddAttributesToRender(writer);
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || ReadOnly) return false;
            object date = null;
            DateTime parsed;
            if (DateTime.TryParseExact(posted.Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out parsed)
                || DateTime.TryParse(posted.Trim(), out parsed))
                date = parsed.Date;
            if (Equals(date, Value)) return false;
            ViewState["Value"] = date;
            return true;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent()
        {
            ValueChanged?.Invoke(this, new WebDateChooserEventArgs(Value));
        }
    }
}
