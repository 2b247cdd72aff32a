Imports bdFactu
Imports bdFactu.db
Imports rennoNo8.Extensiones

''' <summary>
''' The DbContext extensions of rennoNo8 on the program's context (tscFactu on the database that
''' LANVEDEX_CONEXION names, with the reference rows of bdFactu's SQL).
''' </summary>
Public Class TscFactuTests

    ''' <summary>
    ''' The property names match the selected column names, which is how ExecSQL fills each row.
    ''' </summary>
    Private Class CodigoDescripcion
        Public Property Codigo As String
        Public Property Descripcion As String
    End Class

    <Fact>
    Public Sub AhoraMySql_e_IP_del_servidor()
        Using bd = tscFactu.NuevoContexto()
            ' The server time is compared with the local clock, one minute either way, so the test
            ' assumes both clocks agree closely and use the same time zone.
            Assert.InRange(bd.AhoraMySql(), Now.AddMinutes(-1), Now.AddMinutes(1))
            ' Inside a connection the caller opened, the time is read and the connection stays open.
            bd.Database.OpenConnection()
            Assert.InRange(bd.AhoraMySql(), Now.AddMinutes(-1), Now.AddMinutes(1))
            ' AhoraMySql must not close a connection that it did not open.
            Assert.Equal(Data.ConnectionState.Open, bd.Database.GetDbConnection().State)
            bd.Database.CloseConnection()
            ' The address is expected without a port, so it has no colon, and the same value must
            ' then be in bd.ip.
            Dim ip = rennoNo8.DatabaseHelper.ObtieneIPMysql(bd)
            Assert.NotEqual("** desconocida **", ip)
            Assert.DoesNotContain(":", ip)
            Assert.Equal(ip, bd.ip)
        End Using
    End Sub

    <Fact>
    Public Sub Query_Longitud_y_Unicidad_por_nombre_de_tabla()
        Using bd = tscFactu.NuevoContexto()
            ' Query takes the entity's full type name and returns untyped rows, hence the Cast.
            Dim paises = bd.Query("bdFactu.db.enumeraciones").Cast(Of enumeraciones).Where(Function(x) x.Codigo = "PAIS.ES").ToList
            Assert.Equal("ESPAÑA", Assert.Single(paises).Descripcion)
            ' The CIF column's declared maximum length is 20. A path through a navigation property
            ' gives -1, and an unknown table throws.
            Assert.Equal(20, bd.ObtieneMaximaLongitudCampo("bdFactu.db", "empresas", "CIF"))
            Assert.Equal(-1, bd.ObtieneMaximaLongitudCampo("bdFactu.db", "empresas", "idLogo1Navigation.Fichero"))
            Assert.Throws(Of Exception)(Function() bd.ObtieneMaximaLongitudCampo("bdFactu.db", "noexiste", "CIF"))
            ' With False, a code that already exists is not unique and a new code is. With True
            ' and the row that holds the code passed in, the check passes.
            Assert.False(bd.CompruebaRegistroUnico(False, "bdFactu.db", "enumeraciones", "Codigo", "PAIS.ES", Nothing))
            Assert.True(bd.CompruebaRegistroUnico(False, "bdFactu.db", "enumeraciones", "Codigo", "PAIS.XX", Nothing))
            Assert.True(bd.CompruebaRegistroUnico(True, "bdFactu.db", "enumeraciones", "Codigo", "PAIS.ES", paises(0)))
        End Using
    End Sub

    <Fact>
    Public Sub ExecSQL_rellena_las_propiedades_por_columna()
        Using bd = tscFactu.NuevoContexto()
            Dim filas = bd.ExecSQL(Of CodigoDescripcion)("select Codigo, Descripcion from enumeraciones where Codigo like 'PAIS.%' order by Codigo")
            Assert.Contains(filas, Function(x) x.Codigo = "PAIS.ES" AndAlso x.Descripcion = "ESPAÑA")
            ' A query with no rows gives an empty list, not Nothing.
            Assert.Empty(bd.ExecSQL(Of CodigoDescripcion)("select Codigo, Descripcion from enumeraciones where 1 = 0"))
            ' A property without its column makes the read throw, and the connection is closed again.
            Assert.ThrowsAny(Of Exception)(Function() bd.ExecSQL(Of CodigoDescripcion)("select Codigo from enumeraciones"))
            Assert.Equal(Data.ConnectionState.Closed, bd.Database.GetDbConnection().State)
        End Using
    End Sub

    <Fact>
    Public Sub GetDbContext_Clonar_y_CopiarPropiedadesDe()
        Using bd = tscFactu.NuevoContexto()
            ' A DbSet leads back to the context that owns it.
            Assert.Same(bd, bd.fiestas.GetDbContext())
            Dim f As New fiestas With {.Descripcion = "FIESTA LOCAL", .Fecha = New DateOnly(2025, 8, 15)}
            bd.fiestas.Add(f)
            ' The row is saved so that the second context reads it from the database rather than
            ' from the first context's tracked objects.
            bd.GuardarCambios()
            Using otro = tscFactu.NuevoContexto()
                Dim leida = otro.fiestas.Single(Function(x) x.idFiesta = f.idFiesta)
                ' Clonar must return a new object with the same key and values.
                Dim copia = leida.Clonar()
                Assert.NotSame(leida, copia)
                Assert.Equal((f.idFiesta, "FIESTA LOCAL", f.Fecha), (copia.idFiesta, copia.Descripcion, copia.Fecha))
                Dim destino As New fiestas
                ' CopiarPropiedadesDe fills an object that already exists, field by field,
                ' including the key.
                destino.CopiarPropiedadesDe(leida)
                Assert.Equal((f.idFiesta, "FIESTA LOCAL", f.Fecha), (destino.idFiesta, destino.Descripcion, destino.Fecha))
            End Using
        End Using
    End Sub

End Class
