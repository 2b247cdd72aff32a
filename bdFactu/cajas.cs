/*
 * Models a cash or bank till of a company, with its reconciliations, statements and movements, and
 * derives balances from the movements. Pending and current balances count only movements present
 * in movimientoscaja, so an unloaded collection gives zero pending.
 */
using PropertyChanged;
using System;
using System.Collections.Generic;
using System.Linq;

namespace bdFactu.db;

[global::PropertyChanged.AddINotifyPropertyChangedInterface]
public partial class cajas
{

    public enum TipoCajaEnum
    {
        CONTADO,
        BANCO
    }

    public int idCaja { get; set; }

    public string Descripcion { get; set; } = null!;

    /// <summary>
    /// Holds a TipoCajaEnum value as an int: 0 is CONTADO, 1 is BANCO.
    /// </summary>
    public int Tipo { get; set; }

    public int? idPermiso { get; set; }

    public string? IBAN { get; set; }

    public DateTime? FechaBaja { get; set; }

    public double SaldoAlCierre { get; set; }

    public DateTime? FechaCierre { get; set; }

    public string? SufijoBancario { get; set; }

    public int idEmpresa { get; set; }



    public virtual ICollection<conciliacionesbancarias> conciliacionesbancarias { get; set; } = new List<conciliacionesbancarias>();

    public virtual ICollection<extractosbancarios> extractosbancarios { get; set; } = new List<extractosbancarios>();

    public virtual empresas? idEmpresaNavigation { get; set; }

    public virtual permisos? idPermisoNavigation { get; set; }

    public virtual ICollection<movimientoscaja> movimientoscaja { get; set; } = new List<movimientoscaja>();





    #region Propiedades extendidas
    public double SaldoPendienteCierre => movimientoscaja.Where(x=> x.idMovimientoCierre == null).Sum(x => x.Importe);
    /// <summary>
    /// Both parts are rounded to two decimals half away from zero before adding, e.g. 1.125 closing
    /// plus 0.375 pending gives 1.13 + 0.38 = 1.51.
    /// </summary>
    public double SaldoActual => Math.Round(Math.Round(SaldoAlCierre, 2, MidpointRounding.AwayFromZero) + Math.Round(SaldoPendienteCierre, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero);
    /// <summary>
    /// A Tipo outside 0 to 1 yields its number as text.
    /// </summary>
    public string DescripcionTipo => ((TipoCajaEnum)Tipo).ToString();
    #endregion

}
