// Stands in for Telerik.Web.UI.RadUpload: a file input whose files are read from Request.Files.
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public class RadUpload : WebControl
    {
        private UploadedFileCollection _files;

        public RadUpload() : base(HtmlTextWriterTag.Input) { }

        public UploadedFileCollection UploadedFiles
        {
            get
            {
                if (_files == null)
                {
                    _files = new UploadedFileCollection();
                    HttpFileCollection posted = Context == null ? null : Context.Request.Files;
                    if (posted != null)
                    {
                        string[] keys = posted.AllKeys;
                        for (int i = 0; i < keys.Length; i++)
                        {
                            HttpPostedFile f = posted[i];
                            if (keys[i] == UniqueID && f != null && !string.IsNullOrEmpty(f.FileName))
                                _files.Add(new UploadedFile(f));
                        }
                    }
                }
                return _files;
            }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Page != null && Page.Form != null) Page.Form.Enctype = "multipart/form-data";
        }

        /// <summary>
        /// Writes a single file input that takes several files, unlike Telerik, which renders rows
        /// of file inputs with add and remove buttons.
        /// </summary>
        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "file");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute("multiple", "multiple");
            base.AddAttributesToRender(writer);
        }
    }

    public class UploadedFile
    {
        private readonly HttpPostedFile _file;

        internal UploadedFile(HttpPostedFile file) { _file = file; }

        public string FileName { get { return _file.FileName; } }

        public Stream InputStream { get { return _file.InputStream; } }

        public void SaveAs(string fileName, bool overwrite)
        {
            if (!overwrite && File.Exists(fileName)) throw new IOException("The file '" + fileName + "' already exists.");
            _file.SaveAs(fileName);
        }
    }

    public class UploadedFileCollection : Collection<UploadedFile> { }
}
