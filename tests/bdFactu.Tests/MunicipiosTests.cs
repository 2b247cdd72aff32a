using bdFactu.db;
using Microsoft.EntityFrameworkCore;
using Xunit;

namespace bdFactu.Tests;

public class MunicipiosTests
{
    /// <summary>
    /// A known town is found by postcode and name, a known town under a new postcode gets that
    /// postcode, an unknown town becomes a new municipality of the province; entidades and almacenes
    /// show the town and province of their municipality.
    /// </summary>
    [Fact]
    public void MunicipioMasCoincidente_YTextosDePoblacion()
    {
        using var bd = tscFactu.NuevoContexto();
        bd.Database.ExecuteSqlRaw("DELETE FROM codigospostales WHERE CodigoPostal LIKE '99%'");
        bd.Database.ExecuteSqlRaw("DELETE FROM municipios WHERE CodigoProvincia = '99'");
        bd.Database.ExecuteSqlRaw("DELETE FROM provincias WHERE CodigoProvincia = '99'");
        bd.provincias.Add(new provincias { CodigoProvincia = "99", Nombre = "PROVINCIA PRUEBA" });
        bd.municipios.Add(new municipios { CodigoMunicipio = "99001", CodigoProvincia = "99", Nombre = "VILLA DE PRUEBA" });
        bd.codigospostales.Add(new codigospostales { CodigoMunicipio = "99001", CodigoPostal = "99001" });
        bd.GuardarCambios();

        Assert.Equal("99001", municipios.ObtieneCodigoMunicipioMasCoincidente(bd, "99001", "VILLA DE PRUEBA"));
        Assert.Equal("99001", municipios.ObtieneCodigoMunicipioMasCoincidente(bd, "99002", "Villa de Prueba"));
        Assert.True(bd.codigospostales.Any(x => x.CodigoPostal == "99002" && x.CodigoMunicipio == "99001"));
        Assert.Equal("99A00", municipios.ObtieneCodigoMunicipioMasCoincidente(bd, "99003", "OTRO PUEBLO"));
        Assert.Equal("OTRO PUEBLO", bd.municipios.Single(x => x.CodigoMunicipio == "99A00").Nombre);
        // A postcode of two towns: the exact name is read from the database, not the list passed in.
        bd.codigospostales.Add(new codigospostales { CodigoMunicipio = "99A00", CodigoPostal = "99001" });
        bd.GuardarCambios();
        Assert.Equal("99001", municipios.ObtieneCodigoMunicipioMasCoincidente(bd, new List<codigospostales>(), new List<municipios>(), "99001", "VILLA DE PRUEBA"));

        municipios.ListaPoblaciones = null;
        var e = new entidades { CodigoMunicipio = "99001", CodigoPostal = "99001" };
        Assert.Equal("VILLA DE PRUEBA (PROVINCIA PRUEBA)", e.PoblacionProvincia);
        Assert.Equal("99001 VILLA DE PRUEBA (PROVINCIA PRUEBA)", e.DireccionCompleta);
        var a = new almacenes { CodigoMunicipio = "99001" };
        Assert.Equal("VILLA DE PRUEBA", a.Poblacion);
        Assert.Equal("PROVINCIA PRUEBA", a.Provincia);
    }
}
