/*
 * Enumerations used when describing elements to draw: the reference corner for placement, text
 * alignment and a set of standard PDF font names.
 */
namespace telsaNo
{
    public class Enums
    {
        public enum EsquinaEnum
        {
            INFERIOR_IZQUIERDA,
            INFERIOR_DERECHA,
            SUPERIOR_IZQUIERDA,
            SUPERIOR_DERECHA
        }

        /// <summary>
        /// When drawing, only JUSTIFICADO changes the output; the other values all draw from the
        /// computed point.
        /// </summary>
        public enum AlineamientoEnum
        {
            IZQUIERDA,
            DERECHA,
            CENTRO,
            JUSTIFICADO
        }

        /// <summary>
        /// Member names match the strings that Imagenes.devolverTipoFuente switches on, so
        /// ToString() of a value selects that font.
        /// </summary>
        public enum FuenteEnum
        { 
            COURIER,
            COURIER_BOLD,
            COURIER_BOLDOBLIQUE,
            COURIER_OBLIQUE,
            HELVETICA,
            HELVETICA_BOLD,
            HELVETICA_BOLDOBLIQUE,
            HELVETICA_OBLIQUE,
            SYMBOL,
            TIMES_ROMAN,
            TIMES_BOLD,
            TIMES_BOLDITALIC,
            TIMES_ITALIC,
            ZAPFDINGBATS

        }


    }
}
