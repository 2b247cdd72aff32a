/*
 * Describes one text to draw on the signature bitmap. Size is in points, and the distances are
 * bitmap pixels measured from the chosen corner.
 */
using System.Drawing;

namespace telsaNo
{
    public class DatosTextos
    {
        public string NombreFuente;
        public Enums.EsquinaEnum PosicionEsquina;
        public Enums.AlineamientoEnum AlineacionTexto;
        public float size;
        /// <summary>
        /// Only exactly 90, 180 and 270 get corner-specific placement; any other angle is placed as
        /// if unrotated.
        /// </summary>
        public float anguloRotacion;
        public string texto;
        public int distanciaX;
        public int distanciaY;
        /// <summary>
        /// Supplied by the caller and never disposed here.
        /// </summary>
        public Brush colorTexto;
        public FontStyle estiloTexto;

    }
}
