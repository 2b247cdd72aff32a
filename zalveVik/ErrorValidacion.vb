' Bundles one validation error into public fields that the constructor fills: an identifier, the
' object concerned, the error content, an exception and a DevExpress ErrorType.
Imports DevExpress.XtraEditors.DXErrorProvider

Public Class ErrorValidacion
    Public id As String
    Public Objeto As Object
    Public ErrorContent As Object
    Public Excepcion As Exception
    Public Tipo As ErrorType

    Public Sub New(id As String, Objeto As Object, ErrorContent As Object, excepcion As Exception, tipo As ErrorType)
        Me.id = id
        Me.Objeto = Objeto
        Me.ErrorContent = ErrorContent
        Me.Excepcion = excepcion
        Me.Tipo = tipo
    End Sub

End Class
