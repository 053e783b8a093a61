using System;
using Accusoft.ImagXpressSdk;
using WebSupergoo.ABCpdf9;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;

namespace FENRIZA.Imaging
{
    /// <summary>
    /// Implementation of the Imaging Factory for PDF operations.
    /// </summary>
    /// <remarks>
    /// * can append PDF's. Uses the ABCpdf Doc API to append pages.
    /// * Can segment image file types into pages. Accomplished by using ImagXpress to handle image conversions, 
    ///   and the ABCpdf Doc API to append to the final PDF document.
    /// * Instantiation creates a new in-memory Doc and a new ImagXpress object. 
    ///   They have Public getters, Private setters and will be allocated only on demand. Call Dispose to release these objects.
    /// </remarks>
    /// <example>
    /// Client calls:
    /// <code>
    /// using (PdfFactory p = new PdfFactory())
    /// {
    ///   p.AppendFromFile("c:\1ac7dcb5-b2f8-464e-8196-97c78c2356f8.tif");
    /// }
    ///
    /// using (PdfFactory p = new PdfFactory())
    /// {
    ///   p.AppendFromByteArray(b, "TIF", 1);
    /// }
    /// </code>
    /// </example>
    public partial class PdfFactory : IImageFactory<Doc>
    {
        #region Private/Protected Fields
        /// <summary>
        /// _imageXpress is the image processing engine and lazy initialized locally,
        /// see ImageXpress property getter
        /// </summary>
        private ImagXpress _imageXpress = null;
        /// <summary>
        /// _imageResult is the ABCpdf document object to hold intermediate and final
        /// results. It is lazy initialized and created on first call to property
        /// ImageResult
        /// </summary>
        /// <see cref="ImageResult"></see>
        private Doc _imageResult = null;
        /// <summary>
        /// Tracks if the object has been disposed
        /// </summary>
        private bool _isDisposed = false;


        #endregion


        #region Public Properties
        /// <summary>
        /// lazy initialized ABCpdf9.Doc object. This Doc object holds the final result of
        /// AppendFromFile, AppendFromStream and AppendFromByteArray.
        /// </summary>
        public Doc ImageResult
        {
            get
            {
                if ((_imageResult == null) && (!_isDisposed))
                {
                    // Never recreated after Dispose, so callers get null once the factory is
                    // disposed.
                    _imageResult = Utilities.CreatePDFDocument();
                }

                return _imageResult;
            }
            private set { _imageResult = value; }
        }

        /// <summary>
        /// lazy initialized ImageXpress object. This ImageXpress object is used for its image conversion API.
        /// </summary>
        public ImagXpress ImageXpress
        {
            get
            {
                if ((_imageXpress == null) && (!_isDisposed))
                {
                    _imageXpress = Utilities.CreateImageXPress();
                }

                return _imageXpress;
            }
            private set { _imageXpress = value; }
        }
        #endregion


        #region Implementation of IImageFactory

        /// <summary>
        /// Dispose and release resources
        /// </summary>
        public void Dispose()
        {
            // Set first so the lazy getters cannot allocate new objects while or after resources
            // are released.
            _isDisposed = true;
            if (_imageResult != null)
            {
                _imageResult.Dispose();
                _imageResult = null;
            }
            if (_imageXpress != null)
            {
                _imageXpress.Dispose();
                _imageXpress = null;
            }
        }
        /// <summary>
        /// Appends a file onto the PDF document. The source file can be in PDF or any image format natively supported by 
        /// ImageXpress.
        /// </summary>
        /// <param name="fileName"></param>
        public void AppendFromFile(string fileName)
        {
            // Missing files and calls after Dispose are ignored silently rather than throwing.
            if (_isDisposed) { return ; }
            if (File.Exists(fileName))
            {
                // Only a lowercase-compared "pdf" extension is merged as PDF; every other
                // extension, or none, goes through ImagXpress.
                if (Utilities.GetExtensionFromFileName(fileName).ToLower() == "pdf")
                {
                    MergePDF(fileName);
                }
                else
                {
                    using (FileStream stream = File.OpenRead(fileName))
                    {
                        // Page count comes from ImagXpress for the file, so the stream overload is
                        // always paged here.
                        PerformImageConversion(stream, ImageX.NumPages(this.ImageXpress, fileName));
                    }
                }
            }

        }

        /// <summary>
        /// Appends from a byte array.
        /// </summary>
        /// <param name="image"></param>
        /// <param name="ext"></param>
        /// <param name="numOfPages"></param>
        public void AppendFromByteArray(byte[] image, string ext, int? numOfPages = null)
        {
            if (_isDisposed) { return ; }
            if (image != null && image.Length > 0)
            {
                // The MemoryStream is not disposed; it holds only managed memory.
                AppendFromStream(new MemoryStream(image), ext, numOfPages);
            }
        }
        /// <summary>
        /// Appends from a stream source
        /// </summary>
        /// <param name="image"></param>
        /// <param name="ext"></param>
        /// <param name="numOfPages"></param>
        public void AppendFromStream(Stream image, string ext, int? numOfPages = null)
        {
            if (_isDisposed) { return ; }
            if (image != null)
            {
                if (image.CanRead && image.Length > 0)
                {
                    // Unlike AppendFromFile, this comparison is case sensitive, so "PDF" is
                    // treated as an image.
                    if (ext == "pdf")
                    {
                        MergePDF(image);
                    }
                    else
                    {
                        // Without a page count nothing is appended; the paged path is the only
                        // conversion used from here.
                        if (numOfPages.HasValue)
                        {
                            PerformImageConversion(image, numOfPages.Value);
                        }
                    }
                }
            }
        }

