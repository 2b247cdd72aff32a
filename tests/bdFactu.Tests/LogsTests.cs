/*
 * Checks the audit trail: rows written directly by GeneraLog, and the snapshots GuardarCambios
 * writes when a context is opened with logging for one application code. Each test saves through
 * one context and reads back with a fresh one, turning the Log text into an entity again with
 * DeserializarSinErrores before comparing key fields. Related data such as invoice lines, attached
 * files, receipts and suppliers goes into separate log rows. Their idRelacionado points to the
 * main row's idLog, and their Aplicacion says what they hold. Leido fetches and checks one such
 * row.
 */
using bdFactu.db;
using Xunit;

namespace bdFactu.Tests;

public class LogsTests
{
    /// <summary>GeneraLog stores a row with the server time, the client ip, the user and the version.</summary>
    [Fact]
    public void GeneraLog_GuardaElRegistro()
    {
        // GeneraLog copies these static settings into the row, so they are set before the call to
        // match them later.
        Utilidades.Usuario = "USUARIOADMIN";
        Utilidades.VersionPrograma = "1.0-test";
        using var bd = tscFactu.NuevoContexto();
        // The returned value is the new row's idLog, used to find it again; the 7 is stored as the
        // row's id.
        int idLog = logs.GeneraLog(bd, "entidades", "ENTIDADES", 7, null, "MODIFICACION", "texto del cambio", true);
        using var otro = tscFactu.NuevoContexto();
        var l = otro.logs.Single(x => x.idLog == idLog);
        Assert.Equal(("ENTIDADES", 7, "texto del cambio", "USUARIOADMIN", "1.0-test", true), (l.Aplicacion, l.id, l.Log, l.Usuario, l.VersionPrograma, l.SuperUsuario));
        // The stored ip must equal the context's own ip and must not be the placeholder text for
        // an unknown address.
        Assert.Equal(bd.ip, l.ip);
        Assert.NotEqual("** desconocida **", l.ip);
        Assert.NotNull(l.FechaHora);
    }

    /// <summary>
    /// A context opened with logs for FACTURAS writes, on each save, a snapshot of each saved
    /// invoice with its lines (a DETALLESFACTURAS log related to it) that lanveDex reads back with
    /// DeserializarSinErrores; other tables are not logged there.
    /// </summary>
    [Fact]
    public void GuardarCambios_EscribeLaInstantaneaQue005Lee()
    {
        // FACTURAS is the application whose saves this context logs, as the assertions below show.
        using var bd = tscFactu.NuevoContexto("", true, false, true, "FACTURAS");
        var f = Datos.Factura(bd, Datos.Serie(bd, "L" + Datos.Sufijo()), "L/0001", new DateOnly(2025, 4, 30));
        var producto = new productos { Descripcion = "PRODUCTO", idEmpresa = 1 };
        int iva = bd.enumeraciones.First(x => x.Codigo == "PIVA.21").idEnumeracion;
        f.detallesfacturas.Add(new detallesfacturas { idProductoNavigation = producto, Cantidad = 1, Precio = 100, idTipoIVA = iva, PorcentajeIVA = 21 });
        // First save: the invoice is logged as Added.
        bd.GuardarCambios();
        f.Observaciones = "CAMBIADA";
        f.detallesfacturas.Add(new detallesfacturas { idProductoNavigation = producto, Cantidad = 2, Precio = 5, idTipoIVA = iva, Observaciones = "SEGUNDA" });
        // Second save, after changing the invoice and adding a line: the invoice is logged as
        // Modified, and its snapshot holds both lines.
        bd.GuardarCambios();

        using var otro = tscFactu.NuevoContexto();
        // Ordered by idLog so that l[0] is the first save and l[1] the second.
        var l = otro.logs.Where(x => x.id == f.idFactura && x.Aplicacion == "FACTURAS").OrderBy(x => x.idLog).ToList();
        Assert.Equal(new[] { "Added", "Modified" }, l.Select(x => x.Tipo));
        var copia = (facturas)renveVik.Utilidades.DeserializarSinErrores(l[1].Log, typeof(facturas));
        // 121.0 is the TotalFactura of Datos.Factura's defaults: base 100 plus IVA 21.
        Assert.Equal((f.idFactura, "L/0001", new DateOnly(2025, 4, 30), "CAMBIADA", 121.0, f.idCliente), (copia.idFactura, copia.NumeroFactura, copia.FechaFactura, copia.Observaciones, copia.TotalFactura, copia.idCliente));
        var lineas = otro.logs.Single(x => x.idRelacionado == l[1].idLog && x.Aplicacion == "DETALLESFACTURAS");
        var d = (List<detallesfacturas>)renveVik.Utilidades.DeserializarSinErrores(lineas.Log, typeof(List<detallesfacturas>));
        // Ordered by idDetalle so the line saved first comes first; that line has no
        // Observaciones, hence the null.
        Assert.Equal(new[] { (f.idFactura, producto.idProducto, 1.0, 100.0, iva, (string)null), (f.idFactura, producto.idProducto, 2.0, 5.0, iva, "SEGUNDA") },
            d.OrderBy(x => x.idDetalle).Select(x => (x.idFactura, x.idProducto, x.Cantidad, x.Precio, x.idTipoIVA, x.Observaciones)));
        // No unrelated FACTURAS row names any table but facturas, so the product, customer and
        // series saved alongside are not logged as main rows.
        Assert.False(otro.logs.Any(x => x.idRelacionado == null && x.Aplicacion == "FACTURAS" && x.Tabla != "facturas"));
    }

