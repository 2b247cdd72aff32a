/*
 * Declares seventeen entity classes beside movimientosbancarios, each with one int property named
 * id and no change notification, navigations or other columns.
 */
namespace bdFactu.db
{
    // Tables that tscFactu lists as sets and that no code reads or writes: each holds its key only.
    public class bancosorigen { public int id { get; set; } }
    /// <summary>
    /// EF Core's conventions take a property named id as the primary key, so these types need no
    /// [Key] attribute to be valid entities.
    /// </summary>
    public class contadores { public int id { get; set; } }
    public class facturasrectificativasfacturas { public int id { get; set; } }
    public class facturasrectificativasfacturasrecibidas { public int id { get; set; } }
    public class ficherosperdidos { public int id { get; set; } }
    public class formaspago { public int id { get; set; } }
    public class movimientosfactura { public int id { get; set; } }
    public class presupuestosnumeroserie { public int id { get; set; } }
    public class reparaciones { public int id { get; set; } }
    public class reparacionesdetalle { public int id { get; set; } }
    public class tiposiva { public int id { get; set; } }
    public class tiposretencion { public int id { get; set; } }
    public class verifactu_coderrores { public int id { get; set; } }
    public class vf_peticionesverifactureestadoauxiliar { public int id { get; set; } }
    public class vf_peticionesverifacturereenviadas { public int id { get; set; } }
    public class vf_programacionenviosverifactu { public int id { get; set; } }
    public class vf_verifactu_registroapps { public int id { get; set; } }
}
