''' <summary>
''' Contexto de datos de cada pantalla (zalveVik.quataLio.Contexto). Lo implementa el contexto de
''' la aplicación (bdFactu.tscFactu).
''' </summary>
Public Interface ItsContexto
    ''' <summary>
    ''' Longitud máxima del campo de la tabla, o -1 si no tiene.
    ''' </summary>
    Function ObtieneLongitudCampo(NombreTabla As String, NombreCampo As String) As Integer
    ''' <summary>
    ''' True si ningún otro registro de la tabla tiene ese valor en el campo. Al añadir no se
    ''' excluye la propia entidad; en el resto de estados sí.
    ''' </summary>
    Function CompruebaUnico(Estado As EstadosAplicacion, NombreCampo As String, Valor As Object, NombreTabla As String, Entidad As Object) As Boolean
    Sub AñadeObjeto(Objeto As Object)
    Sub EliminaObjeto(Objeto As Object)
    Function GuardarCambios() As Integer
    ''' <summary>
    ''' Se lanza al guardar cambios, para refrescar las pantallas que muestran datos relacionados.
    ''' </summary>
    Event GuardandoCambios As EventHandler
End Interface
