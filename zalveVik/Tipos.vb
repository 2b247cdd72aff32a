''' <summary>
''' Result of dxwInicioAplicacion.
''' </summary>
Public Enum RespuestaInicioAplicacion
    BUSQUEDA_RAPIDA
    BUSQUEDA_AVANZADA
    NUEVO_REGISTRO
    OTRAS_OPCIONES
End Enum

''' <summary>
''' Action an application offers in its list of actions (Frm.cbAcciones).
''' </summary>
Public Class Accion
    Public Property idAccion As Integer
    Public Property Descripcion As String
End Class

''' <summary>
''' Print template an application offers (Frm.cbPlantillaAImprimir).
''' </summary>
Public Class Plantilla
    Public Property idPlantilla As Integer
    Public Property Descripcion As String
End Class
