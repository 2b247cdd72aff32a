''' <summary>
''' Bloqueo de un registro abierto, tal como lo devuelve el delegado de bloqueo de la aplicación.
''' Version crece con cada guardado del registro; quataLio la compara para detectar cambios de otra
''' sesión.
''' </summary>
Public Class tsBloqueo
    Public Enum TipoBloqueoEnum
        SIN_BLOQUEO = 0
        CON_AVISOS = 1
        SOLO_LECTURA = 2
    End Enum

    Public Property Version As Long
    Public Property Tipobloqueo As TipoBloqueoEnum
    Public Property PermitirGuardarConCambios As Boolean
    ''' <summary>
    ''' Bloqueos del mismo registro que tienen otras sesiones.
    ''' </summary>
    Public Property OtrosBloqueos As Integer

    Public Function ExistenOtrosBloqueos() As Boolean
        Return OtrosBloqueos > 0
    End Function
End Class
