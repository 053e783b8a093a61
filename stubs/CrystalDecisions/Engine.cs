// Stands in for Crystal Reports for .NET (CrystalDecisions.CrystalReports.Engine): a plain report renderer that exports the data and formula values it was given.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Net;
using System.Text;
using System.Web;
using CrystalDecisions.Shared;
using StandIn;

namespace CrystalDecisions.CrystalReports.Engine
{
    /// <summary>
    /// A report: Load keeps the .rpt path (the report layout itself is not read), SetDataSource keeps
    /// the table, formula fields keep their text; exports write these as a plain PDF, HTML or RTF page.
    /// </summary>
    public class ReportDocument : Component
    {
        private readonly DataDefinition _dataDefinition = new DataDefinition();
        private readonly Subreports _subreports = new Subreports();
        private readonly ReportDefinition _reportDefinition = new ReportDefinition();
        private string _path;
        private DataTable _data;

        public DataDefinition DataDefinition { get { return _dataDefinition; } }
        public Subreports Subreports { get { return _subreports; } }
        public ReportDefinition ReportDefinition { get { return _reportDefinition; } }

        public void Load(string filename, OpenReportMethod openMethod)
        {
            if (!File.Exists(filename)) throw new FileNotFoundException("Load report failed: " + filename, filename);
            _path = filename;
        }

        public void SetDataSource(DataTable dataTable)
        {
            _data = dataTable;
        }

        public ReportDocument OpenSubreport(string subreportName)
        {
            return _subreports[subreportName];
        }

        /// <summary>The data was handed over with SetDataSource, so there is nothing to fetch again.</summary>
        public void Refresh()
        {
        }

        public Stream ExportToStream(ExportFormatType formatType)
        {
            return new MemoryStream(Render(formatType));
        }

        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            var dir = Path.GetDirectoryName(fileName);
            if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
            File.WriteAllBytes(fileName, Render(formatType));
        }

        public void Export(ExportOptions options)
        {
            if (options.ExportDestinationType != ExportDestinationType.DiskFile)
                throw new NotSupportedException("Only disk file exports are known to the stand-in");
            ExportToDisk(options.ExportFormatType, ((DiskFileDestinationOptions)options.ExportDestinationOptions).DiskFileName);
        }

        public void ExportToHttpResponse(ExportFormatType formatType, HttpResponse response, bool asAttachment, string attachmentName)
        {
            var bytes = Render(formatType);
            response.Clear();
            SharedUtils.SetResponseContent(response, formatType, asAttachment, attachmentName);
            // The bytes are written and the method returns with the response still open, whereas
            // Crystal Reports' own ExportToHttpResponse also ends the response after writing.
            response.BinaryWrite(bytes);
        }

        public void Close()
        {
            _data = null;
            _path = null;
        }

        private byte[] Render(ExportFormatType formatType)
        {
            if (_path == null) throw new InvalidOperationException("Load report failed: no report loaded");
            switch (formatType)
            {
                case ExportFormatType.PortableDocFormat:
                    return PlainPdf.TextToPdf(ToText());
                case ExportFormatType.HTML32:
                case ExportFormatType.HTML40:
                // Excel gets the same HTML page as HTML32 and HTML40 in this stub, not the Excel
                // workbook that Crystal Reports writes.
                case ExportFormatType.Excel:
                    return Encoding.UTF8.GetBytes(ToHtml());
                case ExportFormatType.RichText:
                case ExportFormatType.WordForWindows:
                    return Encoding.GetEncoding(1252).GetBytes(ToRtf(ToText()));
                default:
                    throw new NotSupportedException("Export format " + formatType + " is not known to the stand-in");
            }
        }

        private string Title { get { return Path.GetFileNameWithoutExtension(_path); } }

        private string ToText()
        {
            var sb = new StringBuilder();
            sb.AppendLine(Title);
            foreach (FormulaFieldDefinition f in _dataDefinition.FormulaFields)
                sb.AppendLine(f.Name + ": " + f.Value);
            if (_data != null)
            {
                var cols = new List<string>();
                foreach (DataColumn c in _data.Columns) cols.Add(c.ColumnName);
                sb.AppendLine().AppendLine(string.Join(" | ", cols));
                foreach (DataRow row in _data.Rows)
                {
                    var cells = new List<string>();
                    foreach (var v in row.ItemArray) cells.Add(Convert.ToString(v));
                    sb.AppendLine(string.Join(" | ", cells));
                }
            }
            return sb.ToString();
        }

