/*
 * Holds a named paper size in points, which GetPageSize in Utilities matches against an image's
 * computed size.
 */
namespace FENRIZA.Imaging
{
    public class Paper
    {
        public string Name { get; set; }

        public int Width { get; set; }

        public int Height { get; set; }

        public Paper(string name, int width, int height)
        {
            this.Name = name;
            this.Width = width;
            this.Height = height;
        }
    }
}
