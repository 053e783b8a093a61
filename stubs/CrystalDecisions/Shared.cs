// Stands in for Crystal Reports for .NET (CrystalDecisions.Shared): the export option types and enums the parts use.
namespace CrystalDecisions.Shared
{
    /// <summary>Writes an export to an HTTP response: its content type and file name, then its bytes.</summary>
    public static class SharedUtils
    {
        public static void SetResponseContent(System.Web.HttpResponse response, ExportFormatType formatType, bool asAttachment, string attachmentName)
        {
            response.ContentType = ContentType(formatType);
            response.AddHeader("Content-Disposition", (asAttachment ? "attachment" : "inline") + "; filename=" + attachmentName);
        }

        public static void WriteToResponse(System.Web.HttpResponse response, System.IO.Stream stream, bool closeStream)
        {
            stream.Position = 0;
            stream.CopyTo(response.OutputStream);
            if (closeStream) stream.Close();
        }

        internal static string ContentType(ExportFormatType formatType)
        {
            switch (formatType)
            {
                case ExportFormatType.PortableDocFormat: return "application/pdf";
                case ExportFormatType.WordForWindows: return "application/msword";
                case ExportFormatType.RichText: return "application/rtf";
                case ExportFormatType.Excel: return "application/vnd.ms-excel";
                default: return "text/html";
            }
        }

    }

    /// <summary>
    /// Only formats 0 to 7 are defined in this stub. The Crystal Reports enum also has further
    /// export formats, such as ExcelRecord and CharacterSeparatedValues, which no value here can
    /// name.
    /// </summary>
    public enum ExportFormatType
    {
        NoFormat = 0,
        CrystalReport = 1,
        RichText = 2,
        WordForWindows = 3,
        Excel = 4,
        PortableDocFormat = 5,
        HTML32 = 6,
        HTML40 = 7
    }

    public enum ExportDestinationType
    {
        NoDestination = 0,
        DiskFile = 1
    }

    public enum OpenReportMethod
    {
        OpenReportByDefault = 0,
        OpenReportByTempCopy = 1
    }

    public class ExportOptions
    {
        public ExportFormatType ExportFormatType { get; set; }
        public object ExportFormatOptions { get; set; }
        public object ExportDestinationOptions { get; set; }
        public ExportDestinationType ExportDestinationType { get; set; }

        public static DiskFileDestinationOptions CreateDiskFileDestinationOptions()
        {
            return new DiskFileDestinationOptions();
        }
    }

    public class DiskFileDestinationOptions
    {
        public string DiskFileName { get; set; }
    }

    public class PdfRtfWordFormatOptions
    {
        public bool UsePageRange { get; set; }
    }

    /// <summary>The request a cached report is built for (a cache-key argument only).</summary>
    public class RequestContext
    {
    }
}
