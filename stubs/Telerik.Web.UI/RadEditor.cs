// Stands in for Telerik.Web.UI.RadEditor: the HTML content is edited as text in a <textarea>, or shown as HTML in preview mode.
// As with the real editor, the content travels URL-encoded in a hidden field (web-controls.js keeps it in step with the
// textarea), so posting HTML does not trip ASP.NET request validation.
using System;
using System.Collections.Specialized;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    [Flags]
    public enum EditModes
    {
        Design = 1,
        Html = 2,
        Preview = 4,
        All = 7
    }

    // Content filters; the stand-in keeps the content as posted, so an enabled filter is only recorded.
    [Flags]
    public enum EditorFilters
    {
        None = 0
    }

    public enum EditorNewLineModes
    {
        Br = 1,
        P = 2,
        Div = 3
    }

    [Flags]
    public enum EditorStripHtmlOptions
    {
        None = 0
    }

    public class RadEditor : WebControl, IPostBackDataHandler
    {
        private EditorFilters _filters;

        public RadEditor() : base(HtmlTextWriterTag.Textarea) { }

        public string Content
        {
            get { return (string)ViewState["Content"] ?? ""; }
            set { ViewState["Content"] = value; }
        }

        public EditModes EditModes
        {
            get { object o = ViewState["EditModes"]; return o == null ? EditModes.All : (EditModes)o; }
            set { ViewState["EditModes"] = value; }
        }

        /// <summary>
        /// NewLineMode is stored but ignored in this stub, since the textarea takes plain line
        /// breaks, whereas in Telerik it picks the markup that the Enter key produces in design
        /// mode.
        /// </summary>
        public EditorNewLineModes NewLineMode { get; set; }

        public void EnableFilter(EditorFilters filter)
        {
            _filters |= filter;
        }

        private bool PreviewOnly { get { return EditModes == EditModes.Preview; } }

        protected override HtmlTextWriterTag TagKey
        {
            get { return PreviewOnly ? HtmlTextWriterTag.Div : HtmlTextWriterTag.Textarea; }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            if (!PreviewOnly)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Rows, "20");
                writer.AddAttribute(HtmlTextWriterAttribute.Cols, "80");
                writer.AddAttribute("data-rad-content", ClientID + "_content");
                writer.AddAttribute("oninput", "radeditor_sync(this)");
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, "radeditor_sync(this)");
            }
            base.AddAttributesToRender(writer);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
            if (PreviewOnly) return;
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "hidden");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID + "_content");
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Uri.EscapeDataString(Content));
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (PreviewOnly)
                writer.Write(Content);
            else
                System.Web.HttpUtility.HtmlEncode(Content, writer);
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null) return false;
            posted = Uri.UnescapeDataString(posted);
            if (posted == Content) return false;
            Content = posted;
            return true;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent() { }
    }
}
