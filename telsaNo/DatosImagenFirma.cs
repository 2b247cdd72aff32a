/*
 * Describes one image to place on the signature bitmap: the reference corner, its offsets and
 * rotation, and the encoded image bytes.
 */
namespace telsaNo
{
    public class DatosImagenFirma
    {
        public telsaNo.Enums.EsquinaEnum PosicionEsquina;
        public int Ancho;
        public int Alto;
        public int PosicionX;
        public int PosicionY;
        /// <summary>
        /// Decoded with Image.FromStream, so it must be in a format GDI+ can read.
        /// </summary>
        public byte[] Imagen;
        public int AnguloRotacion;

    }
}
