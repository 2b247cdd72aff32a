using bdFactu.db;
using Microsoft.EntityFrameworkCore;
using renveVik;
using Xunit;

namespace bdFactu.Tests;

public class ContextoTests
{
    /// <summary>
    /// tscFactu opens on LANVEDEX_CONEXION and does quataLio's work through ItsContexto: field
    /// length, unique check for a new and an existing record, add, delete and save.
    /// </summary>
    [Fact]
    public void ItsContexto_LongitudUnicidadAltaYBaja()
    {
        using var bd = tscFactu.NuevoContexto("", true, false, false, "");
        Assert.Contains("Database=" + bd.Database.GetDbConnection().Database, Environment.GetEnvironmentVariable("LANVEDEX_CONEXION"));
        ItsContexto c = bd;
        Assert.Equal(20, c.ObtieneLongitudCampo("empresas", "CIF"));
        Assert.Equal(-1, c.ObtieneLongitudCampo("ficheros", "Observaciones"));

        var f = new fiestas { Descripcion = "FIESTA " + Datos.Sufijo(), Fecha = new DateOnly(2025, 5, 2) };
        Assert.True(c.CompruebaUnico(EstadosAplicacion.Añadiendo, "Descripcion", f.Descripcion, "fiestas", f));
        c.AñadeObjeto(f);
        c.GuardarCambios();
        Assert.False(c.CompruebaUnico(EstadosAplicacion.Añadiendo, "Descripcion", f.Descripcion, "fiestas", new fiestas()));
        Assert.True(c.CompruebaUnico(EstadosAplicacion.Editando, "Descripcion", f.Descripcion, "fiestas", f));

        c.EliminaObjeto(f);
        c.GuardarCambios();
        using var otro = tscFactu.NuevoContexto();
        Assert.False(otro.fiestas.Any(x => x.idFiesta == f.idFiesta));
    }

    /// <summary>
    /// "Elimina línea" on a line just added to a saved invoice, and Escape on an empty new-item
    /// row, leave nothing to remove: the invoice saves with its other lines.
    /// </summary>
    [Fact]
    public void EliminaObjeto_LineaNuevaSinGuardar()
    {
        int idFactura;
        using (var bd = tscFactu.NuevoContexto())
        {
            var f = Datos.Factura(bd, Datos.Serie(bd, "E" + Datos.Sufijo()), "E/0001", new DateOnly(2025, 2, 1));
            int iva = bd.enumeraciones.First(x => x.Codigo == "PIVA.21").idEnumeracion;
            f.detallesfacturas.Add(new detallesfacturas { idProductoNavigation = new productos { Descripcion = "PRODUCTO", idEmpresa = 1 }, Cantidad = 1, Precio = 100, idTipoIVA = iva });
            bd.GuardarCambios();
            idFactura = f.idFactura;
        }
        using (var bd = tscFactu.NuevoContexto())
        {
            ItsContexto c = bd;
            var f = bd.facturas.Single(x => x.idFactura == idFactura);
            var d = f.detallesfacturas.First();
            var linea = new detallesfacturas { idProducto = d.idProducto, Cantidad = 2, Precio = 5, idTipoIVA = d.idTipoIVA };
            f.detallesfacturas.Add(linea);
            c.EliminaObjeto(linea);
            f.detallesfacturas.Remove(linea);
            c.EliminaObjeto(null);
            c.GuardarCambios();
        }
        using var otro = tscFactu.NuevoContexto();
        Assert.Equal(new[] { 100.0 }, otro.detallesfacturas.Where(x => x.idFactura == idFactura).Select(x => x.Precio));
    }
}
