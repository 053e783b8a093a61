// Stands in for ABCpdf 11 .NET (WebSupergoo.ABCpdf11): Doc.Read of a Word-like (RTF) file through XReadOptions, Save and Clear, over PDFsharp.
using System;
using WebSupergoo.StandIn;

namespace WebSupergoo.ABCpdf11
{
    public class Doc : IDisposable
    {
        internal readonly DocEngine E = new DocEngine();

        /// <summary>Reads a PDF, or an RTF file as its plain text (either read module); the page layout of the original is not kept.</summary>
        public void Read(string path, XReadOptions options) { E.ReadFile(path, true); }
        public void Save(string path) { E.Save(path); }
        public void Clear() { E.Clear(); }
        public void Dispose() { E.Dispose(); }
    }

    public class XReadOptions
    {
        public ReadModuleType ReadModule { get; set; }
    }

    /// <summary>Values as the callers cast them: 4 reads with the open-source office module, 20 with the MS Word module.</summary>
    public enum ReadModuleType
    {
        OpenOffice = 4,
        MSOffice = 20
    }

    public static class XSettings
    {
        /// <summary>The stand-in has no licensing of its own: no key is checked or installed, so this reports false.</summary>
        public static bool InstallRedistributionLicense(string license) { return false; }
    }
}
