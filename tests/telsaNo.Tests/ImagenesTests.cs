/*
 * Tests the signature-stamp bitmap builder and the image helpers of telsaNo.Imagenes against real
 * pixels. Relleno makes solid ARGB bitmaps as input, and Pintados counts the non-transparent
 * pixels in a region, so each assertion says where ink must or must not land. The stamp tests pass
 * a 72 x 36 point rectangle and expect a 600 x 300 bitmap at 600 dpi. Texts are placed by corner,
 * offset, rotation and alignment, and fonts come from an installed name or from bytes. An unknown
 * font is rejected with an exception.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using telsaNo;
using Xunit;

namespace telsaNo.Tests
{
    public class ImagenesTests
    {
        // fonts-dejavu-core: DejaVu Sans is installed; DejaVu Serif's file is handed over as bytes
        // (libgdiplus draws such a font's glyphs as boxes, and none when rotated).
        private const string Fuentes = "/usr/share/fonts/truetype/dejavu/";

        /// <summary>
        /// A solid bitmap of one colour in 32-bit ARGB, so a transparent fill keeps alpha 0 and
        /// counts as unpainted.
        /// </summary>
        private static Bitmap Relleno(int ancho, int alto, Color color)
        {
            var bmp = new Bitmap(ancho, alto, PixelFormat.Format32bppArgb);
            using (var g = Graphics.FromImage(bmp)) g.Clear(color);
            return bmp;
        }

        // Painted pixels of bmp whose coordinates pass dentro.
        private static int Pintados(Bitmap bmp, System.Func<int, int, bool> dentro)
        {
            int n = 0;
            for (int y = 0; y < bmp.Height; y++)
                for (int x = 0; x < bmp.Width; x++)
                    if (dentro(x, y) && bmp.GetPixel(x, y).A > 0) n++;
            return n;
        }

        [Fact]
        public void CrearBitMapFirmas_ColocaTextosEImagenEnSusEsquinas()
        {
            var textos = new List<DatosTextos> {
                new DatosTextos { NombreFuente = "FuenteFirma", texto = "AB", size = 10, colorTexto = Brushes.Black,
                    PosicionEsquina = Enums.EsquinaEnum.SUPERIOR_IZQUIERDA, distanciaX = 10, distanciaY = 10 },
                new DatosTextos { NombreFuente = "DejaVu Sans", texto = "CD", size = 10, colorTexto = Brushes.Black,
                    PosicionEsquina = Enums.EsquinaEnum.SUPERIOR_DERECHA, anguloRotacion = 180, distanciaX = 10, distanciaY = 10 } };
            var fuentes = new List<DatosFuente> {
                new DatosFuente { NombreFuente = "FuenteFirma", memoryFont = File.ReadAllBytes(Fuentes + "DejaVuSerif.ttf") } };
            var imagenes = new List<DatosImagenFirma> {
                new DatosImagenFirma { Imagen = Imagenes.BitMapAByteArray(Relleno(4, 4, Color.Red)),
                    PosicionEsquina = Enums.EsquinaEnum.SUPERIOR_IZQUIERDA, PosicionY = 200 } };

            // 72 x 36 points at 600 dpi.
            Bitmap firma = Imagenes.crearBitMapFirmas(textos, imagenes, fuentes, new TSpdf.Kernel.Geom.Rectangle(0, 0, 72, 36));

            // 72 points at 600 dpi is 72 / 72 * 600 = 600 px wide; 36 points gives 300 px.
            Assert.Equal(600, firma.Width);
            Assert.Equal(300, firma.Height);
            Assert.Equal(600, firma.HorizontalResolution);
            // The first text in the upper left quarter, the second (upside down) in the upper right.
            Assert.True(Pintados(firma, (x, y) => (x < 10 || y < 10) && y < 200) == 0);
            Assert.True(Pintados(firma, (x, y) => x < 300 && y < 150) > 5);
            Assert.True(Pintados(firma, (x, y) => x >= 300 && y < 150) > 5);
            // The rotated text is anchored 10 px from the right edge, so the last columns stay
            // blank.
            Assert.True(Pintados(firma, (x, y) => x > 590 && y < 200) == 0);
            // Size 10 text stays in the top half, leaving the band from y 150 down to the image
            // empty.
            Assert.True(Pintados(firma, (x, y) => y >= 150 && y < 200) == 0);
            // The image covers the stamp from 200 px down.
            Assert.Equal(Color.Red.ToArgb(), firma.GetPixel(300, 250).ToArgb());
        }

        [Fact]
        public void CrearBitMapFirmas_JustificadoLlenaElAnchoDelSello()
        {
            var textos = new List<DatosTextos> {
                new DatosTextos { NombreFuente = "DejaVu Sans", texto = "AB", size = 10, colorTexto = Brushes.Black,
                    PosicionEsquina = Enums.EsquinaEnum.SUPERIOR_IZQUIERDA, AlineacionTexto = Enums.AlineamientoEnum.JUSTIFICADO } };

            // 600 x 300 px: the text runs along the width, so "B" ends at the right edge.
            Bitmap firma = Imagenes.crearBitMapFirmas(textos, new List<DatosImagenFirma>(), null, new TSpdf.Kernel.Geom.Rectangle(0, 0, 72, 36));

            // Ink near both the left and the right edges shows the two letters spread over the
            // full 600 px width.
            Assert.True(Pintados(firma, (x, y) => x < 100) > 0);
            Assert.True(Pintados(firma, (x, y) => x > 500) > 0);
        }

        [Fact]
        public void CrearBitMapFirmas_FuenteDesconocida_Falla()
        {
            var textos = new List<DatosTextos> { new DatosTextos { NombreFuente = "NoExiste", texto = "A", size = 10, colorTexto = Brushes.Black } };
            // Assert.Throws needs the exact type, so the method must throw the base
            // System.Exception.
            var ex = Assert.Throws<System.Exception>(() =>
                Imagenes.crearBitMapFirmas(textos, new List<DatosImagenFirma>(), null, new TSpdf.Kernel.Geom.Rectangle(0, 0, 10, 10)));
            Assert.Equal("Fuente NoExiste no encontrada", ex.Message);
        }

        [Fact]
        public void RedimensionaImagen_RecortaYRellena()
        {
            // The checks fix the 3 x 6 size and which pixels keep the red source and which stay
            // transparent padding.
            Bitmap r = Imagenes.RedimensionaImagen(Relleno(4, 4, Color.Red), 6, 3, 1, 2);

            Assert.Equal(3, r.Width);
            Assert.Equal(6, r.Height);
            Assert.Equal(0, r.GetPixel(0, 3).A);
            Assert.Equal(0, r.GetPixel(2, 1).A);
            Assert.Equal(Color.Red.ToArgb(), r.GetPixel(2, 3).ToArgb());
            Assert.Equal(Color.Red.ToArgb(), r.GetPixel(1, 5).ToArgb());
        }

        [Fact]
        public void BitMapAByteArray_DaUnPngQueSeRelee()
        {
            Bitmap bmp = Relleno(5, 7, Color.Transparent);
            bmp.SetPixel(3, 4, Color.Blue);

            byte[] png = Imagenes.BitMapAByteArray(bmp);

            // The output starts with the PNG signature bytes.
            Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, png.Take(4).ToArray());
            using (var leido = new Bitmap(new MemoryStream(png)))
            {
                Assert.Equal(new Size(5, 7), leido.Size);
                Assert.Equal(Color.Blue.ToArgb(), leido.GetPixel(3, 4).ToArgb());
                // PNG keeps alpha, so the transparent fill reads back with alpha 0.
                Assert.Equal(0, leido.GetPixel(0, 0).A);
            }
        }

        [Fact]
        public void DrawJustifiedString_LlenaElAnchoDelDestino()
        {
            Bitmap bmp = Relleno(400, 60, Color.Transparent);
            // Passed by ref, so the method may replace g; it is disposed before the pixels are
            // read.
            Graphics g = Graphics.FromImage(bmp);
            using (var fuente = new Font("DejaVu Sans", 20, GraphicsUnit.Pixel))
                Imagenes.DrawJustifiedString(ref g, "ABC", fuente, Brushes.Black, new RectangleF(10, 10, 300, 40), new StringFormat());
            g.Dispose();

            // Three letters about 15 px wide each, spread from x = 10 to x = 310.
            Assert.True(Pintados(bmp, (x, y) => x < 10 || x > 312) == 0);
            Assert.True(Pintados(bmp, (x, y) => x < 30) > 0);
            Assert.True(Pintados(bmp, (x, y) => x > 140 && x < 180) > 0);
            Assert.True(Pintados(bmp, (x, y) => x > 290) > 0);
            Assert.True(Pintados(bmp, (x, y) => (x > 35 && x < 135) || (x > 185 && x < 285)) == 0);
        }
    }
}
