Imports renveVik.Extensiones

Public Class UtilidadesTests

    ''' <summary>
    ''' Relacionado is Overridable, like an EF navigation property. The test points it at its own
    ''' object to create a cycle.
    ''' </summary>
    Public Class Dato
        Public Property id As Integer
        Public Property Nombre As String
        Public Property Fecha As DateOnly
        Public Overridable Property Relacionado As Dato
    End Class

    ' Aliases as in TipoMovimientoEnum: same value, declared after the member they name.
    Public Enum TipoConAlias
        RECIBO_PROVEEDOR = 2
        OTROS_GASTOS_O_INGRESOS = 1
        ''' <summary>
        ''' The aliases share the values of earlier members, so listing the enum must give each
        ''' value only once.
        ''' </summary>
        CompraGasto = RECIBO_PROVEEDOR
        Descapitalizacion = OTROS_GASTOS_O_INGRESOS
    End Enum

    <Fact>
    Public Sub Ttagi_y_FindType_leen_una_accion_de_menu()
        ' A menu action is tagged text: CLASE names the type, SUB the method and PAR a parameter.
        Dim accion = "<CLASE>renveVik.Sistema</CLASE><SUB>EjecutaFichero</SUB><PAR>renveVik.Tests.UtilidadesTests</PAR>"
        Assert.Equal("EjecutaFichero", Utilidades.Ttagi(accion, "SUB"))
        ' A tag that is absent gives an empty string, not Nothing.
        Assert.Equal("", Utilidades.Ttagi(accion, "ENS"))
        Assert.Same(GetType(Sistema), Utilidades.FindType(Utilidades.Ttagi(accion, "CLASE")))
        ' FindType also resolves types from the test assembly, not only from renveVik.
        Assert.Same(GetType(UtilidadesTests), Utilidades.FindType(Utilidades.Ttagi(accion, "PAR")))
        Assert.Null(Utilidades.FindType("renveVik.NoExiste"))
    End Sub

    <Fact>
    Public Sub Serializar_y_DeserializarSinErrores_devuelven_los_campos()
        Dim d As New Dato With {.id = 7, .Nombre = "Peña", .Fecha = New DateOnly(2024, 2, 29)}
        ' The self-reference means serializing must not loop forever. The reference is not
        ' restored when the XML is read back.
        d.Relacionado = d
        Dim leido As Dato = Utilidades.DeserializarSinErrores(Utilidades.Serializar(d), GetType(Dato))
        Assert.Equal({7, "Peña", New DateOnly(2024, 2, 29)}, {leido.id, leido.Nombre, leido.Fecha})
        Assert.Null(leido.Relacionado)
        ' XML with a different root gives Nothing instead of throwing.
        Assert.Null(Utilidades.DeserializarSinErrores("<otro/>", GetType(Dato)))
    End Sub

    <Fact>
    Public Sub EnumADescripcionValor_da_nombre_y_valor()
        Dim l = DescripcionValor.EnumADescripcionValor(GetType(tsExcepcion.ModoBusquedaEnum))
        ' Names come in value order 0, 1, 2 and are unchanged, since they contain no underscores.
        Assert.Equal({"EnTodaLaCadena", "DesdeExcepcionSiguiente", "SoloEnExcepcionActual"}, l.Select(Function(x) x.Descripcion))
        Assert.Equal({0, 1, 2}, l.Select(Function(x) x.Valor))
        l = DescripcionValor.EnumADescripcionValor(GetType(TipoConAlias))
        ' Underscores become spaces and the alias names are dropped. The list is ordered by value,
        ' 1 before 2, even though RECIBO_PROVEEDOR is declared first.
        Assert.Equal({"OTROS GASTOS O INGRESOS", "RECIBO PROVEEDOR"}, l.Select(Function(x) x.Descripcion))
        Assert.Equal({1, 2}, l.Select(Function(x) x.Valor))
    End Sub

    <Fact>
    Public Sub Buscar_encuentra_el_codigo_en_una_excepcion_interior()
        Dim interior As New tsExcepcion("interior", "BD-042")
        Dim ex As New Exception("fuera", New InvalidOperationException("medio", interior))
        ' The pattern ends in *, so BD-042 matches; it is found two levels down the InnerException
        ' chain.
        Assert.Same(interior, tsExcepcion.Buscar(ex, "BD-*"))
        ' When the search is limited to the outer exception, which has no code, nothing is found.
        Assert.Null(tsExcepcion.Buscar(ex, "BD-*", tsExcepcion.ModoBusquedaEnum.SoloEnExcepcionActual))
    End Sub

    <Fact>
    Public Sub TimeSpanAHoraString_pasa_de_24_horas_y_admite_negativos()
        Dim ts As TimeSpan? = New TimeSpan(1, 2, 5, 0)
        ' 1 day, 2 hours and 5 minutes is written as 26:05, because hours are counted in total and
        ' not wrapped at 24.
        Assert.Equal("26:05", ts.TimeSpanAHoraString)
        ' -90 minutes gives -01:30, with the sign before the hours. The function is also called
        ' directly on a value that is not nullable.
        Assert.Equal("-01:30", TimeSpanAHoraString(TimeSpan.FromMinutes(-90)))
    End Sub

    <Fact>
    Public Sub Extensiones_de_cadena()
        ' The domain needs a dot, and the address must have no spaces.
        Assert.True("ana.perez@empresa.es".EsEmailValido)
        Assert.False("ana.perez@empresa".EsEmailValido)
        Assert.False("ana perez@empresa.es".EsEmailValido)
        Assert.Equal("Canon Aguero", "Cañón Agüero".RemoveDiacritics)
        ' Acortar cuts the text to the given length and leaves shorter text as it is.
        Assert.Equal("TRASP", "TRASPASO".Acortar(5))
        Assert.Equal("CAJA", "CAJA".Acortar(200))
    End Sub

    <Fact>
    Public Sub ValidarDocumentoIdentidad_NIF_NIE_y_CIF()
        ' 12345678 mod 23 = 14, which is the letter Z, and 0 gives T, accepted here in lower case.
        ' X1234567L is checked as 01234567 (remainder 19, L). The hyphens in Y-1234567-X are
        ' dropped and Y counts as 1. For the CIF digits 1234567 the sum is 2+2+6+4+1+6+5 = 26, so
        ' the control is 4: B takes the digit 4 and P the letter D.
        For Each valido In {"12345678Z", "00000000t", "X1234567L", "Y-1234567-X", "B12345674", "P1234567D"}
            ' The document is passed as the message, so a failure names it.
            Assert.True(New ValidarDocumentoIdentidad(valido).EsCorrecto, valido)
        Next
        ' B1234567D fails because a B company must use a digit. The empty text and Nothing are
        ' both rejected.
        For Each erroneo In {"12345678A", "X1234567A", "B12345675", "B1234567D", "", Nothing}
            Assert.False(New ValidarDocumentoIdentidad(erroneo).EsCorrecto, erroneo)
        Next
    End Sub

End Class
