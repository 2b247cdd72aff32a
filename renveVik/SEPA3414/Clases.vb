' Plain data holders for transfers, with no behaviour of their own. Ordenante carries the
' originator's identification, address, account and suffix, plus a same-day flag that defaults to
' False. Beneficiario carries each payee's identification, account, name, purpose and amount.
Namespace SEPA3414

  Public Class Ordenante
    Public Property CIF As String
    Public Property NOMBRE As String
    Public Property DOMICILIO As String
    Public Property NUMERO As String
    Public Property CPO As String
    Public Property CIUDAD As String
    Public Property PAIS As String

    Public Property IBAN As String
    Public Property BIC As String
    Public Property SUFIJO As String

    ' Domiciliaciones y transferencias en el mismo día
    Public Property ENELMISMODIA As Boolean = False
  End Class


  Public Class Beneficiario
    Public Property CIF As String
    Public Property ImporteTransferencia As Double
    Public Property IdentificacionPago As String
    Public Property IdentificacionPagoFichero As String
    Public Property IBAN As String
    Public Property BIC As String
    Public Property NOMBRE As String
    Public Property Proposito As String
  End Class

End Namespace
