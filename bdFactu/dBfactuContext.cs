/*
 * Exposes the application's database tables as Entity Framework Core DbSet query roots on one
 * DbContext. A caller creates a tscFactu, queries or adds entities through these sets, then calls
 * SaveChanges to write what was tracked. All sets share the context's single change tracker, so
 * one SaveChanges call commits changes made through any of them together. Being partial, the class
 * can gain members from other declarations of tscFactu.
 */
using System.Linq.Expressions;
using Microsoft.EntityFrameworkCore;
using bdFactu.db;

namespace bdFactu;

public partial class tscFactu : DbContext
{
    /// <summary>
    /// Each DbSet is a query root; virtual lets a derived context or test double override it. EF
    /// Core also maps entity types reached only through navigations, such as extractosbancarios
    /// from usuarios, so a type can be in the model without a set here.
    /// </summary>
    public virtual DbSet<albaranes> albaranes { get; set; }

    /// <summary>
    /// The set name differs from its entity type. By EF Core convention the table name comes from
    /// this property name, not the class name, unless the model configures another. Renaming the
    /// property can therefore change which table it maps to.
    /// </summary>
    public virtual DbSet<detallesalbaranes> albaranesdetalle { get; set; }

    public virtual DbSet<autorizacionesusuarios> autorizacionesusuarios { get; set; }

    public virtual DbSet<bancos> bancos { get; set; }

    public virtual DbSet<bancosorigen> bancosorigen { get; set; }

    public virtual DbSet<conciliacionesbancarias> conciliacionesbancarias { get; set; }

    public virtual DbSet<contadores> contadores { get; set; }

    public virtual DbSet<correos> correos { get; set; }

    public virtual DbSet<documentosfacturas> documentosfacturas { get; set; }

    public virtual DbSet<documentosfacturasrecibidas> documentosfacturasrecibidas { get; set; }

    public virtual DbSet<documentospresupuestos> documentospresupuestos { get; set; }

    public virtual DbSet<enumeraciones> enumeraciones { get; set; }

    public virtual DbSet<entidades> entidades { get; set; }

    public virtual DbSet<eventos> eventos { get; set; }

    public virtual DbSet<expedientesentidades> expedientesentidades { get; set; }

    public virtual DbSet<facturas> facturas { get; set; }

    public virtual DbSet<facturasrecibidas> facturasrecibidas { get; set; }

    /// <summary>
    /// Same pattern as the delivery-note lines: the entity detallesfacturasrecibidas is reached
    /// through the set named facturasrecibidasdetalle.
    /// </summary>
    public virtual DbSet<detallesfacturasrecibidas> facturasrecibidasdetalle { get; set; }

    public virtual DbSet<facturasrectificativasfacturas> facturasrectificativasfacturas { get; set; }

    public virtual DbSet<facturasrectificativasfacturasrecibidas> facturasrectificativasfacturasrecibidas { get; set; }

    public virtual DbSet<ficherosperdidos> ficherosperdidos { get; set; }

    public virtual DbSet<formaspago> formaspago { get; set; }

    public virtual DbSet<gruposusuarios> gruposusuarios { get; set; }

    public virtual DbSet<movimientoscaja> movimientoscaja { get; set; }

    public virtual DbSet<movimientosfactura> movimientosfactura { get; set; }

    public virtual DbSet<presupuestos> presupuestos { get; set; }

    /// <summary>
    /// The type name is singular and ordered differently from the set name, so search for both when
    /// tracing this table.
    /// </summary>
    public virtual DbSet<detallepresupuesto> presupuestosdetalle { get; set; }

    public virtual DbSet<presupuestosnumeroserie> presupuestosnumeroserie { get; set; }

    public virtual DbSet<productos> productos { get; set; }

    public virtual DbSet<reparaciones> reparaciones { get; set; }

    public virtual DbSet<reparacionesdetalle> reparacionesdetalle { get; set; }

    public virtual DbSet<tiposiva> tiposiva { get; set; }

    public virtual DbSet<tiposretencion> tiposretencion { get; set; }

    /// <summary>
    /// Removing a set drops only the query root. The entity stays mapped while any navigation still
    /// reaches it, so table and relationships remain.
    /// </summary>
    public virtual DbSet<usuarios> usuarios { get; set; }

    public virtual DbSet<verifactu_coderrores> verifactu_coderrores { get; set; }

    public virtual DbSet<vf_ficherosreducidos> vf_ficherosreducidos { get; set; }

    /// <summary>
    /// The type peticionesverifactu and the set vf_peticionesverifacture have different names. LINQ
    /// queries start from the property, while configuration written against the type uses the class
    /// name.
    /// </summary>
    public virtual DbSet<peticionesverifactu> vf_peticionesverifacture { get; set; }

    public virtual DbSet<vf_peticionesverifactureducidas> vf_peticionesverifactureducidas { get; set; }

    public virtual DbSet<vf_peticionesverifactureestadoauxiliar> vf_peticionesverifactureestadoauxiliar { get; set; }

    public virtual DbSet<vf_peticionesverifacturereenviadas> vf_peticionesverifacturereenviadas { get; set; }

    public virtual DbSet<vf_programacionenviosverifactu> vf_programacionenviosverifactu { get; set; }

    /// <summary>
    /// A set added here joins the model the next time the model is built. EF Core builds it once
    /// per context type and then caches it.
    /// </summary>
    public virtual DbSet<vf_verifactu_registroapps> vf_verifactu_registroapps { get; set; }
}
