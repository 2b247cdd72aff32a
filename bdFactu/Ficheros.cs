/*
 * Holds one stored file record: its description, date, optional type, raw bytes and name, plus
 * navigation collections to the entities that refer to it. Every collection starts as an empty
 * list, so code can add to it or loop over it on a new instance without a null check. The single
 * reference idTipoNavigation stays null unless it is loaded or set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace bdFactu.db;

public partial class ficheros : INotifyPropertyChanged
{
    public int idFichero { get; set; }

    /// <summary>
    /// This is declared non-nullable but starts as null because of null!, so a new instance holds
    /// null here until a value is assigned.
    /// </summary>
    public string Descripcion { get; set; } = null!;

    public DateTime Fecha { get; set; }

    /// <summary>
    /// This is nullable, so a record may have no type.
    /// </summary>
    public int? idTipo { get; set; }

    public string? Observaciones { get; set; }

    /// <summary>
    /// This is nullable, so a row can exist with no byte content.
    /// </summary>
    public byte[]? Fichero { get; set; }

    public string? NombreFichero { get; set; }

    public int? idAplicacion { get; set; }

    public virtual ICollection<articulos> articulos { get; set; } = new List<articulos>();

    public virtual ICollection<correos> correos { get; set; } = new List<correos>();

    public virtual ICollection<detallesfacturas> detallesfacturas { get; set; } = new List<detallesfacturas>();

    public virtual ICollection<documentosfacturas> documentosfacturas { get; set; } = new List<documentosfacturas>();

    public virtual ICollection<documentosfacturasrecibidas> documentosfacturasrecibidas { get; set; } = new List<documentosfacturasrecibidas>();

    public virtual ICollection<documentospresupuestos> documentospresupuestos { get; set; } = new List<documentospresupuestos>();

    /// <summary>
    /// There are two collections of the same type, one per relation, so the idLogo1 and idLogo2
    /// links stay apart. The two facturasrecibidas collections are kept apart in the same way.
    /// </summary>
    public virtual ICollection<empresas> empresasidLogo1Navigation { get; set; } = new List<empresas>();

    public virtual ICollection<empresas> empresasidLogo2Navigation { get; set; } = new List<empresas>();

    public virtual ICollection<expedientesentidades> expedientesentidades { get; set; } = new List<expedientesentidades>();

    public virtual ICollection<facturas> facturas { get; set; } = new List<facturas>();

    public virtual ICollection<facturasrecibidas> facturasrecibidasidDatosProveedorOriginalNavigation { get; set; } = new List<facturasrecibidas>();

    public virtual ICollection<facturasrecibidas> facturasrecibidasidFicheroNavigation { get; set; } = new List<facturasrecibidas>();

    public virtual ICollection<ficherosadjuntos> ficherosadjuntos { get; set; } = new List<ficherosadjuntos>();

    public virtual enumeraciones? idTipoNavigation { get; set; }

    public virtual ICollection<movimientoscaja> movimientoscaja { get; set; } = new List<movimientoscaja>();

    public virtual ICollection<plantillas> plantillas { get; set; } = new List<plantillas>();

    public virtual ICollection<presupuestos> presupuestos { get; set; } = new List<presupuestos>();

    public virtual ICollection<procesos> procesos { get; set; } = new List<procesos>();
}
