using System;
using System.Collections.Generic;
using System.Drawing;
using Accusoft.ImagXpressSdk;
using WebSupergoo.ABCpdf9;

namespace FENRIZA.Imaging
{
    public static class Utilities
    {
        public static string GetExtensionFromFileName(string value, bool excludePeriod = true)
        {
            if (string.IsNullOrEmpty(value))
            {
                return string.Empty;
            }
            // A period at index 0 is not taken as an extension, so ".pdf" returns empty.
            int periodLocation = value.LastIndexOf('.');
            if (periodLocation > 0)
            {
                if (excludePeriod)
                {
                    periodLocation++;
                }
                return value.Substring(periodLocation, value.Length - periodLocation);
            }
            return string.Empty;
        }

        /// <summary>
        /// Creates a new ABCpdf9 document object.
        /// </summary>
        /// <returns></returns>
        public static Doc CreatePDFDocument()
        {
            const string ABCKEY = "YOUR_ABCPDF_LICENSE_KEY";
            Doc doc = new Doc();
            // The license is installed on every document creation, not once per process.
            XSettings.InstallRedistributionLicense(ABCKEY);
            return doc;
        }

        public static ImagXpress CreateImageXPress()
        {
            ImagXpress imagXpress = new ImagXpress();
            imagXpress.Licensing.UnlockRuntime(0, 0, 0, 0);
            imagXpress.Licensing.LicenseEditionChoice = Accusoft.ImagXpressSdk.LicenseEditionType.ImagXpressProfessional;
            return imagXpress;
        }
        /// <summary>
        /// Determines the FENRIZA standard paper type based on the viewing real-estate given in the view input parameter.
        /// </summary>
        /// <remarks>
        /// Just minor rounding differentials prevent very close 8.5x11 results being the for letter size. 
        /// Oritentation: Landscape: 11x8.5
        /// Portrait: 8.5x11
        /// </remarks>
        /// <param name="view"></param>
        /// <returns></returns>
        public static string GetPageSize(ImageXView view)
        {
            view.Image.Resolution.Units = GraphicsUnit.Inch;
            // Converts pixels to points: a 2550 px wide scan at 300 DPI gives 2550 * 72 / 300 =
            // 612, Letter width. DPI is rounded up first.
            double width = ((view.Image.Width * 72) / Math.Ceiling(view.Image.Resolution.Dimensions.Width));
            double height = ((view.Image.Height * 72) / Math.Ceiling(view.Image.Resolution.Dimensions.Height));
            List<Paper> imagexpressPapers = new List<Paper>(){
                new Paper("A3",842,1190),
                new Paper("A4",595,842),
                new Paper("A5",420,595), 
                new Paper("B4",729,1032),
                new Paper("B5",516,729),
                new Paper("Letter",612,792),
                new Paper("Legal",612,1008),
                new Paper("Tabloid",792,1224),
                new Paper("Ledger",1224,792),
                new Paper("Statement",396,612),
                new Paper("Executive",540,720),
                new Paper("Folio",612,936),
                new Paper("Quarto",610,780),
                new Paper("10x14",720,1008)
            };  
            // The first match in list order wins; landscape sizes other than Ledger do not match
            // and fall through to a custom box.
            foreach (Paper p in imagexpressPapers)
            {
                if (IsWithinPaperDimensions(p, 5, width, height))
                { 
                    return p.Name; 
                }
            }
            // With no match, the box is the size in points, truncated, e.g. "0 0 612 791" for
            // 612.4 by 791.9.
            return string.Format("0 0 {0} {1}", Math.Floor(width).ToString() ,Math.Floor(height).ToString() );
        }
        /// <summary>
        /// Determines if the dimensions given are within the Paper dimensions, plus/minus any system-allowable offsets 
        /// to accommodate additional offsets that might occur within the input testWidth and testHeight parameters
        /// </summary>
        /// <param name="p"></param>
        /// <param name="offset"></param>
        /// <param name="testWidth"></param>
        /// <param name="testHeight"></param>
        /// <returns></returns>
        public static bool IsWithinPaperDimensions(Paper p, int offset, double testWidth, double testHeight)
        {
            int minWidth = p.Width - offset;
            int maxWidth = p.Width + offset;
            int minHeight = p.Height - offset;
            int maxHeight = p.Height + offset;
            return (testWidth >= minWidth && testWidth <= maxWidth && testHeight >= minHeight && testHeight <= maxHeight);
        }
    }
}
