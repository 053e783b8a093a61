// Stands in for the ABCpdf page-composition engine behind Doc (all versions): pages, text, images and merging handed on to PDFsharp.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using StandIn;

namespace WebSupergoo.StandIn
{
    /// <summary>A rectangle in PDF points, origin bottom left, read and written as "left bottom right top".</summary>
    internal sealed class Box
    {
        private static readonly Dictionary<string, double[]> Papers = new Dictionary<string, double[]>(StringComparer.OrdinalIgnoreCase)
        {
            { "A3", new double[] { 842, 1190 } }, { "A4", new double[] { 595, 842 } }, { "A5", new double[] { 420, 595 } },
            { "B4", new double[] { 729, 1032 } }, { "B5", new double[] { 516, 729 } }, { "Letter", new double[] { 612, 792 } },
            { "Legal", new double[] { 612, 1008 } }, { "Tabloid", new double[] { 792, 1224 } }, { "Ledger", new double[] { 1224, 792 } },
            { "Statement", new double[] { 396, 612 } }, { "Executive", new double[] { 540, 720 } }, { "Folio", new double[] { 612, 936 } },
            { "Quarto", new double[] { 610, 780 } }, { "10x14", new double[] { 720, 1008 } }
        };

        public double Left, Bottom, Right, Top;

        public Box(double width, double height) { Right = width; Top = height; }

        public double Width { get { return Right - Left; } }
        public double Height { get { return Top - Bottom; } }

        public string String
        {
            get { return string.Format(CultureInfo.InvariantCulture, "{0} {1} {2} {3}", Left, Bottom, Right, Top); }
            set
            {
                double[] paper;
                if (Papers.TryGetValue((value ?? string.Empty).Trim(), out paper))
                {
                    Left = 0; Bottom = 0; Right = paper[0]; Top = paper[1];
                    return;
                }
                var parts = (value ?? string.Empty).Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length != 4) throw new ArgumentException("A rectangle is four numbers (left bottom right top) or a paper name: " + value);
                Left = double.Parse(parts[0], CultureInfo.InvariantCulture);
                Bottom = double.Parse(parts[1], CultureInfo.InvariantCulture);
                Right = double.Parse(parts[2], CultureInfo.InvariantCulture);
                Top = double.Parse(parts[3], CultureInfo.InvariantCulture);
            }
        }

        public void SetRect(double x, double y, double width, double height)
        {
            Left = x; Bottom = y; Right = x + width; Top = y + height;
        }

