Imports System.Drawing
Imports DevExpress.XtraReports.UI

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

        ' The closing: a caption and a value per line, then the headings of the closed movements.
        Dim Cierre As New DetailBand With {.HeightF = 160}
        Dim Resumen = {("Caja", "[idCajaNavigation.Descripcion]", ""),
                       ("Fecha de cierre", "[Fecha]", "{0:g}"),
                       ("Saldo anterior", "[SaldoAntesCierre]", "{0:N2}"),
                       ("Entradas", "[ImporteEntradasMovimientosCerrados]", "{0:N2}"),
                       ("Salidas", "[ImporteSalidasMovimientosCerrados]", "{0:N2}"),
                       ("Saldo al cierre", "[SaldoDespuesCierre]", "{0:N2}")}
        For i = 0 To Resumen.Length - 1
            Etiqueta(Cierre, 0, i * 20, 150, Resumen(i).Item1)
            Etiqueta(Cierre, 150, i * 20, 300, "", Resumen(i).Item2, Resumen(i).Item3)
        Next
        Etiqueta(Cierre, 0, 140, 120, "Fecha")
        Etiqueta(Cierre, 120, 140, 150, "Tipo")
        Etiqueta(Cierre, 270, 140, 280, "Observaciones")
        Etiqueta(Cierre, 550, 140, 100, "Importe")

        ' The closed movements, one line each.
        Dim Movimiento As New DetailBand With {.HeightF = 20}
        Etiqueta(Movimiento, 0, 0, 120, "", "[Fecha]", "{0:g}")
        Etiqueta(Movimiento, 120, 0, 150, "", "[DescripcionTipoMovimiento]")
        Etiqueta(Movimiento, 270, 0, 280, "", "[Observaciones]")
        Etiqueta(Movimiento, 550, 0, 100, "", "[Importe]", "{0:N2}")
        Dim Movimientos As New DetailReportBand With {.DataMember = "MovimientosDelCierre"}
        Movimientos.Bands.Add(Movimiento)

        Bands.Add(Cierre)
        Bands.Add(Movimientos)
    End Sub

    ''' <summary>
    ''' Adds to Banda a label at X, Y of the given width: the fixed Texto, or with Campo the field
    ''' it names, shown with Formato.
    ''' </summary>
    Private Shared Sub Etiqueta(Banda As Band, X As Single, Y As Single, Ancho As Single, Texto As String, Optional Campo As String = Nothing, Optional Formato As String = "")
        Dim l As New XRLabel With {.Text = Texto, .TextFormatString = Formato, .BoundsF = New RectangleF(X, Y, Ancho, 20)}
        If Campo IsNot Nothing Then l.ExpressionBindings.Add(New ExpressionBinding("Text", Campo))
        Banda.Controls.Add(l)
    End Sub
End Class
