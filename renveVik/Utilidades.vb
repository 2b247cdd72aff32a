Imports System.Globalization
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' General functions of the application.
''' </summary>
Public Module Utilidades

    ''' <summary>
    ''' Value of the tag in the action text of a menu row or process, of the form
    ''' &lt;CLASE&gt;lanveDex.FuncionesDinamicas&lt;/CLASE&gt;&lt;SUB&gt;AbrirAplicacion&lt;/SUB&gt;&lt;PAR&gt;lanveDex.ucEntidades&lt;/PAR&gt;.
    ''' Returns "" when the tag is not there.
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
    ''' Finds a type by its full name (case-insensitive) in the loaded
    ''' assemblies. Nothing when it is not there.
    ''' </summary>
    Public Function FindType(Nombre As String) As Type
        For Each a In AppDomain.CurrentDomain.GetAssemblies()
            Dim t = a.GetType(Nombre, False, True)
            If t IsNot Nothing Then Return t
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Value of a key in a string of pairs: ExtraeValorCadena("a, Version=1.0.0.0", "Version", ",", "=")
    ''' gives "1.0.0.0". "" when the key is not there.
    ''' </summary>
    Public Function ExtraeValorCadena(Cadena As String, Clave As String, SeparadorElementos As String, SeparadorValor As String) As String
        For Each elemento In Cadena.Split(SeparadorElementos)
            Dim partes = elemento.Split(New String() {SeparadorValor}, 2, StringSplitOptions.None)
            If partes.Length = 2 AndAlso partes(0).Trim.Equals(Clave, StringComparison.OrdinalIgnoreCase) Then Return partes(1).Trim
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Names of the months, from January to December.
    ''' </summary>
    Public Function Meses() As List(Of DescripcionValor)
        Return Enumerable.Range(1, 12).Select(Function(m) New DescripcionValor With {.Descripcion = clFuncionesGenericas.MesEnCastellano(New Date(2000, m, 1)), .Valor = m}).ToList
    End Function

    ''' <summary>
    ''' Converts a date written as text: yyyyMMdd when FormatoAAAAMMDD, else ddMMyyyy. Nothing if it is not
    ''' a valid date.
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
    ''' Temporary directory of the application.
    ''' </summary>
    Private Function DirectorioTemporal(Aplicacion As String) As String
        Return Path.Combine(Path.GetTempPath(), Aplicacion)
    End Function

    ''' <summary>
    ''' Creates a new directory inside the application's temporary one and returns it ending in a
    ''' separator.
    ''' </summary>
    Public Function ObtieneDirectorioAleatorio(Aplicacion As String) As String
        Dim d = Path.Combine(DirectorioTemporal(Aplicacion), Path.GetRandomFileName())
        Directory.CreateDirectory(d)
        Return d & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Path of a new temporary file with the given extension (".pdf").
    ''' </summary>
    Public Function ObtieneFicheroAleatorio(Extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) & Extension)
    End Function

    ''' <summary>
    ''' Deletes the application's temporary directory; whatever is in use stays.
    ''' </summary>
    Public Sub EliminaDirectorioTemporal(Aplicacion As String)
        Try
            If Directory.Exists(DirectorioTemporal(Aplicacion)) Then Directory.Delete(DirectorioTemporal(Aplicacion), True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the bytes to the file. Without overwriting, an existing file gives IOException.
    ''' </summary>
    Public Sub ByteArrayAFichero(byteArray As Byte(), fichero As String, sobrescribir As Boolean)
        Using fs As New FileStream(fichero, If(sobrescribir, FileMode.Create, FileMode.CreateNew))
            fs.Write(byteArray, 0, byteArray.Length)
        End Using
    End Sub

    Private ReadOnly Serializadores As New Dictionary(Of Type, XmlSerializer)

    ''' <summary>
    ''' XmlSerializer of the type without the navigation properties (Overridable, as in the
    ''' entities), so that each entity is written with its own fields only. One is kept
    ''' per type.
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
    ''' The object as XML.
    ''' </summary>
    Public Function Serializar(Objeto As Object) As String
        Using sw As New StringWriter()
            Serializador(Objeto.GetType).Serialize(sw, Objeto)
            Return sw.ToString
        End Using
    End Function

    ''' <summary>
    ''' Writes the object as XML to the file.
    ''' </summary>
    Public Sub Serializar(Objeto As Object, Fichero As String)
        Using fs As New FileStream(Fichero, FileMode.Create)
            Serializador(Objeto.GetType).Serialize(fs, Objeto)
        End Using
    End Sub

    ''' <summary>
    ''' Reads an object of the given type from the XML that Serializar writes.
    ''' </summary>
    Public Function Deserializar(Xml As String, Tipo As Type) As Object
        Using sr As New StringReader(Xml)
            Return Serializador(Tipo).Deserialize(sr)
        End Using
    End Function

    ''' <summary>
    ''' Like Deserializar, but returns Nothing instead of throwing an exception when the XML cannot
    ''' be read.
    ''' </summary>
    Public Function DeserializarSinErrores(Xml As String, Tipo As Type) As Object
        Try
            Return Deserializar(Xml, Tipo)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
