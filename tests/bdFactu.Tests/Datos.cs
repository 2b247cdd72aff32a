using bdFactu.db;
using Xunit;

// The tests share one database and the entities' static caches: they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace bdFactu.Tests;

/// <summary>Rows the tests insert: a customer, a series and an invoice of the seeded company.</summary>
static class Datos
{
    public static string Sufijo() => Guid.NewGuid().ToString("N")[..5].ToUpper();

    public static seriesfacturas Serie(tscFactu bd, string Serie, int Tipo = 0, int TipoVerifactu = 1) =>
        bd.seriesfacturas.Add(new seriesfacturas { Serie = Serie, Descripcion = Serie, Tipo = Tipo, NumeroDigitos = 4, TipoVerifactu = TipoVerifactu, idEmpresa = 1 }).Entity;

    public static facturas Factura(tscFactu bd, seriesfacturas Serie, string Numero, DateOnly Fecha, double Base = 100, double Iva = 21)
    {
        var cliente = new entidades { RazonSocial = "CLIENTE " + Numero, EsCliente = true, idEmpresa = 1 };
        return bd.facturas.Add(new facturas { idSerieFacturaNavigation = Serie, idClienteNavigation = cliente, NumeroFactura = Numero, FechaFactura = Fecha,
            FechaEmision = Fecha.ToDateTime(TimeOnly.MinValue), TotalBaseImponible = Base, TotalIVA = Iva, TotalFactura = Base + Iva }).Entity;
    }
}
