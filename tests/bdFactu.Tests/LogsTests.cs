using bdFactu.db;
using Xunit;

namespace bdFactu.Tests;

public class LogsTests
{
    /// <summary>GeneraLog stores a row with the server time, the client ip, the user and the version.</summary>
    [Fact]
    public void GeneraLog_GuardaElRegistro()
    {
        Utilidades.Usuario = "USUARIOADMIN";
        Utilidades.VersionPrograma = "1.0-test";
        using var bd = tscFactu.NuevoContexto();
        int idLog = logs.GeneraLog(bd, "entidades", "ENTIDADES", 7, null, "MODIFICACION", "texto del cambio", true);
        using var otro = tscFactu.NuevoContexto();
        var l = otro.logs.Single(x => x.idLog == idLog);
        Assert.Equal(("ENTIDADES", 7, "texto del cambio", "USUARIOADMIN", "1.0-test", true), (l.Aplicacion, l.id, l.Log, l.Usuario, l.VersionPrograma, l.SuperUsuario));
        Assert.Equal(bd.ip, l.ip);
        Assert.NotEqual("** desconocida **", l.ip);
        Assert.NotNull(l.FechaHora);
    }

    /// <summary>
    /// A context opened with logs for FACTURAS writes, on each save, a snapshot of each saved
    /// invoice that 005 reads back with DeserializarSinErrores; other tables are not logged there.
    /// </summary>
    [Fact]
    public void GuardarCambios_EscribeLaInstantaneaQue005Lee()
    {
        using var bd = tscFactu.NuevoContexto("", true, false, true, "FACTURAS");
        var f = Datos.Factura(bd, Datos.Serie(bd, "L" + Datos.Sufijo()), "L/0001", new DateOnly(2025, 4, 30));
        bd.GuardarCambios();
        f.Observaciones = "CAMBIADA";
        bd.GuardarCambios();

        using var otro = tscFactu.NuevoContexto();
        var l = otro.logs.Where(x => x.id == f.idFactura && x.Aplicacion == "FACTURAS").OrderBy(x => x.idLog).ToList();
        Assert.Equal(new[] { "Added", "Modified" }, l.Select(x => x.Tipo));
        var copia = (facturas)renveVik.Utilidades.DeserializarSinErrores(l[1].Log, typeof(facturas));
        Assert.Equal((f.idFactura, "L/0001", new DateOnly(2025, 4, 30), "CAMBIADA", 121.0, f.idCliente), (copia.idFactura, copia.NumeroFactura, copia.FechaFactura, copia.Observaciones, copia.TotalFactura, copia.idCliente));
        Assert.False(otro.logs.Any(x => x.idRelacionado == null && x.Aplicacion == "FACTURAS" && x.Tabla != "facturas"));
    }
}
