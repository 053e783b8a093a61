// Stands in for ABCpdf 9 .NET (WebSupergoo.ABCpdf9): the Doc, XImage, XRect, XColor, XHtmlOptions and XSettings members the parts call, over PDFsharp.
using System;
using System.Drawing;
using System.IO;
using WebSupergoo.StandIn;

namespace WebSupergoo.ABCpdf9
{
    public class Doc : IDisposable
    {
        internal readonly DocEngine E = new DocEngine();
        private readonly XRect _rect;
        private readonly XRect _mediaBox;
        private readonly XColor _color;
        private readonly XHtmlOptions _htmlOptions;

        public Doc()
        {
            _rect = new XRect(E.Rect);
            _mediaBox = new XRect(E.MediaBox);
            _color = new XColor(E.Color);
            _htmlOptions = new XHtmlOptions(E);
        }

        public XRect Rect { get { return _rect; } }
        public XRect MediaBox { get { return _mediaBox; } }
        public XColor Color { get { return _color; } }
        public XHtmlOptions HtmlOptions { get { return _htmlOptions; } }
        public string License { get { return E.License; } }
        public int Page { get { return E.Page; } set { E.Page = value; } }
        public double HPos { get { return E.HPos; } set { E.HPos = value; } }
        public double VPos { get { return E.VPos; } set { E.VPos = value; } }
        public double FontSize { get { return E.FontSize; } set { E.FontSize = value; } }
        public int Font { get { return E.Font; } set { E.Font = value; } }
        /// <summary>
        /// A fixed number that only this stub's GetInfoInt and SetInfo accept, not the object id of
        /// a catalog read from the document as in ABCpdf.
        /// </summary>
        public int Root { get { return DocEngine.RootId; } }

        public int AddPage() { return E.AddPage(); }
        public int AddFont(string name) { return E.AddFont(name); }
        public int AddText(string text) { return E.AddText(text); }
        public int AddImageHtml(string html) { return E.AddImageHtml(html); }
        public int AddImageToChain(int id) { return E.AddImageToChain(id); }
        public bool Chainable(int id) { return E.Chainable(id); }
        /// <summary>
        /// The transparent flag is ignored and every image goes through PNG, while ABCpdf uses the
        /// flag to decide whether to keep the image's transparency.
        /// </summary>
        public int AddImageObject(XImage image, bool transparent) { return E.AddImage(image.Image); }
        public int AddImageBitmap(Bitmap bitmap, bool transparent) { return E.AddImage(bitmap); }
        public int GetInfoInt(int id, string type) { return E.GetInfoInt(id, type); }
        public void SetInfo(int id, string type, string value) { E.SetInfo(id, type, value); }
        public void Read(string path) { E.ReadFile(path, false); }
        public void Read(byte[] data) { E.Read(data); }
        public void Read(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            E.Read(ms.ToArray());
        }
        public void Append(Doc doc) { E.Append(doc.E); }
        public void Save(string path) { E.Save(path); }
        public void Save(Stream stream) { E.Save(stream); }
        public byte[] GetData() { return E.GetData(); }
        public void Dispose() { E.Dispose(); }
    }

    public class XRect
    {
        private readonly Box _box;
        internal XRect(Box box) { _box = box; }
        public string String { get { return _box.String; } set { _box.String = value; } }
        public double Width { get { return _box.Width; } }
        public double Height { get { return _box.Height; } }
        public void SetRect(double x, double y, double width, double height) { _box.SetRect(x, y, width, height); }
    }

    public class XColor
    {
        private readonly Rgb _rgb;
        internal XColor(Rgb rgb) { _rgb = rgb; }
        public string String { get { return _rgb.String; } set { _rgb.String = value; } }
    }

    public class XHtmlOptions
    {
        private readonly DocEngine _engine;
        internal XHtmlOptions(DocEngine engine) { _engine = engine; }
        public bool Paged { get { return _engine.HtmlPaged; } set { _engine.HtmlPaged = value; } }
        /// <summary>
        /// The timeout is stored but nothing in this stub reads it, whereas ABCpdf stops loading an
        /// HTML page after this many milliseconds.
        /// </summary>
        public int Timeout { get { return _engine.HtmlTimeout; } set { _engine.HtmlTimeout = value; } }
    }

    public class XImage : IDisposable
    {
        internal Image Image;

        public void SetFile(string path)
        {
            if (Image != null) Image.Dispose();
            using (var source = Image.FromFile(path)) Image = new Bitmap(source);
        }

        public void Dispose()
        {
            if (Image != null) Image.Dispose();
            Image = null;
        }
    }

    public static class XSettings
    {
        /// <summary>The stand-in has no licensing of its own: no key is checked or installed, so this reports false.</summary>
        public static bool InstallRedistributionLicense(string license) { return false; }
    }
}
