// Stands in for the Telerik.Web.UI AJAX wrappers (RadAjaxPanel, RadAjaxManager(Proxy), RadAjaxLoadingPanel, RadCodeBlock,
// RadScriptBlock): without partial-page updates they are plain containers, and pages post back whole.
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    // A <div> around its content, like a Panel.
    public class RadAjaxPanel : Panel { }

    // Renders nothing: with whole-page postbacks there are no AJAX settings to apply.
    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadAjaxManager : Control
    {
        protected override void Render(HtmlTextWriter writer) { }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadAjaxManagerProxy : Control
    {
        protected override void Render(HtmlTextWriter writer) { }
    }

    // The loading panel only shows while an AJAX request runs; here none does, so it renders nothing.
    public class RadAjaxLoadingPanel : Panel
    {
        protected override void Render(HtmlTextWriter writer) { }
    }

    // Renders its content as it stands.
    public class RadCodeBlock : PlaceHolder { }

    public class RadScriptBlock : PlaceHolder { }
}
