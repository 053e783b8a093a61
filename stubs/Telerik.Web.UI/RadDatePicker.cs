// Stands in for Telerik.Web.UI.RadDatePicker: a date box rendered as <input type="date"> that keeps its date across postbacks.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Web.UI;
using System.Web.UI.WebControls;
using Telerik.Web.UI.Calendar;

namespace Telerik.Web.UI
{
    [ValidationProperty("SelectedDate")]
    public class RadDatePicker : WebControl, IPostBackDataHandler
    {
        private DateTime? _oldDate;
        private readonly RadCalendar _calendar = new RadCalendar();

        public RadDatePicker() : base(HtmlTextWriterTag.Input) { }

        public event SelectedDateChangedEventHandler SelectedDateChanged;

        public DateTime? SelectedDate
        {
            get { return (DateTime?)ViewState["SelectedDate"]; }
            set { ViewState["SelectedDate"] = value; }
        }

        public DateTime MinDate
        {
            get { object o = ViewState["MinDate"]; return o == null ? new DateTime(1980, 1, 1) : (DateTime)o; }
            set { ViewState["MinDate"] = value; }
        }

        public DateTime MaxDate
        {
            get { object o = ViewState["MaxDate"]; return o == null ? new DateTime(2099, 12, 31) : (DateTime)o; }
            set { ViewState["MaxDate"] = value; }
        }

        public bool AutoPostBack
        {
            get { object o = ViewState["AutoPostBack"]; return o != null && (bool)o; }
            set { ViewState["AutoPostBack"] = value; }
        }

        public RadCalendar Calendar { get { return _calendar; } }

        /// <summary>
        /// Skin is only stored in this stub, and nothing here renders with it, whereas Telerik uses
        /// it to choose the control's visual skin.
        /// </summary>
        public string Skin { get; set; }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "date");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            if (SelectedDate.HasValue)
                writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            writer.AddAttribute("min", MinDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            writer.AddAttribute("max", MaxDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            if (AutoPostBack && Page != null)
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(this, ""));
            base.AddAttributesToRender(writer);
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null) return false;
            DateTime? date = null;
            DateTime parsed;
            // This stub keeps a parsed date even when it lies outside MinDate or MaxDate, whereas
            // Telerik's date input does not select a date outside that range.
            if (DateTime.TryParseExact(posted.Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out parsed)
                || DateTime.TryParse(posted.Trim(), out parsed))
                date = parsed.Date;
            // The box shows only the day, so a selected date that carries a time of day comes back unchanged on its day.
            if (date == SelectedDate?.Date) return false;
            _oldDate = SelectedDate;
            SelectedDate = date;
            return true;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent()
        {
            SelectedDateChanged?.Invoke(this, new SelectedDateChangedEventArgs(_oldDate, SelectedDate));
        }
    }

    // Calendar settings of a RadDatePicker; the stand-in renders no calendar of its own (the browser's date input has one).
    public class RadCalendar
    {
        public bool ShowRowHeaders { get; set; }
    }
}

namespace Telerik.Web.UI.Calendar
{
    public delegate void SelectedDateChangedEventHandler(object sender, SelectedDateChangedEventArgs e);

    public class SelectedDateChangedEventArgs : EventArgs
    {
        public SelectedDateChangedEventArgs(DateTime? oldDate, DateTime? newDate)
        {
            OldDate = oldDate;
            NewDate = newDate;
        }

        public DateTime? OldDate { get; private set; }
        public DateTime? NewDate { get; private set; }
    }
}
