// Stands in for Crystal Reports for .NET (CrystalDecisions.Shared): the export option types and enums the parts use.
namespace CrystalDecisions.Shared
{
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
