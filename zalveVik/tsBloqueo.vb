''' <summary>
''' Lock on an open record, as the lock delegate of the application returns it.
''' Version grows with each save of the record; quataLio compares it to detect changes from another
''' session.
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
    ''' Locks on the same record held by other sessions.
    ''' </summary>
    Public Property OtrosBloqueos As Integer

    Public Function ExistenOtrosBloqueos() As Boolean
        Return OtrosBloqueos > 0
    End Function
End Class
