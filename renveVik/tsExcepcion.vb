''' <summary>
''' Clase base para las excepciones devueltas por las Dll
''' </summary>
<Serializable()> _
Public Class tsExcepcion
  Inherits ApplicationException

#Region "Propiedades"

  Private pCodigo As String

  ''' <summary>
  ''' Códido de excepción.
  ''' </summary>
  Public ReadOnly Property Codigo() As String
    Get
      Return pCodigo
    End Get
  End Property

  Private pDatosExtra As String

  ''' <summary>
  ''' Datos en forma String que agrega información suplementaria.
  ''' </summary>
  Public ReadOnly Property DatosExtra() As String
    Get
      Return pDatosExtra
    End Get
  End Property
#End Region


  Public Sub New(ByVal message As String, Optional ByVal argCodigo As String = Nothing, Optional ByVal argDatosExtra As String = Nothing)
    MyBase.New(message)

    ' Se agrega la propiedad "pCodigo" para facilitar el control de errores.
    pCodigo = argCodigo

    ' Se agrega la propiedad "pDatosExtra" para permitir que la excepción almacene información para un posterior análisis o depuración.
    pDatosExtra = argDatosExtra
  End Sub

  Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal argCodigo As String = Nothing, Optional ByVal argDatosExtra As String = Nothing)
    MyBase.New(message, innerException)

    ' Se agrega la propiedad "pCodigo" para facilitar el control de errores.
    pCodigo = argCodigo

    ' Se agrega la propiedad "pDatosExtra" para permitir que la excepción almacene información para un posterior análisis o depuración.
    pDatosExtra = argDatosExtra
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
    ' Se agrega la propiedad "pCodigo" para facilitar el control de errores.
    pCodigo = info.GetString("pCodigo")

    ' Se agrega la propiedad "pDatosExtra" para permitir que la excepción almacene información para un posterior análisis o depuración.
    pDatosExtra = info.GetString("pDatosExtra")
  End Sub

  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
    info.AddValue("pCodigo", pCodigo)
    info.AddValue("pDatosExtra", pDatosExtra)
  End Sub

#Region "Buscar"

  ''' <summary>Modo de búsqueda</summary>
  Public Enum ModoBusquedaEnum As Long

    ''' <summary>Búsqueda en toda la cadena de excepciones</summary>
    EnTodaLaCadena

    ''' <summary>Buscar sólo en las excepciones siguientes (MyBase.InnerException, etc) a la actual, se excluye a sí misma</summary>
    DesdeExcepcionSiguiente

    ''' <summary>Buscar sólo en la excepcion actual (que se le recibe por parámetro)</summary>
    SoloEnExcepcionActual
  End Enum

  ''' <summary>Busca en la cadena de excepciones la primera tsExcepcion que cumple con el patrón indicado</summary>
  Public Shared Function Buscar(ByVal excepcion As Exception, ByVal patronCodigo As String, Optional ByVal modoBusqueda As ModoBusquedaEnum = ModoBusquedaEnum.EnTodaLaCadena) As tsExcepcion

    Try
      If excepcion Is Nothing Then
        Throw New tsExcepcion("'excepcion' es Nothing.")
      End If
      If [Enum].IsDefined(GetType(ModoBusquedaEnum), modoBusqueda) = False Then
        Throw New tsExcepcion("Modo de búsqueda incorrecto: " & modoBusqueda)
      End If

      Dim excep As Exception = excepcion

      If modoBusqueda = modoBusqueda.DesdeExcepcionSiguiente Then
        excep = excep.InnerException
      End If

      For i As Int32 = 1 To 1000000
        If excep Is Nothing Then Return Nothing

        If TypeOf excep Is tsExcepcion Then
          Dim Codigo As String = CType(excep, tsExcepcion).Codigo
          If Codigo Is Nothing Then Codigo = ""
          If Codigo Like patronCodigo Then
            Return CType(excep, tsExcepcion)
          End If
        End If

        excep = excep.InnerException

        If modoBusqueda = ModoBusquedaEnum.SoloEnExcepcionActual Then
          Return Nothing
        End If
      Next

      Throw New tsExcepcion("Bucle cuasi-infinito.")
    Catch ex As Exception
      Throw New tsExcepcion("Buscando tsExcepcion con código: " & patronCodigo & vbCrLf & ex.Message, ex)
    End Try
  End Function

  Public Shared Function Es(ByVal excepcion As Exception, ByVal patronCodigo As String, Optional ByVal modoBusqueda As ModoBusquedaEnum = ModoBusquedaEnum.EnTodaLaCadena) As Boolean
    Return Buscar(excepcion, patronCodigo, modoBusqueda) IsNot Nothing
  End Function

#End Region

End Class
