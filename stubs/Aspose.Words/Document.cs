// Stands in for Aspose.Words (paid licence, not used): License, Document(Stream) of .docx/.rtf, and Save as PDF of the document's text, over PDFsharp.
using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;
using StandIn;

namespace Aspose.Words
{
    /// <summary>
    /// The stand-in accepts no licence: SetLicense installs nothing, and documents stay in evaluation
    /// mode, so every saved document starts with an evaluation line.
    /// </summary>
    public class License
    {
        public void SetLicense(string licenseName)
        {
        }
    }

    public enum SaveFormat
    {
        Pdf = 40
    }

    public class UnsupportedFileFormatException : Exception
    {
        public UnsupportedFileFormatException(string message) : base(message) { }
    }

    public class Document
    {
        private const string EvaluationLine = "Evaluation mode: no Aspose.Words licence is installed (stand-in).";
        private readonly string _text;

        /// <summary>Loads a .docx (zip) or RTF document and keeps its text.</summary>
        public Document(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            var data = ms.ToArray();
            if (data.Length >= 2 && data[0] == (byte)'P' && data[1] == (byte)'K')
                _text = DocxText(data);
            else if (data.Length >= 5 && Encoding.ASCII.GetString(data, 0, 5) == "{\\rtf")
                _text = PlainPdf.RtfToText(Encoding.GetEncoding(1252).GetString(data));
            else
                throw new UnsupportedFileFormatException("Only .docx and .rtf documents are read by the stand-in");
        }

        /// <summary>Saves in the format the extension names; the stand-in writes PDF only.</summary>
        public void Save(string fileName)
        {
            if (!string.Equals(Path.GetExtension(fileName), ".pdf", StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("The stand-in saves PDF only: " + fileName);
            using (var fs = File.Create(fileName)) Save(fs, SaveFormat.Pdf);
        }

        public void Save(Stream stream, SaveFormat saveFormat)
        {
            var bytes = PlainPdf.TextToPdf(EvaluationLine + "\n\n" + _text);
            stream.Write(bytes, 0, bytes.Length);
        }

        private static string DocxText(byte[] data)
        {
            using (var zip = new ZipArchive(new MemoryStream(data), ZipArchiveMode.Read))
            {
                var entry = zip.GetEntry("word/document.xml");
                if (entry == null) throw new UnsupportedFileFormatException("No word/document.xml in the package");
                var xml = new XmlDocument();
                using (var s = entry.Open()) xml.Load(s);
                const string w = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";
                var sb = new StringBuilder();
                foreach (XmlElement p in xml.GetElementsByTagName("p", w))
                {
                    foreach (XmlElement e in p.GetElementsByTagName("*"))
                    {
                        if (e.NamespaceURI != w) continue;
                        if (e.LocalName == "t") sb.Append(e.InnerText);
                        else if (e.LocalName == "tab") sb.Append('\t');
                        else if (e.LocalName == "br" || e.LocalName == "cr") sb.Append('\n');
                    }
                    sb.Append('\n');
                }
                return sb.ToString().TrimEnd();
            }
        }
    }
}
