using bdFactu.db;
using Xunit;

namespace bdFactu.Tests;

public class VerifactuTests
{
    /// <summary>
    /// The QR link follows the VF.SI-* row in force on the invoice date (production when its
    /// ValorNumerico4 is positive); the state is the last record's; a series whose Verifactu type
    /// is an R type makes the invoice rectifying.
    /// </summary>
    [Fact]
    public void EnlaceQR_Estado_Y_Rectificativa()
    {
        int idProd, idTest;
        using (var bd = tscFactu.NuevoContexto())
        {
            bd.enumeraciones.Add(new enumeraciones { idGrupoEnumeracion = 13, Codigo = "VF.SI-2030", Fecha1 = new DateTime(2030, 1, 1), ValorNumerico4 = 1 });
            var prod = Datos.Factura(bd, Datos.Serie(bd, "V" + Datos.Sufijo(), 0, 3), "V/0001", new DateOnly(2030, 6, 1), 100, 21.005);
            var test = Datos.Factura(bd, Datos.Serie(bd, "W" + Datos.Sufijo(), 0, 1), "W/0001", new DateOnly(2025, 6, 1));
            prod.registrosverifactu.Add(new registrosverifactu { Estado = (int)registrosverifactu.EstadoEnum.INCORRECTO, FechaGeneracion = DateTime.Now });
            prod.registrosverifactu.Add(new registrosverifactu { Estado = (int)registrosverifactu.EstadoEnum.ACEPTADO_CON_ERRORES, FechaGeneracion = DateTime.Now });
            bd.GuardarCambios();
            (idProd, idTest) = (prod.idFactura, test.idFactura);
        }
        using (var bd = tscFactu.NuevoContexto())
        {
            var prod = bd.facturas.Single(x => x.idFactura == idProd);
            var test = bd.facturas.Single(x => x.idFactura == idTest);
            Assert.Equal($"{facturas.Prod}?nif=B00000000&numserie=V/0001&fecha=01-06-2030&importe=121.01", prod.EnlaceQR);
            Assert.True(prod.QRVisible);
            Assert.StartsWith(facturas.TestValidate + "?", test.EnlaceQR);
            Assert.False(test.QRVisible);
            Assert.Equal(facturas.EstadoVerifactuEnum.ACEPTADO_CON_ERRORES, prod.EstadoVerifactu);
            Assert.Equal(facturas.EstadoVerifactuEnum.SIN_REGISTROS, test.EstadoVerifactu);
            Assert.True(prod.EsRectificativa);
            Assert.False(test.EsRectificativa);
        }
    }
}
