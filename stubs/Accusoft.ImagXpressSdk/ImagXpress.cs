// Stands in for Accusoft ImagXpress (Accusoft.ImagXpressSdk): loading image pages and their size/resolution, over System.Drawing.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Accusoft.ImagXpressSdk
{
    public class ImagXpress : IDisposable
    {
        private readonly Licensing _licensing = new Licensing();

        public Licensing Licensing { get { return _licensing; } }

        public void Dispose() { }
    }

    /// <summary>The stand-in has no licensing of its own: unlock codes are not checked and unlock nothing.</summary>
    public class Licensing
    {
        public LicenseEditionType LicenseEditionChoice { get; set; }

        public void UnlockRuntime(int code1, int code2, int code3, int code4) { }
    }

    public enum LicenseEditionType
    {
        ImagXpressProfessional
    }

    public class ImageX : IDisposable
    {
        private Bitmap _bitmap;
        private readonly Resolution _resolution;

        private ImageX(Bitmap bitmap)
        {
            _bitmap = bitmap;
            _resolution = new Resolution(bitmap);
        }

        /// <summary>Number of pages (frames) in an image file; 1 for single-page formats.</summary>
        public static int NumPages(ImagXpress imagXpress, string fileName)
        {
            using (var image = Image.FromFile(fileName)) return PageCount(image);
        }

        /// <summary>Loads one page; pageNumber counts from 1.</summary>
        public static ImageX FromFile(ImagXpress imagXpress, string fileName, int pageNumber)
        {
            using (var image = Image.FromFile(fileName)) return FromPage(image, pageNumber);
        }

        /// <summary>Loads one page from the start of the stream; pageNumber counts from 1.</summary>
        public static ImageX FromStream(ImagXpress imagXpress, Stream stream, int pageNumber)
        {
            if (stream.CanSeek) stream.Position = 0;
            using (var image = Image.FromStream(stream)) return FromPage(image, pageNumber);
        }

        private static int PageCount(Image image)
        {
            foreach (var id in image.FrameDimensionsList)
            {
                if (id == FrameDimension.Page.Guid) return image.GetFrameCount(FrameDimension.Page);
            }
            return 1;
        }

        private static ImageX FromPage(Image image, int pageNumber)
        {
            int pages = PageCount(image);
            if (pageNumber < 1 || pageNumber > pages) throw new ArgumentOutOfRangeException("pageNumber", "The image has " + pages + " page(s)");
            if (pages > 1) image.SelectActiveFrame(FrameDimension.Page, pageNumber - 1);
            var copy = new Bitmap(image);
            copy.SetResolution(image.HorizontalResolution, image.VerticalResolution);
            return new ImageX(copy);
        }

        public int Width { get { return _bitmap.Width; } }
        public int Height { get { return _bitmap.Height; } }
        public Resolution Resolution { get { return _resolution; } }

        public Bitmap ToBitmap(bool useDib)
        {
            var copy = new Bitmap(_bitmap);
            copy.SetResolution(_bitmap.HorizontalResolution, _bitmap.VerticalResolution);
            return copy;
        }

        public void Dispose()
        {
            if (_bitmap != null) _bitmap.Dispose();
            _bitmap = null;
        }
    }

    public class Resolution
    {
        private readonly float _dpiX;
        private readonly float _dpiY;

        internal Resolution(Bitmap bitmap)
        {
            _dpiX = bitmap.HorizontalResolution;
            _dpiY = bitmap.VerticalResolution;
            Units = GraphicsUnit.Inch;
        }

        public GraphicsUnit Units { get; set; }

        /// <summary>Dots per unit; only inches are known to the stand-in.</summary>
        public SizeF Dimensions
        {
            get
            {
                if (Units != GraphicsUnit.Inch) throw new NotSupportedException("Resolution units other than inches are not known to the stand-in");
                return new SizeF(_dpiX, _dpiY);
            }
        }
    }

    /// <summary>
    /// A plain holder for one image with nothing to show, whereas ImagXpress's ImageXView is a
    /// Windows Forms control that displays the image.
    /// </summary>
    public class ImageXView : IDisposable
    {
        public ImageX Image { get; set; }

        public void Dispose() { }
    }
}
