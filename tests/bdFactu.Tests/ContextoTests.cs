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
}
