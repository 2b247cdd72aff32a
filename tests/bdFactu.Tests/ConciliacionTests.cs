/*
 * Checks that bank-reconciliation ticks are saved and read back. The test saves three till
 * movements and one bank statement line, then uses a new reconciliation to tick two of the
 * movements and the line, and saves. A fresh context reloads the rows and checks the ticks and
 * totals, then unticks one movement and the line. The last context checks that only the
 * still-ticked movement keeps the reconciliation's id. Cargados links the rows to a reconciliation
 * before any tick is read or set.
 */
using bdFactu.db;
using Xunit;

namespace bdFactu.Tests;

public class ConciliacionTests
{
    /// <summary>
    /// ucConciliacionBancaria: the rows it loads point at the reconciliation being edited
    /// (ConciliacionActual_TMP); the ticked ones are saved in it and read back as reconciled, and a
    /// row unticked when the reconciliation is reopened leaves it.
    /// </summary>
    [Fact]
    public void LasMarcasSeGuardanEnLaConciliacion()
    {
        var fecha = new DateTime(2025, 4, 10);
        int idConciliacion;
        int[] apuntes;
        int banco;
        using (var bd = tscFactu.NuevoContexto())
        {
            var caja = new cajas { Descripcion = "CAJA CONCILIACION", idEmpresa = 1, IBAN = "ES" + Datos.Sufijo(), Tipo = (int)cajas.TipoCajaEnum.BANCO };
            var extracto = new extractosbancarios { idCajaNavigation = caja, idUsuario = 1, FechaLectura = fecha, FechaInicial = new DateOnly(2025, 4, 1), FechaFinal = new DateOnly(2025, 4, 30) };
            // ToList forces the lazy Select, so each of the three movements is added before the
            // save.
            var movimientos = new[] { 30.0, -12.5, 7 }.Select(x => bd.movimientoscaja.Add(new movimientoscaja { idCajaNavigation = caja, Importe = x, Fecha = fecha, FechaCreacion = fecha }).Entity).ToList();
            var linea = bd.movimientosbancarios.Add(new movimientosbancarios { idExtractoBancarioNavigation = extracto, Importe = 17.5, FechaOperacion = new DateOnly(2025, 4, 10) }).Entity;
            // Later contexts find the rows only by these ids, which are read after the save.
            bd.GuardarCambios();
            (apuntes, banco) = (movimientos.Select(x => x.idMovimiento).ToArray(), linea.idMovimientoBancario);
        }

        // A new reconciliation, added by quataLio's save as the screen's DataContext.
        using (var bd = tscFactu.NuevoContexto("", true, false, false, ""))
        {
            // The reconciliation belongs to the till created above, found through its first
            // movement.
            var conciliacion = new conciliacionesbancarias { FechaConciliacion = fecha, Anno = 2025, Mes = 4, idCaja = bd.movimientoscaja.First(x => x.idMovimiento == apuntes[0]).idCaja };
            var (caja, lineas) = Cargados(bd, conciliacion, apuntes, banco);
            // Ticks the 30 and -12.5 movements, which sum to 17.5 and match the single 17.5 bank
            // line; the 7 movement stays unticked.
            caja[0].Conciliado = caja[1].Conciliado = lineas[0].Conciliado = true;
            bd.AñadeObjeto(conciliacion);
            bd.GuardarCambios();
            idConciliacion = conciliacion.idConciliacion;
        }
        // A new context, so the ticks come from the database and not from the objects tracked by
        // the previous context.
        using (var bd = tscFactu.NuevoContexto())
        {
            var conciliacion = bd.conciliacionesbancarias.Single(x => x.idConciliacion == idConciliacion);
            // The reloaded rows must be linked to the saved reconciliation again before their
            // ticks are read or changed.
            var (caja, lineas) = Cargados(bd, conciliacion, apuntes, banco);
            // Expected order: the three movements (30, -12.5, 7), then the bank line.
            Assert.Equal(new[] { true, true, false, true }, caja.Select(x => x.Conciliado).Append(lineas[0].Conciliado));
            // 30 + (-12.5) = 17.5 for the movements, and 17.5 for the one ticked bank line.
            Assert.Equal((17.5, 17.5), (conciliacion.ImporteApuntesConciliados, conciliacion.ImporteExtractosConciliados));
            // Reopening and unticking -12.5 and the line should take both out of the
            // reconciliation.
            caja[1].Conciliado = lineas[0].Conciliado = false;
            bd.GuardarCambios();
        }
        using (var bd = tscFactu.NuevoContexto())
        {
            // Only the 30 movement is still ticked, so only it keeps the id.
            Assert.Equal(new int?[] { idConciliacion, null, null }, apuntes.Select(a => bd.movimientoscaja.Single(x => x.idMovimiento == a).idConciliacion));
            Assert.Null(bd.movimientosbancarios.Single(x => x.idMovimientoBancario == banco).idConciliacion);
        }
    }

    /// <summary>The rows as ucConciliacionBancaria's ObtieneExtractosYApuntes hands them to its grids.</summary>
    static (List<movimientoscaja>, List<movimientosbancarios>) Cargados(tscFactu bd, conciliacionesbancarias conciliacion, int[] apuntes, int banco)
    {
        // Single throws if any id no longer matches exactly one movement, and the list keeps the
        // order of apuntes.
        var caja = apuntes.Select(a => bd.movimientoscaja.Single(x => x.idMovimiento == a)).ToList();
        // An unknown banco gives an empty list, and the callers' lineas[0] then throws.
        var lineas = bd.movimientosbancarios.Where(x => x.idMovimientoBancario == banco).ToList();
        caja.ForEach(x => x.ConciliacionActual_TMP = conciliacion);
        lineas.ForEach(x => x.ConciliacionActual_TMP = conciliacion);
        return (caja, lineas);
    }
}
