// Stands in for the text layout of the document/report renderers (ABCpdf, Crystal Reports, Aspose.Words): plain text onto PDFsharp pages.
// Compiled into each stand-in that needs it (linked source), so each assembly keeps its own internal copy.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace StandIn
{
    /// <summary>Gives PDFsharp one TrueType font from the machine for every family asked for.</summary>
    internal sealed class FileFontResolver : IFontResolver
    {
        private const string FaceName = "standin-regular";
        private static readonly string[] Preferred = { "DejaVuSans.ttf", "LiberationSans-Regular.ttf", "arial.ttf", "Arial.ttf" };
        private byte[] _font;

        public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
        {
            // Bold and italic are ignored as well as the family, so styled text comes out in the
            // one regular face, whereas PDFsharp passes them so that a resolver can pick a bold or
            // italic face.
            return new FontResolverInfo(FaceName);
        }

        public byte[] GetFont(string faceName)
        {
            if (_font == null)
            {
                _font = File.ReadAllBytes(FindFontFile());
            }
            return _font;
        }

        private static string FindFontFile()
        {
            var dirs = new List<string>
            {
                Environment.GetFolderPath(Environment.SpecialFolder.Fonts),
                "/usr/share/fonts", "/usr/local/share/fonts",
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts")
            };
            var found = new List<string>();
            foreach (var dir in dirs)
            {
                if (string.IsNullOrEmpty(dir) || !Directory.Exists(dir)) continue;
                try { found.AddRange(Directory.GetFiles(dir, "*.ttf", SearchOption.AllDirectories)); }
                catch (IOException) { }
                catch (UnauthorizedAccessException) { }
            }
            foreach (var name in Preferred)
            {
                var hit = found.Find(f => string.Equals(Path.GetFileName(f), name, StringComparison.OrdinalIgnoreCase));
                if (hit != null) return hit;
            }
            if (found.Count > 0) return found[0];
            throw new InvalidOperationException("No TrueType font (.ttf) found on this machine for PDF text.");
        }
    }

    internal static class PlainPdf
    {
        private static readonly object FontLock = new object();

        public static void EnsureFonts()
        {
            lock (FontLock)
            {
                if (GlobalFontSettings.FontResolver == null)
                {
                    GlobalFontSettings.FontResolver = new FileFontResolver();
                }
            }
        }

        public static XFont Font(double size)
        {
            EnsureFonts();
            // The family name is only handed to the resolver above, so text is measured and drawn
            // with whichever machine font it found, not with the named font.
            return new XFont("Verdana", size <= 0 ? 10 : size);
        }

        /// <summary>Breaks text into lines that fit width, at spaces where it can.</summary>
        public static List<string> Wrap(XGraphics gfx, string text, XFont font, double width)
        {
            var lines = new List<string>();
            foreach (var para in (text ?? string.Empty).Replace("\r\n", "\n").Replace('\r', '\n').Split('\n'))
            {
                var line = string.Empty;
                foreach (var word in para.Split(' '))
                {
                    var candidate = line.Length == 0 ? word : line + " " + word;
                    if (line.Length > 0 && gfx.MeasureString(candidate, font).Width > width)
                    {
                        lines.Add(line);
                        line = word;
                    }
                    else
                    {
                        line = candidate;
                    }
                    while (line.Length > 1 && gfx.MeasureString(line, font).Width > width)
                    {
                        int cut = line.Length - 1;
                        while (cut > 1 && gfx.MeasureString(line.Substring(0, cut), font).Width > width) cut--;
                        lines.Add(line.Substring(0, cut));
                        line = line.Substring(cut);
                    }
                }
                lines.Add(line);
            }
            return lines;
        }

        /// <summary>Writes text onto Letter pages with one-inch margins, as many pages as it takes.</summary>
        public static byte[] TextToPdf(string text, double fontSize = 10)
        {
            var doc = new PdfDocument();
            var font = Font(fontSize);
            List<string> lines = null;
            int next = 0;
            do
            {
                var page = doc.AddPage();
                // Every page is Letter with one-inch margins, whatever page size or margins the
                // RTF source declares.
                page.Width = XUnit.FromPoint(612);
                page.Height = XUnit.FromPoint(792);
                using (var gfx = XGraphics.FromPdfPage(page))
                {
                    if (lines == null) lines = Wrap(gfx, text, font, 612 - 144);
                    double lineHeight = font.GetHeight();
                    double y = 72;
                    while (next < lines.Count && y + lineHeight <= 792 - 72)
                    {
                        gfx.DrawString(lines[next], font, XBrushes.Black, new XRect(72, y, 612 - 144, lineHeight), XStringFormats.TopLeft);
                        y += lineHeight;
                        next++;
                    }
                }
            } while (next < lines.Count);
            using (var ms = new MemoryStream())
            {
                doc.Save(ms, false);
                return ms.ToArray();
            }
        }

        /// <summary>The readable text of an HTML page: tags dropped, block ends as line breaks, entities decoded.</summary>
        public static string HtmlToText(string html)
        {
            var s = html ?? string.Empty;
            s = Regex.Replace(s, @"<(script|style|head)\b.*?</\1\s*>", string.Empty, RegexOptions.IgnoreCase | RegexOptions.Singleline);
            s = Regex.Replace(s, @"<!--.*?-->", string.Empty, RegexOptions.Singleline);
            s = Regex.Replace(s, @"\s+", " ");
            // Tables lose their layout: row ends become line breaks and cells become single
            // spaces, with no column alignment, and images are dropped, unlike the renderers that
            // lay out the page.
            s = Regex.Replace(s, @"<\s*(br|/p|/div|/tr|/h[1-6]|/li|/table|/title)\b[^>]*>", "\n", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"<\s*(td|th)\b[^>]*>", " ", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"<[^>]*>", string.Empty);
            s = WebUtility.HtmlDecode(s);
            s = Regex.Replace(s, @"[ \t\u00A0]+", " ");
            s = Regex.Replace(s, @" ?\n ?", "\n");
            return Regex.Replace(s, @"\n{3,}", "\n\n").Trim();
        }

        /// <summary>The plain text of an RTF document: control words dropped, \par as line breaks, \'hh and \u escapes decoded.</summary>
        public static string RtfToText(string rtf)
        {
            var sb = new StringBuilder();
            var skip = new Stack<bool>();
            bool skipping = false;
            int ucSkip = 1, pendingSkip = 0;
            // Groups opened by these words are skipped whole, so headers, footers, pictures,
            // embedded objects and field instructions never reach the text, unlike a Word import,
            // which keeps them.
            var destinations = new HashSet<string> { "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "headerl", "headerr", "footerl", "footerr", "object", "themedata", "colorschememapping", "latentstyles", "datastore", "listtable", "listoverridetable", "rsidtbl", "generator", "xmlnstbl", "mmathPr", "fldinst" };
            int i = 0;
            while (i < rtf.Length)
            {
                char c = rtf[i];
                if (c == '{') { skip.Push(skipping); i++; continue; }
                if (c == '}') { skipping = skip.Count > 0 && skip.Pop(); i++; continue; }
                if (c == '\\')
                {
                    i++;
                    if (i >= rtf.Length) break;
                    char n = rtf[i];
                    if (n == '\\' || n == '{' || n == '}') { if (!skipping) sb.Append(n); i++; continue; }
                    if (n == '*') { skipping = true; i++; continue; }
                    if (n == '\'')
                    {
                        if (i + 2 < rtf.Length)
                        {
                            int code;
                            // Every hex escape is decoded as code page 1252, even when the
                            // document declares another code page with \ansicpg, which RTF readers
                            // honour.
                            if (!skipping && pendingSkip == 0 && int.TryParse(rtf.Substring(i + 1, 2), System.Globalization.NumberStyles.HexNumber, null, out code))
                                sb.Append(Encoding.GetEncoding(1252).GetString(new[] { (byte)code }));
                            else if (pendingSkip > 0) pendingSkip--;
                        }
                        i += 3;
                        continue;
                    }
                    if (!char.IsLetter(n))
                    {
                        if (!skipping && n == '~') sb.Append('\u00A0');
                        if (!skipping && (n == '\n' || n == '\r')) sb.Append('\n');
                        i++;
                        continue;
                    }
                    int start = i;
                    while (i < rtf.Length && char.IsLetter(rtf[i])) i++;
                    string word = rtf.Substring(start, i - start);
                    int numStart = i;
                    if (i < rtf.Length && (rtf[i] == '-' || char.IsDigit(rtf[i]))) { i++; while (i < rtf.Length && char.IsDigit(rtf[i])) i++; }
                    string num = rtf.Substring(numStart, i - numStart);
                    if (i < rtf.Length && rtf[i] == ' ') i++;
                    if (destinations.Contains(word)) { skipping = true; continue; }
                    if (skipping) continue;
                    switch (word)
                    {
                        case "par": case "line": case "row": case "sect": case "page": sb.Append('\n'); break;
                        case "tab": case "cell": sb.Append('\t'); break;
                        case "uc": int.TryParse(num, out ucSkip); break;
                        case "u":
                            int u;
                            if (int.TryParse(num, out u)) { sb.Append((char)(u < 0 ? u + 65536 : u)); pendingSkip = ucSkip; }
                            break;
                    }
                    continue;
                }
                if (c == '\r' || c == '\n') { i++; continue; }
                if (!skipping)
                {
                    if (pendingSkip > 0) pendingSkip--;
                    else sb.Append(c);
                }
                i++;
            }
            return sb.ToString().Trim();
        }
    }
}
