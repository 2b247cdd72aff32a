// Stand-in for the TSpdf PDF API's geometry (namespace TSpdf.Kernel.Geom), which no registry
// serves: only the members that telsaNo calls. It holds the size of an area in PDF points.
namespace TSpdf.Kernel.Geom
{
    public class Rectangle
    {
        private readonly iTextSharp.text.Rectangle rect;

        public Rectangle(float x, float y, float width, float height)
        {
            rect = new iTextSharp.text.Rectangle(x, y, x + width, y + height);
        }

        public float GetWidth() { return rect.Width; }

        public float GetHeight() { return rect.Height; }
    }
}
