''' <summary>
''' Data context of each screen (zalveVik.quataLio.Contexto). It is implemented by the context of
''' the application (bdFactu.tscFactu).
''' </summary>
Public Interface ItsContexto
    ''' <summary>
    ''' Maximum length of the table's field, or -1 when it has none.
    ''' </summary>
    Function ObtieneLongitudCampo(NombreTabla As String, NombreCampo As String) As Integer
    ''' <summary>
    ''' True when no other record of the table holds that value in the field. When adding, the
    ''' entity itself is not excluded; in the other states it is.
    ''' </summary>
    Function CompruebaUnico(Estado As EstadosAplicacion, NombreCampo As String, Valor As Object, NombreTabla As String, Entidad As Object) As Boolean
    Sub AñadeObjeto(Objeto As Object)
    Sub EliminaObjeto(Objeto As Object)
    Function GuardarCambios() As Integer
    ''' <summary>
    ''' Raised when changes are saved, to refresh the screens that show related data.
    ''' </summary>
    Event GuardandoCambios As EventHandler
End Interface
