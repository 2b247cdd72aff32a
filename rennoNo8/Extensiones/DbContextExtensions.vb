Imports Microsoft.EntityFrameworkCore
Imports Microsoft.EntityFrameworkCore.ChangeTracking
Imports Microsoft.EntityFrameworkCore.Internal
Imports System.Linq.Dynamic.Core
Namespace Extensiones
''' <summary>
''' Extensiones para el objeto <see cref="DbContext"/> de tipo compilado
''' </summary>
Public Module DbContextExtensions
    ''' <summary>
    ''' Dado el nombre de una entidad obtenemos un objeto IqueryAble
    ''' </summary>
    ''' <param name="context">Contexto</param>
    ''' <param name="entityName">Nombre de la entidad</param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Query(context As DbContext, entityName As String) As IQueryable

        ' The name must be the full entity type name, namespace included. For an unknown name
        ' FindEntityType returns Nothing, so reading ClrType throws.
        Return Query(context, context.Model.FindEntityType(entityName).ClrType)
    End Function

    ''' <summary>
    ''' Dado el tipo de una entidad obtenemos un objeto IqueryAble
    ''' </summary>
    ''' <param name="context">Contexto</param>
    ''' <param name="entityType">Tipo de la entidad</param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Query(context As DbContext, entityType As Type) As IQueryable
        ' The set is built for a runtime Type through EF Core internal interfaces, because
        ' DbContext.Set(Of T) needs the type at compile time. GetOrAddSet reuses the cached set
        ' for each type.
        Return CType(CType(context, IDbSetCache).GetOrAddSet(CType(context, IDbContextDependencies).GetDependencies().SetSource, entityType), IQueryable)
    End Function

    ''' <summary>
    ''' With a composite key only the name of the first key property is returned.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ObtieneCampoIndice(context As DbContext, Entidad As Object) As String
        Dim infoEntidad As EntityEntry
        infoEntidad = context.Entry(Entidad)
        Dim keyInfo = infoEntidad.Metadata.FindPrimaryKey()
        Return keyInfo.Properties.FirstOrDefault()?.Name
    End Function

    ''' <summary>
    ''' Obtiene la longitud máxima de un campo (varchar, char...)
    ''' </summary>
    ''' <param name="bd">Contexto</param>
    ''' <param name="EspacioNombres">namespace donde reside la tabla donde buscar el campo</param>
    ''' <param name="NombreTablaBase">Nombre de la tabla base donde se encuentra el campo. No use aliases </param>
    ''' <param name="NombreCampo">Nombre del campo a recuperar. Si contiene un punto se devuelve -1</param>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ObtieneMaximaLongitudCampo(bd As DbContext, EspacioNombres As String, NombreTablaBase As String, NombreCampo As String) As Integer
        Try

            ' Dotted names are not resolved. They give -1, the same as an unmapped field or a
            ' field with no maximum length.
            If NombreCampo.Contains(".") = False Then
                Dim tipo = bd.Model.FindEntityType(EspacioNombres & "." & NombreTablaBase)
                ' A missing table throws, while a missing field returns -1, so -1 alone cannot
                ' reveal a wrong table name.
                If tipo Is Nothing Then Throw New Exception("Tabla " & NombreTablaBase & " no encontrada")
                Dim propiedad = tipo.FindProperty(NombreCampo)
                If propiedad Is Nothing Then Return -1
                Dim longMax = propiedad.GetMaxLength()
                If longMax.HasValue Then
                    Return longMax
                Else
                    Return -1
                End If
            Else
                Return -1

            End If
        Catch ex As Exception
            ' The message is kept and the original exception becomes InnerException.
            Throw New Exception(ex.Message, ex)
        End Try


    End Function

    ''' <summary>
    ''' Función para ejectuar una sentencia SQL Directa
    ''' </summary>
    ''' <typeparam name="T">Tipo entidad devuelto</typeparam>
    ''' <param name="dbc">Conexión a la BBDD</param>
    ''' <param name="query">Sentencia SQL a ejecutar</param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecSQL(Of T)(dbc As DbContext, query As String) As List(Of T)
        '' Create command on the context connection.
        Using command = dbc.Database.GetDbConnection().CreateCommand()
            '' Assign SQL text to the command.
            command.CommandText = query
            ' The text runs exactly as given, with no parameters attached.
            command.CommandType = Data.CommandType.Text
            '' Open the context connection
            dbc.Database.OpenConnection()
            Dim myreturn As New List(Of T)
            Try
                '' Define internal data reader and assign command result to it.
                Using rdr As Data.Common.DbDataReader = command.ExecuteReader()
                    '' While there are any records to read, get these records and assign to
                    '' internal typed collection.
                    Dim o As T = Nothing
                    ' With no rows the result is an empty list.
                    While rdr.Read()
                        '' Use invoked T to get declared type of variable below.
                        o = Activator.CreateInstance(Of T)()
                        Dim props = o.GetType.GetProperties()

                        ' Every public property of T needs a result column with the same name, because the
                        ' reader throws IndexOutOfRangeException for an unknown column.
                        For Each pr In props
                            '' Test that the record value in this column isn't DBNull.
                            If Equals(rdr(pr.Name), DBNull.Value) = False Then
                                ' The value is assigned without conversion, so the column type must match the
                                ' property type or SetValue throws. A DBNull column leaves the property at its
                                ' default.
                                pr.SetValue(o, rdr(pr.Name))
                            End If
                        Next
                        myreturn.Add(o)
                    End While
                End Using
            Finally
                '' Close open connection after each use, also when reading throws!
                dbc.Database.CloseConnection()
            End Try
            Return myreturn
        End Using
    End Function


    ''' <summary>
    ''' Compueba si el registro existe en tabla 
    ''' </summary>
    ''' <param name="bd">Conexión a la BBDD</param>
    ''' <param name="CompruebaIndice">Desea comprobar la unicidad excluyendo el campo. Seran tenido en cuenta todos los que tengan el mismo valor</param>
    ''' <param name="EspacioNombres">Espacio de nombres a utilizar </param>
    ''' <param name="NombreTabla">Nombre de la tabla a comprobar</param>
    ''' <param name="NombreCampo">Nombre del campo a comprobar</param>
    ''' <param name="Valor">Valor buscado</param>
    ''' <param name="Entidad">Entidad a comprobar. Requerido si CompruebaIndice=true</param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function CompruebaRegistroUnico(bd As DbContext, CompruebaIndice As Boolean, EspacioNombres As String, NombreTabla As String, NombreCampo As String, Valor As Object, Entidad As Object) As Boolean

        ' This is a Dynamic LINQ predicate in which @0 binds to Parametros(0). For example,
        ' "Codigo" becomes "Codigo==@0".
        Dim Condicion As String = NombreCampo & "==@0"
        ' The value is always passed as a String, and Nothing is replaced before the conversion.
        Dim Parametros As New List(Of Object) From {If(Valor Is Nothing, "", CStr(Valor))}

        If CompruebaIndice = True Then
            '   Excluye de la búsqueda por el campo índice
            Dim QueCampoIndice = ObtieneCampoIndice(bd, Entidad)

            ' The current key value excludes the record being checked, so editing a record does
            ' not count it as its own duplicate.
            Dim ValorIndice As Object = bd.Entry(Entidad).Property(QueCampoIndice).CurrentValue
            ' For example, the predicate becomes "Codigo==@0 && Id!=@1".
            Condicion &= " && " & QueCampoIndice & "!=@1"
            Parametros.Add(ValorIndice)
        End If

        ' Any is True when another row matches. The result is inverted below, so True means
        ' unique.
        Dim existe As Boolean = bd.Query(EspacioNombres & "." & NombreTabla).Any(Condicion, Parametros.ToArray())

        '   TRUE=Campo es único
        Return Not existe

    End Function

    ''' <summary>
    ''' Obtiene la fecha y hora desde un servidor MySQL
    ''' </summary>
    ''' <param name="context"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function AhoraMySql(context As DbContext) As DateTime
        Dim connection = context.Database.GetDbConnection()
        Dim comando = connection.CreateCommand

        comando.CommandText = "select now() as Ahora"
        ' The context opens the connection only when it is closed, and then closes it again.
        context.Database.OpenConnection()
        ' The time comes from the database server clock, not the local machine. ExecuteScalar
        ' returns Object, which is converted implicitly.
        Dim Ahora As DateTime = comando.ExecuteScalar
        context.Database.CloseConnection()
        Return Ahora

    End Function
End Module
End Namespace