        #endregion
        #region Private Methods
        /// <summary>
        /// Performs conversion against a given file.
        /// </summary>
        /// <param name="fileName">input source file</param>
        /// <param name="numOfPages">Nullable, >0 indicates system should segment the input file into pages</param>
        private void PerformImageConversion(string fileName, int? numOfPages = null)
        {
            // Null or zero pages selects the whole-image conversion; a positive count reads each
            // page by index.
            if (numOfPages != null && numOfPages.Value > 0)
            {
                PerformImageConversionPaged(fileName, numOfPages.Value);
            }
            else
            {
                PerformImageConversionFull(fileName);
            }
        }
        /// <summary>
        /// Performs conversion against a given stream.
        /// </summary>
        /// <param name="stream">input source stream</param>
        /// <param name="numOfPages">Nullable, >0 indicates system should segment the input file into pages</param>
        private void PerformImageConversion(Stream stream, int? numOfPages = null)
        {
            if (numOfPages != null && numOfPages.Value > 0)
            {
                PerformImageConversionPaged(stream, numOfPages.Value);
            }
            else
            {
                PerformImageConversionFull(stream);
            }
        }
        /// <summary>
        /// Segments the source file into pages, and iterates thru each page to perform conversion
        /// and appending both.
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="numOfPages"></param>
        private void PerformImageConversionPaged(string fileName, int numOfPages)
        {
            ImageXView view = null;

            // Page indexes are one-based here, 1 to numOfPages.
            for (int i = 1; i <= numOfPages; i++)
            {
                view = new ImageXView();
                view.Image = ImageX.FromFile(this.ImageXpress, fileName, i);
                ProcessImagePage(view);
                // View and image are disposed each iteration so only one decoded page is held at a
                // time.
                if (view != null)
                {
                    if (view.Image != null)
                    {
                        view.Image.Dispose();
                    }
                    view.Dispose();
                }
            }
        }

        /// <summary>
        /// Segments the source file into pages, and iterates thru each page to perform conversion
        /// and appending both.
        /// </summary>
        /// <param name="stream"></param>
        /// <param name="numOfPages"></param>
        private void PerformImageConversionPaged(Stream stream, int numOfPages)
        {
            ImageXView view = null;
            for (int i = 1; i <= numOfPages; i++)
            {
                view = new ImageXView();
                // The same stream is reread for every page index, so it must remain open and
                // seekable for the whole loop.
                view.Image = Accusoft.ImagXpressSdk.ImageX.FromStream(this.ImageXpress, stream,i);
                ProcessImagePage(view);
                if (view != null)
                {
                    if (view.Image != null)
                    {
                        view.Image.Dispose();
                    }
                    view.Dispose();
                }
            }
        }
        /// <summary>
        /// Subroutine of PerformImageConversionPaged. This method performs the conversion and appending operation
        /// against the page in the given ImageXView
        /// </summary>
        /// <param name="view"></param>
        private void ProcessImagePage(ImageXView view)
        {
            // MediaBox and Rect must be set before AddPage so the new page takes that size and the
            // image fills it.
            ImageResult.MediaBox.String = Utilities.GetPageSize(view);
            // Copying the MediaBox string makes the drawing rect cover the full page.
            ImageResult.Rect.String = ImageResult.MediaBox.String;
            ImageResult.Page = ImageResult.AddPage();

            // The bitmap is disposed after AddImageBitmap, once ABCpdf has taken the image into
            // the document.
            using (Bitmap bitmap = view.Image.ToBitmap(true))
            {
                ImageResult.AddImageBitmap(bitmap, true);
            }
        }

        /// <summary>
        /// Append PDF to current document in memory in progress. Uses Doc ABCpdf API to merge documents.
        /// </summary>
        /// <param name="fileName"></param>
        private void MergePDF(string fileName)
        {
            // The temporary Doc is disposed after Append, so the appended pages must not depend on
            // it staying open.
            using (Doc doc = Utilities.CreatePDFDocument())
            {
                doc.Read(fileName);
                ImageResult.Append(doc);
            }

        }
        /// <summary>
        /// Append PDF document to the curernt document in memory in progress. Uses Doc ABCpdf API to merge documents.
        /// </summary>
        /// <param name="stream"></param>
        private void MergePDF(Stream stream)
        {
            using (Doc doc = Utilities.CreatePDFDocument())
            {
                doc.Read(stream);
                ImageResult.Append(doc);
            }

        }

        #endregion

    }
}
