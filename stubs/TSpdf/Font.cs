// Stand-in for the TSpdf PDF API's fonts (namespace TSpdf.Kernel.Font), which no registry serves:
// only the members that telsaNo calls. The fourteen standard PDF fonts come from
// iTextSharp.LGPLv2.Core.
using iTextSharp.text.pdf;

namespace TSpdf.Kernel.Font
{
    public class PdfFont
    {
        internal PdfFont(BaseFont font) { Font = font; }

        internal BaseFont Font { get; }
    }

    public static class PdfFontFactory
    {
        /// <summary>Creates one of the fourteen standard PDF fonts by its name ("Times-Roman", ...).</summary>
        public static PdfFont CreateFont(string fontName)
        {
            return new PdfFont(BaseFont.CreateFont(fontName, BaseFont.CP1252, BaseFont.NOT_EMBEDDED));
        }
    }
}
