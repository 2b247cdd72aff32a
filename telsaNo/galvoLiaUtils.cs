/* *
 * ENUMS
 */

public enum AlineamientoEnum { IZQUIERDA, DERECHA, CENTRO, JUSTIFICADO, JUSTIFICADO_ALL }
/// <summary>
/// The first member, INFERIOR_IZQUIERDA, is the default value of an unset field.
/// </summary>
public enum EsquinaEnum { INFERIOR_IZQUIERDA, INFERIOR_DERECHA, SUPERIOR_IZQUIERDA, SUPERIOR_DERECHA }
/// <summary>
/// Its fourteen members match the names of the standard PDF base fonts.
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

/// <summary>
/// NORMAL comes first, so it is the default.
/// </summary>
public enum TipoTextoEnum { NORMAL, NUMERO_PAGINA, NUMERO_PAGINA_TOTAL_PAGINAS }