        private string ToHtml()
        {
            var sb = new StringBuilder();
            sb.Append("<html><head><title>").Append(WebUtility.HtmlEncode(Title)).Append("</title></head><body>");
            sb.Append("<h3>").Append(WebUtility.HtmlEncode(Title)).Append("</h3>");
            if (_dataDefinition.FormulaFields.Count > 0)
            {
                sb.Append("<table>");
                foreach (FormulaFieldDefinition f in _dataDefinition.FormulaFields)
                    sb.Append("<tr><th>").Append(WebUtility.HtmlEncode(f.Name)).Append("</th><td>").Append(WebUtility.HtmlEncode(f.Value)).Append("</td></tr>");
                sb.Append("</table>");
            }
            if (_data != null)
            {
                sb.Append("<table border=\"1\"><tr>");
                foreach (DataColumn c in _data.Columns) sb.Append("<th>").Append(WebUtility.HtmlEncode(c.ColumnName)).Append("</th>");
                sb.Append("</tr>");
                foreach (DataRow row in _data.Rows)
                {
                    sb.Append("<tr>");
                    foreach (var v in row.ItemArray) sb.Append("<td>").Append(WebUtility.HtmlEncode(Convert.ToString(v))).Append("</td>");
                    sb.Append("</tr>");
                }
                sb.Append("</table>");
            }
            return sb.Append("</body></html>").ToString();
        }

        private static string ToRtf(string text)
        {
            var sb = new StringBuilder("{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 Arial;}}\\f0\\fs20 ");
            foreach (var ch in text.Replace("\r\n", "\n"))
            {
                if (ch == '\n') sb.Append("\\par\n");
                else if (ch == '\\' || ch == '{' || ch == '}') sb.Append('\\').Append(ch);
                else if (ch > 127) sb.Append("\\u").Append((int)(short)ch).Append('?');
                else sb.Append(ch);
            }
            return sb.Append('}').ToString();
        }
    }

    /// <summary>A report class generated from a .rpt embedded as a resource.</summary>
    public class ReportClass : ReportDocument
    {
        public virtual string ResourceName { get; set; }
    }

    public class DataDefinition
    {
        private readonly FormulaFieldDefinitions _formulaFields = new FormulaFieldDefinitions();

        public FormulaFieldDefinitions FormulaFields { get { return _formulaFields; } }
    }

    /// <summary>The report's formula fields; a field named by the caller is added on first use.</summary>
    public class FormulaFieldDefinitions : IEnumerable
    {
        private readonly List<FormulaFieldDefinition> _fields = new List<FormulaFieldDefinition>();

        public int Count { get { return _fields.Count; } }

        /// <summary>
        /// An unknown name adds a new, empty field here, whereas Crystal Reports throws for a
        /// formula name that the report does not define.
        /// </summary>
        public FormulaFieldDefinition this[string fieldName]
        {
            get
            {
                var field = _fields.Find(f => string.Equals(f.Name, fieldName, StringComparison.OrdinalIgnoreCase));
                if (field == null)
                {
                    field = new FormulaFieldDefinition(fieldName);
                    _fields.Add(field);
                }
                return field;
            }
        }

        public IEnumerator GetEnumerator() { return _fields.GetEnumerator(); }
    }

    public class FormulaFieldDefinition
    {
        internal FormulaFieldDefinition(string name) { Name = name; }

        public string Name { get; private set; }

        /// <summary>Formula text, e.g. a quoted string literal "value".</summary>
        public string Text { get; set; }

        /// <summary>The shown value: a quoted literal without its quotes (doubled quotes made single).</summary>
        internal string Value
        {
            get
            {
                var t = Text ?? string.Empty;
                if (t.Length >= 2 && t[0] == '"' && t[t.Length - 1] == '"') return t.Substring(1, t.Length - 2).Replace("\"\"", "\"");
                return t;
            }
        }
    }

    /// <summary>The subreports a report holds: the stand-in reads no report layout, so there are none to find.</summary>
    public class Subreports
    {
        public int Count { get { return 0; } }

        public ReportDocument this[string name]
        {
            get { throw new ArgumentException("Invalid subreport name: " + name); }
        }
    }

    public class ReportDefinition
    {
        private readonly Sections _sections = new Sections();

        public Sections Sections { get { return _sections; } }
    }

    public class Sections
    {
        private readonly List<Section> _sections = new List<Section>();

        /// <summary>
        /// The list is never filled, so every index throws ArgumentOutOfRangeException; Crystal
        /// Reports instead lists the sections of the loaded report's layout.
        /// </summary>
        public Section this[int index] { get { return _sections[index]; } }
    }

    public class Section
    {
    }
}
