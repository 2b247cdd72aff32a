/*
 * Builds a cash box with a closing, a bank reconciliation and several movements in one save. It
 * then reopens them with a fresh context and checks the computed totals. Two cash movements, 30
 * and -12.5, belong to both the closing and the reconciliation. A third, 2.125, belongs to
 * neither, and the expected figures rest on this split. The last line checks the rounding of an
 * invoice line amount without the database.
 */
using bdFactu.db;
using Xunit;

namespace bdFactu.Tests;

public class TotalesTests
{
    /// <summary>
    /// Cash box balance, the amounts of a closing, the totals and flags of a bank reconciliation and the
    /// rounding of an invoice line, read back from the database.
    /// </summary>
    [Fact]
    public void TotalesDeCajaConciliacionYLinea()
    {
        var fecha = new DateTime(2025, 3, 1);
        int idCaja, idConciliacion;
        using (var bd = tscFactu.NuevoContexto())
        {
            var caja = new cajas { Descripcion = "CAJA TOTALES", idEmpresa = 1, SaldoAlCierre = 100.125 };
            var cierre = new movimientoscaja { idCajaNavigation = caja, Tipo = (int)TipoMovimientoEnum.CIERRE_CAJA, SaldoAntesCierre = 40, Fecha = fecha, FechaCreacion = fecha };
            var conciliacion = new conciliacionesbancarias { idCajaNavigation = caja, FechaConciliacion = fecha, FechaInicio = new DateOnly(2025, 3, 1), FechaFin = new DateOnly(2025, 3, 31) };
            // Both movements are closed by cierre and reconciled by conciliacion.
            foreach (var importe in new[] { 30.0, -12.5 })
                bd.movimientoscaja.Add(new movimientoscaja { idCajaNavigation = caja, Importe = importe, Fecha = fecha, FechaCreacion = fecha, idMovimientoCierreNavigation = cierre, idConciliacionNavigation = conciliacion });
            // Neither closed nor reconciled, so it is the only amount still pending closing.
            bd.movimientoscaja.Add(new movimientoscaja { idCajaNavigation = caja, Importe = 2.125, Fecha = fecha, FechaCreacion = fecha });
            var extracto = new extractosbancarios { idCajaNavigation = caja, idUsuario = 1, FechaLectura = fecha, FechaInicial = new DateOnly(2025, 3, 1), FechaFinal = new DateOnly(2025, 3, 31) };
            bd.movimientosbancarios.Add(new movimientosbancarios { idExtractoBancarioNavigation = extracto, Importe = 17.5, idConciliacionNavigation = conciliacion });
            bd.GuardarCambios();
            (idCaja, idConciliacion) = (caja.idCaja, conciliacion.idConciliacion);
        }
        using (var bd = tscFactu.NuevoContexto())
        {
            var caja = bd.cajas.Single(x => x.idCaja == idCaja);
            Assert.Equal(2.125, caja.SaldoPendienteCierre);
            // 102.26 matches 100.125 and 2.125 each rounded to two places and then added, 100.13 +
            // 2.13; the exact sum would be 102.25.
            Assert.Equal(102.26, caja.SaldoActual);
            var cierre = caja.movimientoscaja.Single(x => x.Tipo == (int)TipoMovimientoEnum.CIERRE_CAJA);
            // 17.5 is 30 - 12.5; 57.5 is SaldoAntesCierre 40 plus 17.5; entries and exits split
            // the positive and negative amounts, with the exit given as a positive 12.5.
            Assert.Equal((17.5, 57.5, 30.0, 12.5), (cierre.ImporteCerrado, cierre.SaldoDespuesCierre, cierre.ImporteEntradasMovimientosCerrados, cierre.ImporteSalidasMovimientosCerrados));
            var conciliacion = bd.conciliacionesbancarias.Single(x => x.idConciliacion == idConciliacion);
            // Both sides are 17.5: the one bank movement, and the reconciled cash movements 30 -
            // 12.5.
            Assert.Equal((17.5, 17.5), (conciliacion.ImporteExtractosConciliados, conciliacion.ImporteApuntesConciliados));
            var banco = conciliacion.movimientosbancarios.Single();
            Assert.True(banco.Conciliado);
            // Once ConciliacionActual_TMP points at a reconciliation other than the movement's
            // own, Conciliado turns false.
            banco.ConciliacionActual_TMP = new conciliacionesbancarias { idConciliacion = -1 };
            Assert.False(banco.Conciliado);
        }
        // 0.125 becomes 0.13, so halves round away from zero, not to the even 0.12.
        Assert.Equal(0.13, new detallesfacturas { Cantidad = 1, Precio = 0.125 }.Importe);
    }
}
