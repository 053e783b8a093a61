/*
 * Burns black rectangles into a copy of an image and saves the result to a file. Rectangles
 * accumulate across calls until cleared, so each Redact applies every rectangle added since the
 * last clear. The original is first drawn at full size onto a new bitmap of the same pixel
 * dimensions, then each rectangle is filled over it.
 */
using System.Collections.Generic;
using System.Drawing;

namespace FENRIZA.Imaging
{
    public class ImageRedactor
    {
        List<RedactionAnnotation> ra = new List<RedactionAnnotation>();

        /// <summary>
        /// Arguments come in height, x, y, width order, unlike Rectangle's x, y, width, height
        /// order; all default to zero.
        /// </summary>
        public void AddRedactionAnnotation(int height = 0, int locX = 0, int locY = 0,int width = 0)
        {
            ra.Add(new RedactionAnnotation(height, locX, locY, width));       
        }

        public void ClearRedactionAnnotations()
        {
            ra.Clear();
        }

        public void Redact(global::System.Drawing.Image original, string destinationPath)
        {
            using (Bitmap bmp = new Bitmap(original.Width, original.Height))
            {
                using (Graphics gx = Graphics.FromImage(bmp))
                {
                    gx.DrawImage(original, 0, 0, original.Width, original.Height);
                    using (SolidBrush br = new SolidBrush(Color.Black))
                    {
                        foreach (var annotation in ra)
                        {
                            gx.FillRectangle(br, new Rectangle(annotation.LocationX, annotation.LocationY, annotation.Width, annotation.Height));
                        }
                    }
                }
                // Saving happens after the Graphics block ends, so all drawing is complete first.
                bmp.Save(destinationPath);
            }
        }
        internal class RedactionAnnotation
        {
            public int Height { get; set; }
            public int LocationX { get; set; }
            public int LocationY { get; set; }
            public int Width { get; set; }

            public RedactionAnnotation(int height, int locX, int locY, int width)
            {
                Height = height;
                LocationX = locX;
                LocationY = locY;
                Width = width;
            }

        }

    }
}
