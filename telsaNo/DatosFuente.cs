/*
 * Holds one font to be loaded from memory: the family name that texts ask for, and the raw bytes
 * of the font file.
 */
namespace telsaNo
{
    public class DatosFuente
    {
        public string NombreFuente;
        public byte[] memoryFont;

    }

}
