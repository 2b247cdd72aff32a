/*
 * Renders text entries and images onto a transparent 600-dpi ARGB bitmap sized from a PDF
 * rectangle, and encodes bitmaps as PNG bytes. crearBitMapFirmas draws every text first and then
 * every image, so images paint over text. Each element is rotated about the bitmap's top-left
 * corner, and calcularX and calcularY turn its corner-relative distances into coordinates in that
 * rotated frame so that it lands at the requested corner. Text whose font is not installed on the
 * system is loaded from DatosFuente bytes through unmanaged memory, which is freed after that
 * element is drawn.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TSpdf.Kernel.Pdf;
using TSpdf.Layout.Font;

using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Drawing.Text;
using TSpdf.Kernel.Pdf.Annot;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;

namespace telsaNo
{
    public class Imagenes
    {
        /// <summary>
        /// Does not scale the original; it copies it at native size onto a new transparent canvas
        /// of NuevoAncho by NuevoAlto, offset by the coordinates, and anything falling outside is
        /// clipped. Note that height comes before width in the parameter list.
        /// </summary>
        public static Bitmap RedimensionaImagen(Bitmap Original, int NuevoAlto, int NuevoAncho, int CoordenadaX, int CoordenadaY)
        {
            Bitmap resized = new Bitmap(NuevoAncho, NuevoAlto);
            using (Graphics g = Graphics.FromImage(resized))
            {
                g.Clear(Color.Transparent);
                g.DrawImage(Original, CoordenadaX, CoordenadaY,
                            Original.Width, Original.Height);
            }

            return resized;
        }
        /// <summary>
        /// Neither element list may be null, though ListadoFuentes may be. The rectangle is in PDF
        /// points, and the returned bitmap belongs to the caller.
        /// </summary>
        public static Bitmap crearBitMapFirmas(List<DatosTextos> listadoTextos, List<DatosImagenFirma> listadoImagenes,List<DatosFuente>ListadoFuentes, TSpdf.Kernel.Geom.Rectangle medidas)
        {
            // Points are 1/72 inch, so the size scales by 600/72. The width is cast to int before
            // multiplying; for example, 200 pt gives 200*600/72 = 1666 px after integer division.
            int dpi = 600;
            int wAux = (int)medidas.GetWidth() * dpi / 72;
            int hAux = (int)medidas.GetHeight() * dpi / 72;
            Bitmap imagenfinal = new Bitmap(wAux, hAux, PixelFormat.Format32bppArgb);
            // Stamping 600 dpi keeps the bitmap's physical size equal to the PDF rectangle.
            imagenfinal.SetResolution(dpi, dpi);
            Graphics graph = Graphics.FromImage(imagenfinal);
            graph.SmoothingMode = SmoothingMode.AntiAlias;
            graph.InterpolationMode = InterpolationMode.HighQualityBicubic;
            // Format32bppArgb plus a transparent clear leaves every undrawn pixel fully
            // transparent.
            graph.Clear(Color.Transparent);

         
            
            foreach (DatosTextos texto in listadoTextos) {
                // fontPointer stays zero unless the private-font path runs, and the cleanup step
                // checks it.
                Font fuente = null;
                IntPtr fontPointer = IntPtr.Zero;
                PrivateFontCollection fontCollection = null;
                // An installed family with exactly this name takes priority. Otherwise the first
                // DatosFuente with a matching name is used, and if neither exists a plain
                // Exception naming the font is thrown.
                if(FontFamily.Families.Any(x => x.Name == texto.NombreFuente))
                    fuente = new Font(FontFamily.Families.Where(x => x.Name == texto.NombreFuente).First(), texto.size, texto.estiloTexto, GraphicsUnit.Point);
                else if(ListadoFuentes!= null && ListadoFuentes.Any(x => x.NombreFuente == texto.NombreFuente)) {
                    var datosfuente=ListadoFuentes.Where(x => x.NombreFuente == texto.NombreFuente).First();
                    int length = datosfuente.memoryFont.Length;
                
                    // AddMemoryFont takes an unmanaged pointer, so the managed bytes are copied
                    // into CoTaskMem. That block must stay allocated while the Font created from
                    // it is in use.
                    fontPointer = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(length);
                    System.Runtime.InteropServices.Marshal.Copy(datosfuente.memoryFont, 0, fontPointer, length);
                    
                    fontCollection = new PrivateFontCollection();
                  
                    fontCollection.AddMemoryFont(fontPointer,length);
                    
                    // The collection holds only the one font just added, so its first family is
                    // that font whatever its internal name.
                    fuente = new Font(fontCollection.Families.FirstOrDefault(), texto.size, texto.estiloTexto, GraphicsUnit.Point);
                }
                else
                    throw new Exception("Fuente " + texto.NombreFuente + " no encontrada");
                // Measured before any rotation; for right and bottom corners the width and height
                // are subtracted to align the far edge.
                SizeF tam = graph.MeasureString(texto.texto, fuente);
                int posicionX, posicionY;
            
                // calcularY takes the Y distance first, so the two calls pass the same pair of
                // distances in swapped order.
                posicionX=calcularX(texto.distanciaX, texto.distanciaY, texto.PosicionEsquina, imagenfinal, texto.anguloRotacion, (int)tam.Width, (int)tam.Height);
                posicionY=calcularY(texto.distanciaY, texto.distanciaX, texto.PosicionEsquina, imagenfinal, texto.anguloRotacion, (int)tam.Width, (int)tam.Height);
                
                graph.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
                StringFormat drawFormat = new StringFormat();
                // A zero translation leaves the origin at the top-left corner, so the rotation
                // pivots there and calcularX/calcularY compensate for it.
                graph.TranslateTransform(0, 0);
                graph.RotateTransform(texto.anguloRotacion);
                // IZQUIERDA, DERECHA and CENTRO all draw left-anchored at the computed point; only
                // JUSTIFICADO spreads the characters.
                if (texto.AlineacionTexto!=Enums.AlineamientoEnum.JUSTIFICADO)
                    graph.DrawString(texto.texto, fuente,texto.colorTexto,new PointF(posicionX,posicionY));
                else
                    DrawJustifiedString(ref graph, texto.texto, fuente, texto.colorTexto, new RectangleF(posicionX, posicionY, (texto.anguloRotacion == 90 || texto.anguloRotacion == 270) ? hAux : wAux, tam.Height), drawFormat);

                // Clears the rotation so the next element starts from the unrotated frame.
                graph.ResetTransform();
                // Font and collection are disposed before the unmanaged block they read from is
                // freed.
                if (fontPointer != IntPtr.Zero)
                {
                    fuente.Dispose();
                    fontCollection.Dispose();
                    Marshal.FreeCoTaskMem(fontPointer);
                }
            }

            foreach (DatosImagenFirma firma in listadoImagenes) {
                // The stream is left open because a GDI+ Image built from a stream needs that
                // stream for the image's lifetime.
                MemoryStream memImgAux = new MemoryStream();
                memImgAux.Write(firma.Imagen,0, firma.Imagen.Length);
                memImgAux.Position = 0;
                Image im = System.Drawing.Image.FromStream(memImgAux);

                graph.TranslateTransform(0, 0);
                // Rotated about the origin as for text, but this happens before positions are
                // computed, which those calls don't depend on.
                graph.RotateTransform(firma.AnguloRotacion);

                int posicionX;
                int posicionY;
            
                // Placement uses the image's native pixel size, even though the drawing below
                // stretches it.
                posicionX = calcularX(firma.PosicionX, firma.PosicionY, firma.PosicionEsquina, imagenfinal, firma.AnguloRotacion,
                    im.Width, im.Height);
                posicionY = calcularY(firma.PosicionY, firma.PosicionX, firma.PosicionEsquina, imagenfinal, firma.AnguloRotacion,
                    im.Width, im.Height);
                // The image is stretched to the full canvas dimensions, with width and height
                // swapped when the canvas is taller than wide. For example, an 833x1666 canvas
                // gets a destination 1666 wide and 833 tall.
                if (hAux > wAux)
                    graph.DrawImage(im, new Rectangle(posicionX, posicionY, hAux, wAux));
                else
                    graph.DrawImage(im, new Rectangle(posicionX, posicionY, wAux, hAux));

                graph.ResetTransform();
            }

            return imagenfinal;
        }

        /// <summary>
        /// PNG keeps the alpha channel, so the transparent background survives encoding.
        /// </summary>
        public static byte[] BitMapAByteArray(Bitmap bmp) {
            
            var ms = new MemoryStream();
            bmp.Save(ms, ImageFormat.Png);
            var bytes =ms.ToArray();
            ms.Close();
            return bytes;

        }
        /// <summary>
        /// Draws characters one at a time, spreading the space left over after the text's natural
        /// width evenly across the gaps between them. The first character starts at destination.X.
        /// </summary>
        public static void DrawJustifiedString(ref Graphics g, string txt, Font font, Brush brush, RectangleF destination, StringFormat format)
        {
            using (StringFormat formatAux = (StringFormat)format.Clone())
            {
                // Trailing spaces are measured so a space character gets a real width instead of
                // zero.
                formatAux.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
                CharacterRange[] ranges = new CharacterRange[1] { new CharacterRange(0, 1) };
                // A single range covering index 0 lets MeasureCharacterRanges below return the
                // bounds of each one-character string.
                formatAux.SetMeasurableCharacterRanges(ranges);
                formatAux.Alignment = StringAlignment.Center;

                float textwidth = g.MeasureString(txt, font, destination.Location, formatAux).Width;

                // Example: with a destination width of 500, a text width of 300 and 5 characters,
                // each of the 4 gaps gets 50 extra pixels.
                float padWidth = (destination.Width - textwidth) / (txt.Length - 1);

                RectangleF drawrect = new RectangleF(destination.X, destination.Y, 0, destination.Height);
                foreach (char c in txt.AsEnumerable())
                {
                    // The measured width is used as the cell for drawing, and then as the step to
                    // the next character.
                    drawrect.Width = g.MeasureCharacterRanges(c.ToString(), font, destination, formatAux)[0].GetBounds(g).Width;
                    g.DrawString(c.ToString(), font, brush, drawrect, formatAux);
                    drawrect.X += drawrect.Width + padWidth;
                }
            
            }
        }
        /// <summary>
        /// Returns the X to draw at in the frame rotated by rotacionElemento about the top-left
        /// corner. GDI+ maps a rotated point (x,y) to (-y,x) at 90, (-x,-y) at 180 and (y,-x) at
        /// 270, so the element's distances are swapped or negated to suit. Only the exact angles
        /// 90, 180 and 270 are matched; any other value, including 0, takes the default, which is
        /// unrotated placement.
        /// </summary>
        private static int calcularX(int coordenadaX, int coordenadaY, Enums.EsquinaEnum PosicionEsquina, Bitmap medidasFirma, float rotacionElemento, int anchoElemento, int altoElemento) {

            int anchoFirma = medidasFirma.Width;
            int altoFirma = medidasFirma.Height;
            int posicionX = 0;
            switch (PosicionEsquina)
            {
                case Enums.EsquinaEnum.SUPERIOR_IZQUIERDA:
                    switch (rotacionElemento){
                        case 90:
                            posicionX = coordenadaY;
                            break;
                        case 180:
                            // Example: with a distance of 10 and width 50, this gives -60, so the
                            // element spans rotated x from -60 to -10, which becomes canvas x 10
                            // to 60 after the 180° turn.
                            posicionX = -coordenadaX - anchoElemento;
                            break;
                        case 270:
                            posicionX = -coordenadaY - anchoElemento;
                            break;
                        default:
                            posicionX = coordenadaX;
                            break;

                    }
                    break;
                case Enums.EsquinaEnum.INFERIOR_IZQUIERDA:
                    switch (rotacionElemento)
                    {
                        case 90:
                            // At 90°, rotated x becomes canvas y, so the distance from the bottom
                            // is measured against the canvas height.
                            posicionX = altoFirma - (coordenadaY + anchoElemento);
                            break;
                        case 180:
                            posicionX = -coordenadaX - anchoElemento;
                            break;
                        case 270:
                            posicionX = coordenadaY - altoFirma;
                            break;
                        default:
                            posicionX = (coordenadaX);
                            break;
                    }
                    break;
                case Enums.EsquinaEnum.SUPERIOR_DERECHA:
                    switch (rotacionElemento)
                    {
                        case 90:
                            posicionX = coordenadaY;
                            break;
                        case 180:
                            posicionX = -anchoFirma + coordenadaX;
                            break;
                        case 270:
                            posicionX = -coordenadaY - anchoElemento;
                            break;
                        default:
                            // Right-aligns the far edge. Example: on a 1666-wide canvas with a
                            // 200-wide element at distance 30, this gives 1436, putting the right
                            // edge 30 px from the border.
                            posicionX = (anchoFirma - (anchoElemento + coordenadaX));
                            break;
                    }
                    break;
                case Enums.EsquinaEnum.INFERIOR_DERECHA:
                    switch (rotacionElemento)
                    {
                        case 90:
                            posicionX = altoFirma - (coordenadaY + anchoElemento);
                            break;
                        case 180:
                            posicionX = -anchoFirma + coordenadaX;
                            break;
                        case 270:
                            posicionX = coordenadaY - altoFirma;
                            break;
                        default:
                            posicionX = anchoFirma - (anchoElemento + coordenadaX);
                            break;
                    }
                    break;

            }
            return posicionX;
        }

        /// <summary>
        /// The counterpart of calcularX for the rotated Y coordinate, following the same angle
        /// rules and the same default for unmatched angles. Its first argument is the Y distance.
        /// </summary>
        private static int calcularY(int coordenadaY, int coordenadaX, Enums.EsquinaEnum PosicionEsquina, Bitmap medidasFirma, float rotacionElemento, int anchoElemento, int altoElemento)
        {
            int anchoFirma = medidasFirma.Width;
            int altoFirma = medidasFirma.Height;
            int posicionY=0;
            switch (PosicionEsquina)
            {
                case Enums.EsquinaEnum.SUPERIOR_IZQUIERDA:
                    switch (rotacionElemento)
                    {
                        case 90:
                            // At 90°, canvas x equals minus rotated y, so to put the element cX
                            // from the left its rotated span must run from -cX-alto to -cX.
                            posicionY = -coordenadaX - altoElemento;
                            break;
                        case 180:
                            posicionY = -coordenadaY - altoElemento;
                            break;
                        case 270:
                            posicionY = coordenadaX;
                            break;
                        default:
                            posicionY = (coordenadaY);
                            break;
                    }
                    break;
                case Enums.EsquinaEnum.INFERIOR_IZQUIERDA:
                    switch (rotacionElemento)
                    {
                        case 90:
                            posicionY = -coordenadaX - altoElemento;
                            break;
                        case 180:
                            posicionY = -altoFirma + coordenadaY;
                            break;
                        case 270:
                            posicionY = coordenadaX;
                            break;
                        default:
                            // Example: on an 833-tall canvas with a 40-tall element at distance
                            // 20, this gives 773, so the bottom edge sits 20 px above the border.
                            posicionY = altoFirma - (altoElemento + coordenadaY);
                            break;
                    }
                    break;
                case Enums.EsquinaEnum.SUPERIOR_DERECHA:
                    switch (rotacionElemento)
                    {
                        case 90:
                            posicionY = coordenadaX - anchoFirma;
                            break;
                        case 180:
                            posicionY = -coordenadaY - altoElemento;
                            break;
                        case 270:
                            // At 270°, canvas x equals rotated y, so the right-hand offset is
                            // taken from the canvas width.
                            posicionY = anchoFirma - (altoElemento + coordenadaX);
                            break;
                        default:
                            posicionY = (coordenadaY);
                            break;
                    }
                    break;
                case Enums.EsquinaEnum.INFERIOR_DERECHA:
                    switch (rotacionElemento)
                    {
                        case 90:
                            posicionY = coordenadaX - anchoFirma;
                            break;
                        case 180:
                            posicionY = -altoFirma + coordenadaY;
                            break;
                        case 270:
                            posicionY = anchoFirma - (altoElemento+coordenadaX);
                            break;
                        default:
                            posicionY = altoFirma - (altoElemento + coordenadaY);
                            break;
                    }
                    break;

            }
            return posicionY;
        }
        /// <summary>
        /// Maps a FuenteEnum member name to the matching standard PDF base font through TSpdf's
        /// font factory.
        /// </summary>
        private static TSpdf.Kernel.Font.PdfFont devolverTipoFuente(string nombreFuente) {

            switch (nombreFuente)
            {
                 case "COURIER":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Courier");
               
                 case "COURIER_BOLD":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Courier-Bold");

                 case "COURIER_BOLDOBLIQUE":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Courier-BoldOblique");
                 
                 case "COURIER_OBLIQUE":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Courier-Oblique");

                 case "HELVETICA":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Helvetica");

                case "HELVETICA_BOLD":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Helvetica-Bold");

                case "HELVETICA_BOLDOBLIQUE":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Helvetica-BoldOblique");

                case "HELVETICA_OBLIQUE":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Helvetica-Oblique");

                case "SYMBOL":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Symbol");

                case "TIMES_ROMAN":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Times-Roman");

                case "TIMES_BOLD":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Times-Bold");

                case "TIMES_BOLDITALIC":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Times-BoldItalic");

                case "TIMES_ITALIC":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Times-Italic");

                case "ZAPFDINGBATS":
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("ZapfDingbats");
                // Any unrecognised name, including a differently cased one, falls back to
                // Times-Roman.
                default:
                    return TSpdf.Kernel.Font.PdfFontFactory.CreateFont("Times-Roman");
            }

        }
    }
}
