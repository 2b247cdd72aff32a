' Loads DevExpress report layouts, fills them with a data source and a "Fecha" parameter, and then
' prints them, previews them as PDF in a document group, or returns PDF bytes. ImprimeInforme
' shares the NumeroCopias field with the StartPrint handler, so it sets the count before each
' Print call. Both GuardaInformeEnPdf overloads end in the one that takes a report, which hides
' parameters, builds the document and exports it.
Imports System.Windows
Imports DevExpress.Xpf.RichEdit.Model
Imports DevExpress.XtraExport
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.XtraPrinting
Imports Microsoft.EntityFrameworkCore
Imports rennoNo8.Extensiones

Public Class Informes
    ''' <summary>
    ''' Set by ImprimeInforme just before printing and read by xr_StartPring when printing starts.
    ''' </summary>
    Shared NumeroCopias As Integer
    Friend Shared Sub ImprimirPlantilla(bd As bdFactu.tscFactu, Plantilla As Byte(), Datasource As Object, ImpresoraPredeterminada As Boolean, Copias As Integer)
        Try
            Dim xrReport = New DevExpress.XtraReports.UI.XtraReport()
            xrReport.LoadLayoutFromXml(New System.IO.MemoryStream(Plantilla), True)

            ' Any error here is shown in a message box and not rethrown, so callers never see a
            ' failure.
            ImprimeInforme(xrReport, ImpresoraPredeterminada, Copias, bd.AhoraMySql(), Datasource)

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Friend Shared Function PrevisualizaInforme(dg As DevExpress.Xpf.Docking.DocumentGroup, Titulo As String, Plantilla As Byte(), Fecha As Date, Datasource As Object) As Byte()
        Try
            Dim xrReport = New DevExpress.XtraReports.UI.XtraReport()
            xrReport.LoadLayoutFromXml(New System.IO.MemoryStream(Plantilla), True)

            Try
                ' First throws when no parameter is named "Fecha"; the empty Catch lets such
                ' reports go ahead without a date.
                Dim pa = (From Parametro As DevExpress.XtraReports.Parameters.Parameter In xrReport.Parameters Where Parametro.Name = "Fecha").First
                pa.Value = Fecha
                pa.Visible = False
            Catch ex As Exception
            End Try
            xrReport.DataSource = Datasource
            Dim Pdf() As Byte = GuardaInformeEnPdf(xrReport)
            Dim pdfview As New zalveVik.ucPDFViewer(New System.IO.MemoryStream(Pdf), dg, Titulo)
            ' The same PDF bytes shown in the viewer are returned, so the caller can keep them.
            Return Pdf
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function


    Friend Shared Function GuardaInformeEnPdf(bd As bdFactu.tscFactu, idPlantilla As Integer, Datasource As Object) As Byte()
        Try
            ' Zero means no template was chosen, so the database is not queried.
            If idPlantilla = 0 Then Throw New Exception("Seleccione primero la plantilla a imprimir")

            Dim xrReport = New DevExpress.XtraReports.UI.XtraReport()
            ' First throws when the id does not exist; the outer Catch rewraps that with the same
            ' message.
            Dim p = (From d In bd.plantillas.AsNoTracking Where d.idPlantilla = idPlantilla).First
            ' The stored bytes are decoded as UTF-8 text and written back through a StreamWriter,
            ' which writes UTF-8.
            Dim Str As String = System.Text.Encoding.UTF8.GetString(p.idFicheroNavigation.Fichero)
            Using Writer = New System.IO.StreamWriter(New System.IO.MemoryStream())
                Writer.Write(Str)
                Writer.Flush()
                ' The stream is rewound so FromStream reads the layout from its start.
                Writer.BaseStream.Position = 0

                xrReport = DevExpress.XtraReports.UI.XtraReport.FromStream(Writer.BaseStream, True)
            End Using
            Try
                Dim pa = (From Parametro As DevExpress.XtraReports.Parameters.Parameter In xrReport.Parameters Where Parametro.Name = "Fecha").First
                pa.Value = bd.AhoraMySql()
                pa.Visible = False
            Catch ex As Exception
            End Try
            xrReport.DataSource = Datasource
            Return GuardaInformeEnPdf(xrReport)
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
    Friend Shared Sub ImprimeInforme(xr As DevExpress.XtraReports.UI.XtraReport, ImpresoraPredeterminada As Boolean, Copias As Integer, Fecha As Date, Datos As Object)

        Try
            ' Every parameter is hidden so no prompt appears; only "Fecha" receives a value.
            For Each Parameter As DevExpress.XtraReports.Parameters.Parameter In xr.Parameters
                Parameter.Visible = False
                If Parameter.Name = "Fecha" Then
                    Parameter.Value = Fecha
                End If
            Next
            xr.DataSource = Datos
            xr.CreateDocument(True)
            If ImpresoraPredeterminada = True Then
                ' Zero or negative counts also print a single copy, and no handler is attached.
                If Copias < 2 Then
                    NumeroCopias = 1
                    xr.Print("")
                Else
                    NumeroCopias = Copias
                    ' On this report's printing system, the handler sets Copies to NumeroCopias
                    ' when printing starts; for example, Copias = 3 gives Copies = 3.
                    AddHandler xr.PrintingSystem.StartPrint, AddressOf xr_StartPring
                    xr.Print("")
                End If

            Else
                ' On this path Copias is never applied.
                DevExpress.Xpf.Printing.PrintHelper.Print(xr)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Shared Sub xr_StartPring(sender As Object, e As PrintDocumentEventArgs)
        e.PrintDocument.PrinterSettings.Copies = NumeroCopias
    End Sub

    Friend Shared Function GuardaInformeEnPdf(xr As DevExpress.XtraReports.UI.XtraReport) As Byte()
        For Each parameter As DevExpress.XtraReports.Parameters.Parameter In xr.Parameters
            parameter.Visible = False
        Next
        xr.CreateDocument(True)
        Dim mStream = New System.IO.MemoryStream()
        xr.ExportToPdf(mStream)
        ' ToArray returns the whole buffer whatever the stream position, so no rewind is needed.
        Return mStream.ToArray
    End Function

End Class
