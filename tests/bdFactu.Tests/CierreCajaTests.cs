using System;
using System.Linq;
using bdFactu.db;
using Xunit;

namespace bdFactu.Tests;

public class CierreCajaTests
{
    /// <summary>
    /// ucCaja's "CERRAR CAJA" (ListadosYProcesos.CierraCaja): the open movements are tied to the
    /// closing, which keeps the balance before it; the till keeps the balance after it, and a second
    /// closing finds nothing open (the closing itself is not closed again).
    /// </summary>
    [Fact]
    public void CierraLosMovimientosAbiertosYGuardaElSaldo()
    {
        var fecha = new DateTime(2025, 1, 10, 12, 0, 0);
        int idCaja, idCierre;
        using (var bd = tscFactu.NuevoContexto("", true, false, true, "MOVIMIENTOSCAJA"))
        {
            var caja = new cajas { Descripcion = "Caja cierre test", idEmpresa = bd.empresas.First().idEmpresa, SaldoAlCierre = 100 };
            bd.cajas.Add(caja);
            foreach (var importe in new[] { 50.0, -20.0, -10.0 })
                caja.movimientoscaja.Add(new movimientoscaja { Importe = importe, Tipo = (int)TipoMovimientoEnum.OTROS_GASTOS_O_INGRESOS, Fecha = fecha, FechaCreacion = fecha });
            bd.GuardarCambios();
            var cierre = caja.Cierra(bd, fecha.AddHours(1), null);
            bd.GuardarCambios();
            idCaja = caja.idCaja;
            idCierre = cierre.idMovimiento;
        }
        using (var bd = tscFactu.NuevoContexto())
        {
            var cierre = bd.movimientoscaja.Single(x => x.idMovimiento == idCierre);
            Assert.Equal((int)TipoMovimientoEnum.CIERRE_CAJA, cierre.Tipo);
            Assert.Equal(100, cierre.SaldoAntesCierre);
            Assert.Equal(3, bd.movimientoscaja.Count(x => x.idMovimientoCierre == idCierre));
            var caja = bd.cajas.Single(x => x.idCaja == idCaja);
            Assert.Equal(120, caja.SaldoAlCierre);
            Assert.Equal(fecha.AddHours(1), caja.FechaCierre);
            Assert.Null(caja.Cierra(bd, fecha.AddHours(2), null));
        }
    }
}
