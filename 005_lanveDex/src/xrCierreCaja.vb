''' <summary>
''' Closing report of a till. Its data source is the closing movement (movimientoscaja of type
''' CIERRE_CAJA: date, SaldoAntesCierre, ImporteEntradasMovimientosCerrados,
''' ImporteSalidasMovimientosCerrados, SaldoDespuesCierre and the closed MovimientosDelCierre); its
''' hidden parameter Fecha takes the printing date (Informes.ImprimeInforme).
''' </summary>
Public Class xrCierreCaja
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub New()
        Parameters.Add(New DevExpress.XtraReports.Parameters.Parameter With {.Name = "Fecha", .Visible = False})
        Name = "CierreCaja"
    End Sub
End Class
