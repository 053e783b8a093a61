// Stands in for Telerik.Web.UI.RadWindow and RadWindowManager: a window is a browser window opened with window.open
// (web-controls.js gives the pages radopen() and GetRadWindow()).
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    // Holds the RadWindow controls of a page; renders what it holds.
    public class RadWindowManager : PlaceHolder { }

    public class RadWindow : WebControl
    {
        public string NavigateUrl
        {
            get { return (string)ViewState["NavigateUrl"] ?? ""; }
            set { ViewState["NavigateUrl"] = value; }
        }

        public bool VisibleOnPageLoad
        {
            get { object o = ViewState["VisibleOnPageLoad"]; return o != null && (bool)o; }
            set { ViewState["VisibleOnPageLoad"] = value; }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (VisibleOnPageLoad && NavigateUrl.Length > 0)
                Page.ClientScript.RegisterStartupScript(GetType(), ClientID,
                    "radopen('" + HttpUtility.JavaScriptStringEncode(ResolveUrl(NavigateUrl)) + "','" + ClientID + "');", true);
        }

        protected override void Render(HtmlTextWriter writer) { }
    }
}
