''' <summary>
''' Plain data holder for a year, a CIF, a name and three Double amounts, with no validation or
''' computation.
''' </summary>
Public Class Mod347
    Public Property Año As Integer
    Public Property CIF As String
    Public Property RazonSocial As String
    Public Property BaseImponible As Double
    Public Property IVA As Double
    Public Property TotalFacturado As Double

End Class
