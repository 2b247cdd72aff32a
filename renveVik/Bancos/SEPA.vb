Namespace Bancos.SEPA

''' <summary>
''' Data of a SEPA direct debit file (19.14): the initiating party, the collection date and the
''' creditors with their receipts.
''' </summary>
Public Class DatosFichero
    Public Property ReferenciaIdentificativa As String
    Public Property FechaCargo As Date
    Public Property Presentador As New DatosAcreedor
    Public Property Acreedores As New List(Of DatosAcreedor)
End Class

''' <summary>
''' Creditor (or initiating party: name, NIF and suffix), its credit account and its receipts.
''' </summary>
Public Class DatosAcreedor
    Public Property Nombre As String
    Public Property NIF As String
    Public Property Sufijo As String
    Public Property Direccion As String
    Public Property CodigoPostal As String
    Public Property Municipio As String
    Public Property CodigoPais As String
    Public Property CuentaAbono As New DatosCuenta
    Public Property DatosRecibo As New List(Of DatosRecibo)
End Class

''' <summary>
''' Receipt debited to the debtor's account, with the details of its mandate.
''' </summary>
Public Class DatosRecibo
    Public Property CodigoReferencia As String
    Public Property Importe As Decimal
    Public Property Concepto As String
    Public Property CodigoReferenciaMandato As String
    Public Property FechaMandato As Date
    Public Property CuentaAdeudo As New DatosCuenta
    Public Property NombreTitularDomiciliacion As String
    Public Property IdentificacionDeudor As String
    Public Property DireccionDeudor1 As String
    Public Property DireccionDeudor2 As String
    Public Property DireccionDeudor3 As String
End Class

Public Class DatosCuenta
    Public Property IBAN As String
    Public Property BIC As String
End Class

End Namespace
