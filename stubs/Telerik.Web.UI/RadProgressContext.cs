// Stands in for Telerik.Web.UI.RadProgressContext: the progress values of the current request, kept per request
// (no progress area reads them here).
using System.Collections;
using System.Web;

namespace Telerik.Web.UI
{
    public class RadProgressContext
    {
        private readonly Hashtable _values = new Hashtable();

        public static RadProgressContext Current
        {
            get
            {
                HttpContext context = HttpContext.Current;
                if (context == null) return new RadProgressContext();
                var current = context.Items[typeof(RadProgressContext)] as RadProgressContext;
                if (current == null)
                {
                    current = new RadProgressContext();
                    context.Items[typeof(RadProgressContext)] = current;
                }
                return current;
            }
        }

        public object this[string key]
        {
            get { return _values[key]; }
            set { _values[key] = value; }
        }
    }
}
