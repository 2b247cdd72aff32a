''' <summary>
''' Carries a caller-supplied error code alongside the message, fixed at construction.
''' </summary>
Public Class tsPDFUtilException
    Inherits Exception
    Public ReadOnly Property ErrorCode As String

    Public Sub New(Mensaje As String, CodigoError As String)
        MyBase.New(Mensaje)
        ErrorCode = CodigoError
    End Sub
End Class
