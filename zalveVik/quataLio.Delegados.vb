Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars

Partial Public MustInherit Class quataLio
    Inherits System.Windows.Controls.UserControl

#Region "Delegados"
    ''' <summary>
    '''Delegado que se asume con los métodos que se desarrollan fuera del control para trabajar con la BD. Se provee un objeto 
    ''' <paramref name="bd">bd</paramref> como objeto y se hace el cast en el desarrollo del padre.
    ''' </summary>
    Public Delegate Function Diseño(ByVal bd As Object, Operacion As OperacionDiseñoEnum, CodigoAplicacion As String, ByRef Descripcion As String, ByRef TodosUsuarios As Boolean, DiseñoRejillas() As Byte) As Byte()

    Public Delegate Function DelegadoBloqueo(Aplicacion As quataLio, Bloquear As Boolean) As tsBloqueo

    ''' <summary>
    ''' Cancelar, MensajesError and OmitirPreguntaContinuar are passed ByRef, so a handler sets them
    ''' and the caller reads the values back after raising the event.
    ''' </summary>
    Public Delegate Sub AntesEliminarEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByRef OmitirPreguntaContinuar As Boolean)

    ''' <summary>
    ''' Cancelar and MensajesError are ByRef outputs read back by the caller. OpcionGuardado is
    ''' passed by value, so a handler's change to it never reaches the caller.
    ''' </summary>
    Public Delegate Sub AntesGuardarEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByVal OpcionGuardado As Integer)

    Public Delegate Sub Ayuda(ByVal Codigo As String)

    Public Delegate Sub BotonNuevoPulsadoEventHandler()

    Public Delegate Sub CampoActualizadoEventHandler(ByVal sender As Object, ByVal e As System.Windows.Data.DataTransferEventArgs)

    Public Delegate Sub ContenedorAplicacionEstablecidoEventHandler()

    Public Delegate Sub DespuesCancelarGuardarEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByVal OpcionGuardado As Integer)

    Public Delegate Sub DespuesEliminarEventHandler(ByVal sender As Object)

    Public Delegate Sub DespuesGuardarEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByVal OpcionGuardado As Integer)

    Public Delegate Sub EjecutarAccionEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByVal idAccion As Integer)

    Public Delegate Sub EnlazarEventHandler(ByVal Celda As EditGridCellData, ByVal Defecto As Boolean)

    Public Delegate Sub ErrorGuardandoEventHandler(ByVal sender As Object, ByVal ex As Exception, ByVal OpcionGuardado As Integer)

    Public Delegate Sub ErrorNoControlado(ByVal Aplicacion As quataLio, ByVal ex As Exception)

    ''' <summary>
    ''' Both the previous and the new state are passed, so a handler can act on the specific
    ''' transition.
    ''' </summary>
    Public Delegate Sub EstadoCambiadoEventHandler(ByVal EstadoAnterior As renveVik.EstadosAplicacion, ByVal EstadoNuevo As renveVik.EstadosAplicacion)

    Public Delegate Sub ImprimirPlantillaEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByVal idPlantilla As Integer, ByVal Previsualizar As Boolean)

    Public Delegate Sub OtrosParametrosEstablecidoEventHandler()

    Public Delegate Sub TeclaFuncionPulsadaEventHandler(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

    ''' <summary>
    ''' ErrorValidacion and ValorOriginalCambiado are ByRef, so the handler reports its verdict and
    ''' any replaced value through them.
    ''' </summary>
    Public Delegate Sub ValidarControlEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As ErrorValidacion, ByRef ValorOriginalCambiado As Object)

#End Region
End Class
