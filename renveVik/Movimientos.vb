''' <summary>
''' Cash movements.
''' </summary>
Public Class Movimientos
    ''' <summary>
    ''' Type of a cash movement (movimientoscaja.Tipo). Entrada is the collection of an issued
    ''' invoice, type 0.
    ''' </summary>
    Public Enum Tipos
        Entrada = 0
    End Enum
End Class
