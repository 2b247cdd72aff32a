''' <summary>
''' Movimientos de caja.
''' </summary>
Public Class Movimientos
    ''' <summary>
    ''' Tipo de un movimiento de caja (movimientoscaja.Tipo). Entrada es el cobro de una factura
    ''' emitida, el tipo 0.
    ''' </summary>
    Public Enum Tipos
        Entrada = 0
    End Enum
End Class