        public void CopyFrom(Box other)
        {
            Left = other.Left; Bottom = other.Bottom; Right = other.Right; Top = other.Top;
        }
    }

    /// <summary>An RGB colour read and written as "r g b" (0 to 255).</summary>
    internal sealed class Rgb
    {
        public int R, G, B;

        public string String
        {
            get { return string.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", R, G, B); }
            set
            {
                var parts = (value ?? string.Empty).Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length == 1) { R = G = B = int.Parse(parts[0], CultureInfo.InvariantCulture); return; }
                if (parts.Length != 3) throw new ArgumentException("A colour is three numbers (r g b): " + value);
                R = int.Parse(parts[0], CultureInfo.InvariantCulture);
                G = int.Parse(parts[1], CultureInfo.InvariantCulture);
                B = int.Parse(parts[2], CultureInfo.InvariantCulture);
            }
        }
    }

    internal sealed class DocEngine : IDisposable
    {
        // Object ids: pages are 1..PageCount; the catalog and the page tree have ids above any page.
        public const int RootId = 1000000;
        public const int PagesId = 1000001;
        private const int ChainBase = 2000000;

        private PdfDocument _pdf = new PdfDocument();
        private readonly Dictionary<int, string> _chains = new Dictionary<int, string>();
        private readonly List<string> _fonts = new List<string>();

        public readonly Box MediaBox = new Box(612, 792);
        public readonly Box Rect = new Box(612, 792);
        public readonly Rgb Color = new Rgb();
        public double HPos;
        public double VPos;
        public double FontSize = 10;
        /// <summary>
        /// Stored only: nothing in this stub reads the font number, so every text is drawn with
        /// PlainPdf's single resolved font, whereas ABCpdf uses the font whose id is set here.
        /// </summary>
        public int Font;
        public int Page;
        public bool HtmlPaged;
        public int HtmlTimeout = 15000;

        public string License
        {
            get { return "ABCpdf stand-in over PDFsharp (MIT); no ABCpdf licence installed"; }
        }

        /// <summary>
        /// Appends at the end, sized from MediaBox, and returns the 1-based page number without
        /// changing Page; ABCpdf returns the new page's object id.
        /// </summary>
        public int AddPage()
        {
            var page = _pdf.AddPage();
            page.Width = XUnit.FromPoint(MediaBox.Width);
            page.Height = XUnit.FromPoint(MediaBox.Height);
            return _pdf.PageCount;
        }

        /// <summary>
        /// Only records the name and returns its 1-based position in the list; no font is embedded,
        /// unlike ABCpdf, which adds a font object and returns its id.
        /// </summary>
        public int AddFont(string name)
        {
            _fonts.Add(name);
            return _fonts.Count;
        }

        private PdfPage CurrentPage()
        {
            if (_pdf.PageCount == 0) AddPage();
            int index = Page > 0 && Page <= _pdf.PageCount ? Page - 1 : 0;
            return _pdf.Pages[index];
        }

        private XRect TopLeftRect(PdfPage page)
        {
            double pageHeight = page.Height.Point;
            return new XRect(Rect.Left, pageHeight - Rect.Top, Rect.Width, Rect.Height);
        }

        /// <summary>Draws lines of text in Rect, placed by HPos/VPos; returns the text that did not fit.</summary>
        private string DrawText(string text, bool flow)
        {
            var page = CurrentPage();
            using (var gfx = XGraphics.FromPdfPage(page, XGraphicsPdfPageOptions.Append))
            {
                var font = PlainPdf.Font(FontSize);
                var area = TopLeftRect(page);
                var lines = PlainPdf.Wrap(gfx, text, font, Math.Max(area.Width, 1));
                double lineHeight = font.GetHeight();
                int fit = Math.Max(1, (int)Math.Floor(area.Height / lineHeight));
                int count = flow ? Math.Min(fit, lines.Count) : lines.Count;
                double y = area.Top + (area.Height - count * lineHeight) * Math.Max(0, Math.Min(1, VPos));
                var brush = new XSolidBrush(XColor.FromArgb(Color.R, Color.G, Color.B));
                for (int i = 0; i < count; i++)
                {
                    double w = gfx.MeasureString(lines[i], font).Width;
                    double x = area.Left + (area.Width - w) * Math.Max(0, Math.Min(1, HPos));
                    gfx.DrawString(lines[i], font, brush, new XRect(x, y, w + 1, lineHeight), XStringFormats.TopLeft);
                    y += lineHeight;
                }
                return count < lines.Count ? string.Join("\n", lines.GetRange(count, lines.Count - count)) : null;
            }
        }

        /// <summary>
        /// Returns the current page number, not the id of a new text object as ABCpdf does.
        /// </summary>
        public int AddText(string text)
        {
            DrawText(text ?? string.Empty, false);
            return CurrentPageId();
        }

        private int CurrentPageId()
        {
            return Page > 0 && Page <= _pdf.PageCount ? Page : 1;
        }

        /// <summary>HTML rendering stand-in: the page's text, tags stripped, flowed into Rect; the rest waits on a chain when paged.</summary>
        public int AddImageHtml(string html)
        {
            return Flow(PlainPdf.HtmlToText(html));
        }

        public int AddImageToChain(int id)
        {
            string rest;
            if (!_chains.TryGetValue(id, out rest) || rest == null) throw new ArgumentException("No HTML chain with id " + id);
            _chains.Remove(id);
            return Flow(rest);
        }

        public bool Chainable(int id)
        {
            string rest;
            return _chains.TryGetValue(id, out rest) && !string.IsNullOrEmpty(rest);
        }

        private int Flow(string text)
        {
            string rest = DrawText(text, true);
            if (!HtmlPaged) rest = null;
            int id = ChainBase + _chains.Count + 1;
            while (_chains.ContainsKey(id)) id++;
            _chains[id] = rest;
            return id;
        }

        /// <summary>Draws an image file or bitmap stretched over Rect on the current page.</summary>
        public int AddImage(Image image)
        {
            var page = CurrentPage();
            using (var ms = new MemoryStream())
            {
                image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                ms.Position = 0;
                using (var gfx = XGraphics.FromPdfPage(page, XGraphicsPdfPageOptions.Append))
                using (var ximg = XImage.FromStream(ms))
                {
                    gfx.DrawImage(ximg, TopLeftRect(page));
                }
            }
            return CurrentPageId();
        }

        /// <summary>
        /// Only the page tree id of the root is known here; ABCpdf can read values from any object
        /// in the document.
        /// </summary>
        public int GetInfoInt(int id, string type)
        {
            if (id == RootId && string.Equals(type, "Pages", StringComparison.OrdinalIgnoreCase)) return PagesId;
            throw new NotSupportedException("GetInfoInt(" + id + ", " + type + ") is not known to the stand-in");
        }

        /// <summary>
        /// Only /Rotate on a page or on the page tree is accepted, whereas ABCpdf can set any entry
        /// on any object.
        /// </summary>
        public void SetInfo(int id, string type, string value)
        {
            if (type != "/Rotate") throw new NotSupportedException("SetInfo(" + type + ") is not known to the stand-in");
            int angle = int.Parse(value, CultureInfo.InvariantCulture);
            if (id == PagesId)
            {
                // Set on the page tree: every page without a /Rotate of its own takes it.
                foreach (var page in _pdf.Pages)
                {
                    if (!page.Elements.ContainsKey("/Rotate")) page.Elements.SetInteger("/Rotate", angle);
                }
            }
            else if (id >= 1 && id <= _pdf.PageCount)
            {
                _pdf.Pages[id - 1].Elements.SetInteger("/Rotate", angle);
            }
            else throw new ArgumentException("No object with id " + id);
        }

        public void Read(byte[] data)
        {
            if (data == null || data.Length == 0) throw new ArgumentException("No data to read");
            Reset(PdfReader.Open(new MemoryStream(data), PdfDocumentOpenMode.Modify));
        }

        /// <summary>Reads a PDF; an RTF file (the Word/Office read modules) comes in as its text.</summary>
        public void ReadFile(string path, bool allowRtf)
        {
            var data = File.ReadAllBytes(path);
            if (allowRtf && data.Length > 5 && System.Text.Encoding.ASCII.GetString(data, 0, 5) == "{\\rtf")
            {
                data = PlainPdf.TextToPdf(PlainPdf.RtfToText(System.Text.Encoding.GetEncoding(1252).GetString(data)));
            }
            Read(data);
        }

        private void Reset(PdfDocument pdf)
        {
            _pdf = pdf;
            _chains.Clear();
            Page = 0;
            if (_pdf.PageCount > 0)
            {
                var first = _pdf.Pages[0];
                MediaBox.SetRect(0, 0, first.Width.Point, first.Height.Point);
                Rect.CopyFrom(MediaBox);
            }
        }

        public void Append(DocEngine other)
        {
            using (var src = PdfReader.Open(new MemoryStream(other.GetData()), PdfDocumentOpenMode.Import))
            {
                foreach (var page in src.Pages) _pdf.AddPage(page);
            }
        }

        public byte[] GetData()
        {
            using (var ms = new MemoryStream())
            {
                Save(ms);
                return ms.ToArray();
            }
        }

        public void Save(Stream stream)
        {
            // Saved through a copy so the document can still be changed and saved again.
            using (var ms = new MemoryStream())
            {
                _pdf.Save(ms, false);
                var bytes = ms.ToArray();
                stream.Write(bytes, 0, bytes.Length);
                _pdf = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify);
            }
        }

        public void Save(string path)
        {
            using (var fs = File.Create(path)) Save(fs);
        }

        public void Clear()
        {
            _pdf = new PdfDocument();
            _chains.Clear();
            _fonts.Clear();
            Page = 0;
        }

        public void Dispose()
        {
            if (_pdf != null) _pdf.Dispose();
            _pdf = null;
        }
    }
}
