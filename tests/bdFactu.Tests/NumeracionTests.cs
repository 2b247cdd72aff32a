using bdFactu.db;
using Xunit;

namespace bdFactu.Tests;

public class NumeracionTests
{
    /// <summary>
    /// The next number follows the highest one of the series (and year, for a series with year);
    /// a series issued by the customer gets no number.
    /// </summary>
    [Fact]
    public void ObtieneNumeroFactura_PorTipoDeSerie()
    {
        string s = Datos.Sufijo();
        using (var bd = tscFactu.NuevoContexto())
        {
            var conAño = Datos.Serie(bd, "A" + s, 0);
            var sinAño = Datos.Serie(bd, "B" + s, 1);
            Datos.Serie(bd, "C" + s, 2);
            Datos.Factura(bd, conAño, $"A{s}25/0007", new DateOnly(2025, 2, 1));
            Datos.Factura(bd, conAño, $"A{s}24/0010", new DateOnly(2024, 12, 1));
            Datos.Factura(bd, sinAño, $"B{s}/0003", new DateOnly(2025, 2, 1));
            bd.GuardarCambios();
        }
        Assert.Equal($"A{s}25/0008", seriesfacturas.ObtieneNumeroFactura("A" + s, new DateOnly(2025, 3, 1)));
        Assert.Equal($"A{s}26/0001", seriesfacturas.ObtieneNumeroFactura("A" + s, new DateOnly(2026, 1, 1)));
        Assert.Equal($"B{s}/0004", seriesfacturas.ObtieneNumeroFactura("B" + s, new DateOnly(2026, 1, 1)));
        Assert.Equal("", seriesfacturas.ObtieneNumeroFactura("C" + s, new DateOnly(2025, 3, 1)));
    }

    /// <summary>A new receipt takes the invoice number and the next counter after the invoice's receipts.</summary>
    [Fact]
    public void EstableceNumeroRecibo_SiguienteDeLaFactura()
    {
        int idFactura;
        using (var bd = tscFactu.NuevoContexto())
        {
            var f = Datos.Factura(bd, Datos.Serie(bd, "R" + Datos.Sufijo()), "R/0001", new DateOnly(2025, 2, 1));
            var caja = new cajas { Descripcion = "CAJA RECIBOS", idEmpresa = 1 };
            f.movimientoscaja.Add(new movimientoscaja { NumeroRecibo = "R/0001.002", idCajaNavigation = caja, Importe = 10 });
            bd.GuardarCambios();
            idFactura = f.idFactura;
        }
        using (var bd = tscFactu.NuevoContexto())
        {
            var recibo = new movimientoscaja { idFacturaNavigation = bd.facturas.Single(x => x.idFactura == idFactura) };
            recibo.EstableceNumeroRecibo();
            Assert.Equal("R/0001.003", recibo.NumeroRecibo);
        }
    }

    /// <summary>A series added after an invoice was numbered in this run is numbered too.</summary>
    [Fact]
    public void ObtieneNumeroFactura_SerieNuevaEnLaSesion()
    {
        string s = Datos.Sufijo();
        using (var bd = tscFactu.NuevoContexto())
        {
            Datos.Serie(bd, "N" + s, 1);
            bd.GuardarCambios();
        }
        Assert.Equal($"N{s}/0001", seriesfacturas.ObtieneNumeroFactura("N" + s, new DateOnly(2025, 3, 1)));
        using (var bd = tscFactu.NuevoContexto())
        {
            Datos.Serie(bd, "M" + s, 1);
            bd.GuardarCambios();
        }
        Assert.Equal($"M{s}/0001", seriesfacturas.ObtieneNumeroFactura("M" + s, new DateOnly(2025, 3, 1)));
    }
}
