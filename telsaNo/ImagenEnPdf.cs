/*
 * Carries one image together with its placement for a PDF page range: reference corner,
 * coordinates, horizontal and vertical scale, rotation, first and last page, and a transparency
 * value.
 */
namespace telsaNo
{
    public class ImagenEnPdf
    {
        public byte[] Imagen { get; set; }
        public Enums.EsquinaEnum EsquinaReferencia { get; set; }
        public float CoordenadaX { get; set; }
        public float CoordenadaY { get; set; }
        public float EscalaVertical { get; set; }
        public float EscalaHorizontal { get; set; }
        public float AnguloRotacion { get; set; }
        public int PaginaInicio { get; set; }
        public int PaginaFin { get; set; }
        /// <summary>
        /// Starts at 1 unless a caller sets it.
        /// </summary>
        public double Transparencia { get; set; } = 1;
    }
}
