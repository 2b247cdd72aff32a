Imports System.Globalization
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Funciones generales de la aplicación.
''' </summary>
Public Module Utilidades

    ''' <summary>
    ''' Valor de la etiqueta de un texto de acción de menú o proceso, con la forma
    ''' &lt;CLASE&gt;lanveDex.FuncionesDinamicas&lt;/CLASE&gt;&lt;SUB&gt;AbrirAplicacion&lt;/SUB&gt;&lt;PAR&gt;lanveDex.ucEntidades&lt;/PAR&gt;.
    ''' Devuelve "" si la etiqueta no está.
    ''' </summary>
    Public Function Ttagi(Texto As String, Etiqueta As String) As String
        If Texto Is Nothing Then Return ""
        Dim ini = Texto.IndexOf("<" & Etiqueta & ">", StringComparison.OrdinalIgnoreCase)
        If ini < 0 Then Return ""
        ini += Etiqueta.Length + 2
        Dim fin = Texto.IndexOf("</" & Etiqueta & ">", ini, StringComparison.OrdinalIgnoreCase)
        If fin < 0 Then Return ""
        Return Texto.Substring(ini, fin - ini).Trim
    End Function

    ''' <summary>
    ''' Busca un tipo por su nombre completo (sin distinguir mayúsculas) en los ensamblados
    ''' cargados. Nothing si no está.
    ''' </summary>
    Public Function FindType(Nombre As String) As Type
        For Each a In AppDomain.CurrentDomain.GetAssemblies()
            Dim t = a.GetType(Nombre, False, True)
            If t IsNot Nothing Then Return t
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Valor de una clave en una cadena de pares: ExtraeValorCadena("a, Version=1.0.0.0", "Version", ",", "=")
    ''' da "1.0.0.0". "" si la clave no está.
    ''' </summary>
    Public Function ExtraeValorCadena(Cadena As String, Clave As String, SeparadorElementos As String, SeparadorValor As String) As String
        For Each elemento In Cadena.Split(SeparadorElementos)
            Dim partes = elemento.Split(New String() {SeparadorValor}, 2, StringSplitOptions.None)
            If partes.Length = 2 AndAlso partes(0).Trim.Equals(Clave, StringComparison.OrdinalIgnoreCase) Then Return partes(1).Trim
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Nombres de los meses, de Enero a Diciembre.
    ''' </summary>
    Public Function Meses() As List(Of DescripcionValor)
        Return Enumerable.Range(1, 12).Select(Function(m) New DescripcionValor With {.Descripcion = clFuncionesGenericas.MesEnCastellano(New Date(2000, m, 1)), .Valor = m}).ToList
    End Function

    ''' <summary>
    ''' Convierte una fecha en texto: AAAAMMDD si FormatoAAAAMMDD, si no DDMMAAAA. Nothing si no es
    ''' una fecha válida.
    ''' </summary>
    Public Function FechaStringADate(Fecha As String, FormatoAAAAMMDD As Boolean) As Date?
        Dim d As Date
        If Date.TryParseExact(Fecha, If(FormatoAAAAMMDD, "yyyyMMdd", "ddMMyyyy"), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return Nothing
    End Function

    Public Sub CreaEstructuraDirectorio(Directorio As String)
        Directory.CreateDirectory(Directorio)
    End Sub

    ''' <summary>
    ''' Directorio temporal de la aplicación.
    ''' </summary>
    Private Function DirectorioTemporal(Aplicacion As String) As String
        Return Path.Combine(Path.GetTempPath(), Aplicacion)
    End Function

    ''' <summary>
    ''' Crea un directorio nuevo dentro del temporal de la aplicación y lo devuelve terminado en
    ''' separador.
    ''' </summary>
    Public Function ObtieneDirectorioAleatorio(Aplicacion As String) As String
        Dim d = Path.Combine(DirectorioTemporal(Aplicacion), Path.GetRandomFileName())
        Directory.CreateDirectory(d)
        Return d & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Ruta de un fichero temporal nuevo con la extensión dada (".pdf").
    ''' </summary>
    Public Function ObtieneFicheroAleatorio(Extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) & Extension)
    End Function

    ''' <summary>
    ''' Borra el directorio temporal de la aplicación; lo que esté en uso se queda.
    ''' </summary>
    Public Sub EliminaDirectorioTemporal(Aplicacion As String)
        Try
            If Directory.Exists(DirectorioTemporal(Aplicacion)) Then Directory.Delete(DirectorioTemporal(Aplicacion), True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Escribe los bytes en el fichero. Sin sobrescribir, un fichero existente da IOException.
    ''' </summary>
    Public Sub ByteArrayAFichero(byteArray As Byte(), fichero As String, sobrescribir As Boolean)
        Using fs As New FileStream(fichero, If(sobrescribir, FileMode.Create, FileMode.CreateNew))
            fs.Write(byteArray, 0, byteArray.Length)
        End Using
    End Sub

    Private ReadOnly Serializadores As New Dictionary(Of Type, XmlSerializer)

    ''' <summary>
    ''' XmlSerializer del tipo sin las propiedades de navegación (Overridable, como en las
    ''' entidades), de modo que cada entidad se escribe solo con sus propios campos. Se guarda uno
    ''' por tipo.
    ''' </summary>
    Private Function Serializador(Tipo As Type) As XmlSerializer
        SyncLock Serializadores
            If Not Serializadores.ContainsKey(Tipo) Then
                Dim omitir As New XmlAttributeOverrides
                Dim vistos As New HashSet(Of Type)
                Dim pendientes As New Stack(Of Type)
                pendientes.Push(Tipo)
                While pendientes.Count > 0
                    Dim t = pendientes.Pop
                    If t.IsGenericType Then Array.ForEach(t.GetGenericArguments, Sub(g) pendientes.Push(g))
                    If t.IsArray Then pendientes.Push(t.GetElementType)
                    If Not t.IsClass OrElse t Is GetType(String) OrElse Not vistos.Add(t) Then Continue While
                    For Each p In t.GetProperties()
                        Dim g = p.GetGetMethod()
                        If g IsNot Nothing AndAlso g.IsVirtual AndAlso Not g.IsFinal Then
                            ' XmlSerializer reads the overrides of the type that declares the member.
                            If omitir(p.DeclaringType, p.Name) Is Nothing Then omitir.Add(p.DeclaringType, p.Name, New XmlAttributes With {.XmlIgnore = True})
                        Else
                            pendientes.Push(p.PropertyType)
                        End If
                    Next
                End While
                Serializadores(Tipo) = New XmlSerializer(Tipo, omitir)
            End If
            Return Serializadores(Tipo)
        End SyncLock
    End Function

    ''' <summary>
    ''' El objeto en XML.
    ''' </summary>
    Public Function Serializar(Objeto As Object) As String
        Using sw As New StringWriter()
            Serializador(Objeto.GetType).Serialize(sw, Objeto)
            Return sw.ToString
        End Using
    End Function

    ''' <summary>
    ''' Escribe el objeto en XML en el fichero.
    ''' </summary>
    Public Sub Serializar(Objeto As Object, Fichero As String)
        Using fs As New FileStream(Fichero, FileMode.Create)
            Serializador(Objeto.GetType).Serialize(fs, Objeto)
        End Using
    End Sub

    ''' <summary>
    ''' Lee un objeto del tipo dado del XML que escribe Serializar.
    ''' </summary>
    Public Function Deserializar(Xml As String, Tipo As Type) As Object
        Using sr As New StringReader(Xml)
            Return Serializador(Tipo).Deserialize(sr)
        End Using
    End Function

    ''' <summary>
    ''' Como Deserializar, pero devuelve Nothing en lugar de lanzar una excepción si el XML no se
    ''' puede leer.
    ''' </summary>
    Public Function DeserializarSinErrores(Xml As String, Tipo As Type) As Object
        Try
            Return Deserializar(Xml, Tipo)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