    /// <summary>A cash movement's log gets its file as a FICHEROS log related to it, read back as ucMovimientoCaja reads it.</summary>
    [Fact]
    public void GuardarCambios_EscribeElFicheroDelMovimiento()
    {
        using var bd = tscFactu.NuevoContexto("", true, false, true, "MOVIMIENTOSCAJA");
        var fecha = new DateTime(2025, 2, 3, 10, 0, 0);
        var caja = bd.cajas.Add(new cajas { Descripcion = "Caja fichero test", idEmpresa = 1 }).Entity;
        // The file is attached through the navigation, so the same save inserts it and fills
        // m.idFichero.
        var m = new movimientoscaja { Importe = 5, Tipo = (int)TipoMovimientoEnum.OTROS_GASTOS_O_INGRESOS, Fecha = fecha, FechaCreacion = fecha,
            idFicheroNavigation = new ficheros { Descripcion = "TICKET", Fecha = fecha, NombreFichero = "ticket.pdf", Fichero = new byte[] { 1, 2, 3 } } };
        caja.movimientoscaja.Add(m);
        bd.GuardarCambios();

        using var otro = tscFactu.NuevoContexto();
        // Exactly one MOVIMIENTOSCAJA row for this movement; its idLog is the anchor of the file's
        // related row.
        var l = otro.logs.Single(x => x.id == m.idMovimiento && x.Aplicacion == "MOVIMIENTOSCAJA");
        var fichero = (ficheros)renveVik.Utilidades.DeserializarSinErrores(otro.logs.Single(x => x.idRelacionado == l.idLog && x.Aplicacion == "FICHEROS").Log, typeof(ficheros));
        // m.idFichero is read after the save has filled it in.
        Assert.Equal((m.idFichero.Value, "TICKET", "ticket.pdf"), (fichero.idFichero, fichero.Descripcion, fichero.NombreFichero));
        Assert.Equal(new byte[] { 1, 2, 3 }, fichero.Fichero);
    }

    /// <summary>
    /// A received invoice saved through a context opened as ucFacturaRecibida opens it gets its
    /// FACTURASRECIBIDAS log, with its lines, receipts and supplier as logs related to it.
    /// </summary>
    [Fact]
    public void GuardarCambios_EscribeLaFacturaRecibidaConSusLineasYRecibos()
    {
        // Opened with FACTURASRECIBIDAS as the logged application.
        using var bd = tscFactu.NuevoContexto("", true, false, true, "FACTURASRECIBIDAS");
        var proveedor = new entidades { RazonSocial = "PROVEEDOR " + Datos.Sufijo(), EsProveedor = true, idEmpresa = 1 };
        var fecha = new DateOnly(2025, 5, 6);
        var r = bd.facturasrecibidas.Add(new facturasrecibidas { NumeroFactura = "R-1", FechaFactura = fecha, FechaRegistro = fecha, idProveedorNavigation = proveedor,
            TotalBaseImponible = 100, TotalIVA = 21, TotalFactura = 121 }).Entity;
        int iva = bd.enumeraciones.First(x => x.Codigo == "PIVA.21").idEnumeracion;
        r.detallesfacturasrecibidas.Add(new detallesfacturasrecibidas { idProductoNavigation = new productos { Descripcion = "COMPRA", idEmpresa = 1 }, Cantidad = 1, Precio = 100, idTipoIva = iva });
        // The receipt and its new cash box are added through the invoice, so the save sets the
        // receipt's idFacturaRecibida.
        r.movimientoscaja.Add(new movimientoscaja { idCajaNavigation = new cajas { Descripcion = "Caja recibida test", idEmpresa = 1 }, Importe = -121,
            Tipo = (int)TipoMovimientoEnum.RECIBO_PROVEEDOR, Fecha = DateTime.Today, FechaCreacion = DateTime.Today });
        bd.GuardarCambios();

        using var otro = tscFactu.NuevoContexto();
        var l = otro.logs.Single(x => x.id == r.idFactura && x.Aplicacion == "FACTURASRECIBIDAS");
        var copia = (facturasrecibidas)renveVik.Utilidades.DeserializarSinErrores(l.Log, typeof(facturasrecibidas));
        Assert.Equal(("R-1", proveedor.idEntidad, 121.0), (copia.NumeroFactura, copia.idProveedor, copia.TotalFactura));
        Leido<List<detallesfacturasrecibidas>>(otro, l, "DETALLESFACTURASRECIBIDAS", d => Assert.Equal((r.idFactura, 100.0), (d.Single().idFactura, d.Single().Precio)));
        // Receipts of a received invoice are related under the code MOVIMIENTOSCAJA_FR, not
        // MOVIMIENTOSCAJA.
        Leido<List<movimientoscaja>>(otro, l, "MOVIMIENTOSCAJA_FR", m => Assert.Equal((r.idFactura, -121.0), (m.Single().idFacturaRecibida, m.Single().Importe)));
        Leido<entidades>(otro, l, "ENTIDADES", p => Assert.Equal(proveedor.RazonSocial, p.RazonSocial));
    }

    /// <summary>
    /// Finds the single row related to Log under the given Aplicacion, turns its Log text back into
    /// a T and hands it to Comprueba; Single throws when there is no such row or more than one.
    /// </summary>
    static void Leido<T>(tscFactu bd, logs Log, string Aplicacion, Action<T> Comprueba) =>
        Comprueba((T)renveVik.Utilidades.DeserializarSinErrores(bd.logs.Single(x => x.idRelacionado == Log.idLog && x.Aplicacion == Aplicacion).Log, typeof(T)));
}
