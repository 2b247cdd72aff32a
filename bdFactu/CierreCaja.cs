using System;
using System.Linq;

namespace bdFactu.db;

public partial class cajas
{
    /// <summary>
    /// Closes this till in bd (not saved): its movements with no closing yet are tied to a new
    /// closing movement (CIERRE_CAJA, amount 0) that keeps the balance before the closing; the till
    /// keeps the balance after it and the closing date. Returns the closing movement, or null when
    /// no movement is open.
    /// </summary>
    public movimientoscaja Cierra(tscFactu bd, DateTime Fecha, int? idUsuario)
    {
        var abiertos = bd.movimientoscaja.Where(x => x.idCaja == idCaja && x.idMovimientoCierre == null && x.Tipo != (int)TipoMovimientoEnum.CIERRE_CAJA).ToList();
        if (abiertos.Count == 0) return null;
        var cierre = new movimientoscaja
        {
            idCaja = idCaja,
            Tipo = (int)TipoMovimientoEnum.CIERRE_CAJA,
            Fecha = Fecha,
            FechaCreacion = Fecha,
            SaldoAntesCierre = SaldoAlCierre,
            idUsuario = idUsuario,
            Observaciones = "Cierre de caja",
            InverseidMovimientoCierreNavigation = abiertos,
        };
        bd.movimientoscaja.Add(cierre);
        SaldoAlCierre = Math.Round(cierre.SaldoDespuesCierre, 2, MidpointRounding.AwayFromZero);
        FechaCierre = Fecha;
        return cierre;
    }
}
