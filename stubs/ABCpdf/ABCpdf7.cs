// Stands in for ABCpdf 7 .NET (WebSupergoo.ABCpdf7): the Doc and XColor members the parts call, over PDFsharp.
using System;
using System.IO;
using WebSupergoo.StandIn;

namespace WebSupergoo.ABCpdf7
{
    public class Doc : IDisposable
    {
        internal readonly DocEngine E = new DocEngine();
        private readonly XColor _color;

        public Doc() { _color = new XColor(E.Color); }

        public XColor Color { get { return _color; } }
        public string License { get { return E.License; } }
        public double HPos { get { return E.HPos; } set { E.HPos = value; } }
        public double VPos { get { return E.VPos; } set { E.VPos = value; } }
        public double FontSize { get { return E.FontSize; } set { E.FontSize = value; } }
        /// <summary>
        /// The font number is stored but never used for drawing, so all text in this stub comes out
        /// in one font found on the machine, whereas ABCpdf draws text in the font chosen here.
        /// </summary>
        public int Font { get { return E.Font; } set { E.Font = value; } }

        public int AddPage() { return E.AddPage(); }
        public int AddFont(string name) { return E.AddFont(name); }
        public int AddText(string text) { return E.AddText(text); }
        public void Read(string path) { E.ReadFile(path, false); }
        public void Append(Doc doc) { E.Append(doc.E); }
        public void Save(Stream stream) { E.Save(stream); }
        public void Dispose() { E.Dispose(); }
    }

    public class XColor
    {
        private readonly Rgb _rgb;
        internal XColor(Rgb rgb) { _rgb = rgb; }
        public string String { get { return _rgb.String; } set { _rgb.String = value; } }
    }
}
