''' <summary>
''' Resultado de dxwInicioAplicacion.
''' </summary>
Public Enum RespuestaInicioAplicacion
    BUSQUEDA_RAPIDA
    BUSQUEDA_AVANZADA
    NUEVO_REGISTRO
    OTRAS_OPCIONES
End Enum

''' <summary>
''' Acción que ofrece una aplicación en su lista de acciones (Frm.cbAcciones).
''' </summary>
Public Class Accion
    Public Property idAccion As Integer
    Public Property Descripcion As String
End Class

''' <summary>
''' Plantilla de impresión que ofrece una aplicación (Frm.cbPlantillaAImprimir).
''' </summary>
Public Class Plantilla
    Public Property idPlantilla As Integer
    Public Property Descripcion As String
End Class
