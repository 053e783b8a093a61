// Stands in for Crystal Reports for .NET (CrystalDecisions.ReportSource): the cached-report constant the parts use.
using System;

namespace CrystalDecisions.ReportSource
{
    public static class CachedReportConstants
    {
        public static readonly TimeSpan DEFAULT_TIMEOUT = TimeSpan.FromHours(6);
    }
}
