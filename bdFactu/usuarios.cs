/*
 * Holds one user record as plain settable properties: scalar fields for the user, two nullable
 * single references and many collections of related records. Each collection starts as an empty
 * List, so code can add to or enumerate it on a new instance without a null check. The class
 * declares the PropertyChanged event that INotifyPropertyChanged requires.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace bdFactu.db;

public class usuarios : INotifyPropertyChanged
{
    public event PropertyChangedEventHandler? PropertyChanged;

    public int idUsuario { get; set; }

    /// <summary>
    /// Initialized with null! only to satisfy the non-nullable annotation, so a newly constructed
    /// instance still holds null here until a value is assigned.
    /// </summary>
    public string Usuario { get; set; } = null!;

    public string? Nombre { get; set; }

    public string? SHA1Passwd { get; set; }

    public int? idGrupo { get; set; }

    public int? idTema { get; set; }

    /// <summary>
    /// DateOnly carries a date with no time of day, and null means no date is set.
    /// </summary>
    public DateOnly? FechaBaja { get; set; }

    public double? Escala { get; set; }

    public virtual ICollection<albaranes> albaranes { get; set; } = new List<albaranes>();

    public virtual ICollection<autorizacionesusuarios> autorizacionesusuarios { get; set; } = new List<autorizacionesusuarios>();

    public virtual ICollection<conciliacionesbancarias> conciliacionesbancarias { get; set; } = new List<conciliacionesbancarias>();

    public virtual ICollection<correos> correos { get; set; } = new List<correos>();

    public virtual ICollection<documentosfacturas> documentosfacturas { get; set; } = new List<documentosfacturas>();

    public virtual ICollection<documentosfacturasrecibidas> documentosfacturasrecibidas { get; set; } = new List<documentosfacturasrecibidas>();

    public virtual ICollection<documentospresupuestos> documentospresupuestos { get; set; } = new List<documentospresupuestos>();

    /// <summary>
    /// This has the same element type as the next collection; the two are told apart only by their
    /// property names, so each must be used for its own relation.
    /// </summary>
    public virtual ICollection<entidades> entidadesidUsuarioCreadorNavigation { get; set; } = new List<entidades>();

    public virtual ICollection<entidades> entidadesidUsuarioModificadorNavigation { get; set; } = new List<entidades>();

    public virtual ICollection<eventos> eventos { get; set; } = new List<eventos>();

    public virtual ICollection<expedientesentidades> expedientesentidades { get; set; } = new List<expedientesentidades>();

    public virtual ICollection<extractosbancarios> extractosbancarios { get; set; } = new List<extractosbancarios>();

    public virtual ICollection<facturas> facturas { get; set; } = new List<facturas>();

    public virtual ICollection<facturasrecibidas> facturasrecibidas { get; set; } = new List<facturasrecibidas>();

    /// <summary>
    /// Nullable, like idGrupo; neither property sets or checks the other, so the caller must keep
    /// them consistent.
    /// </summary>
    public virtual gruposusuarios? idGrupoNavigation { get; set; }

    public virtual enumeraciones? idTemaNavigation { get; set; }

    public virtual ICollection<movimientoscaja> movimientoscajaidUsuarioNavigation { get; set; } = new List<movimientoscaja>();

    public virtual ICollection<movimientoscaja> movimientoscajaidUsuarioSupervisaNavigation { get; set; } = new List<movimientoscaja>();

    public virtual ICollection<presupuestos> presupuestos { get; set; } = new List<presupuestos>();

    public virtual ICollection<productos> productosidUsuarioCreadorNavigation { get; set; } = new List<productos>();

    public virtual ICollection<productos> productosidUsuarioModificadorNavigation { get; set; } = new List<productos>();
}
