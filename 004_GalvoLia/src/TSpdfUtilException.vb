Public Class tsPDFUtilException
    Inherits Exception
    Public ReadOnly Property ErrorCode As String

    ''' <summary>
    ''' The first argument becomes the exception Message, not a parameter name.
    ''' </summary>
    Public Sub New(paramName As String, CodigoError As String)
        MyBase.New(paramName)
        ErrorCode = CodigoError
    End Sub
End Class
