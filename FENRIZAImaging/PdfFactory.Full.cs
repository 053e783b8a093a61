using Accusoft.ImagXpressSdk;
using System.IO;

namespace FENRIZA.Imaging
{
    public partial class PdfFactory
    {
        /// <summary>
        /// Converts the source file without segmenting it: the image as loaded (its first page)
        /// becomes one PDF page.
        /// </summary>
        /// <param name="fileName">input source file</param>
        private void PerformImageConversionFull(string fileName)
        {
            using (ImageXView view = new ImageXView())
            {
                view.Image = ImageX.FromFile(this.ImageXpress, fileName, 1);
                ProcessImagePage(view);
                view.Image.Dispose();
            }
        }

        /// <summary>
        /// Converts the source stream without segmenting it: the image as loaded (its first page)
        /// becomes one PDF page.
        /// </summary>
        /// <param name="stream">input source stream</param>
        private void PerformImageConversionFull(Stream stream)
        {
            using (ImageXView view = new ImageXView())
            {
                view.Image = ImageX.FromStream(this.ImageXpress, stream, 1);
                ProcessImagePage(view);
                view.Image.Dispose();
            }
        }
    }
}
