' Turns serialized report layouts into PDF, XLS, XLSX or CSV output and sends them to printers
' through the DevExpress XtraReports engine. Each export method runs the same pipeline: decode the
' template bytes, load a report from them, set a parameter named Fecha to the current time and
' hide it, bind the caller's data, build the document, export and dispose. Printing loads the
' layout as XML and hands off to ImprimeInforme, which passes the copy count to a print-start
' handler through the shared field NumeroCopias.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI

Public Class tsXtraReport

    ''' <summary>
    ''' Written by ImprimeInforme just before Print and read by xr_StartPring during that print job;
    ''' being Shared, it holds a single value for all callers of the class.
    ''' </summary>
    Private Shared NumeroCopias As Integer

   
    Public Shared Sub ExportarAPDF(Plantilla As Byte(), Datos As Object, FicheroPDF As String)
        ' The bytes are read as UTF-8 text and written back through a StreamWriter into memory, so
        ' the report is loaded from the writer's encoded copy rather than from the original array.
        Dim TextoPlantilla = Encoding.UTF8.GetString(Plantilla)
        Dim xr As DevExpress.XtraReports.UI.XtraReport
        Using writer As StreamWriter = New StreamWriter(New MemoryStream())
            writer.Write(TextoPlantilla)
            writer.Flush()
            ' Rewinding is required because after writing, the position sits at the end of the
            ' stream and FromStream would find nothing to read.
            writer.BaseStream.Position = 0
            ' The load must finish inside the Using block, because leaving it disposes the writer
            ' together with its memory stream.
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(writer.BaseStream, True)
        End Using
        Try
            ' Picks the parameter named Fecha; if the template has none, First throws and the
            ' empty Catch lets the export go on with parameters untouched.
            Dim parFecha = From p In xr.Parameters Let p1 = DirectCast(p, Parameters.Parameter) Where p1.Name = "Fecha" Select p1
            With parFecha.First
                .Value = Now
                .Visible = False
            End With
        Catch ex As Exception

        End Try

        xr.DataSource = Datos
        ' The document is built only after DataSource is set, so the exported file contains the
        ' bound rows.
        xr.CreateDocument()

        xr.ExportToPdf(FicheroPDF)
        xr.Dispose()

    End Sub
    ''' <summary>
    ''' Same pipeline as the PDF file export, ending in an XLS file.
    ''' </summary>
    Public Shared Sub ExportarAxls(Plantilla As Byte(), Datos As Object, Ficheroxls As String)
        Dim TextoPlantilla = Encoding.UTF8.GetString(Plantilla)
        Dim xr As DevExpress.XtraReports.UI.XtraReport
        Using writer As StreamWriter = New StreamWriter(New MemoryStream())
            writer.Write(TextoPlantilla)
            writer.Flush()
            writer.BaseStream.Position = 0
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(writer.BaseStream, True)
        End Using
        Try
            Dim parFecha = From p In xr.Parameters Let p1 = DirectCast(p, Parameters.Parameter) Where p1.Name = "Fecha" Select p1
            With parFecha.First
                .Value = Now
                .Visible = False
            End With
        Catch ex As Exception

        End Try

        xr.DataSource = Datos
        xr.CreateDocument()

        xr.ExportToXls(Ficheroxls)
        xr.Dispose()

    End Sub
    ''' <summary>
    ''' Same pipeline as the PDF file export, ending in an XLSX file.
    ''' </summary>
    Public Shared Sub ExportarAxlsx(Plantilla As Byte(), Datos As Object, Ficheroxlsx As String)
        Dim TextoPlantilla = Encoding.UTF8.GetString(Plantilla)
        Dim xr As DevExpress.XtraReports.UI.XtraReport
        Using writer As StreamWriter = New StreamWriter(New MemoryStream())
            writer.Write(TextoPlantilla)
            writer.Flush()
            writer.BaseStream.Position = 0
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(writer.BaseStream, True)
        End Using
        Try
            Dim parFecha = From p In xr.Parameters Let p1 = DirectCast(p, Parameters.Parameter) Where p1.Name = "Fecha" Select p1
            With parFecha.First
                .Value = Now
                .Visible = False
            End With
        Catch ex As Exception

        End Try

        xr.DataSource = Datos
        xr.CreateDocument()

        xr.ExportToXlsx(Ficheroxlsx)
        xr.Dispose()

    End Sub
    ''' <summary>
    ''' Same pipeline as the PDF file export, ending in a CSV file.
    ''' </summary>
    Public Shared Sub ExportarAcsv(Plantilla As Byte(), Datos As Object, Ficherocsv As String)
        Dim TextoPlantilla = Encoding.UTF8.GetString(Plantilla)
        Dim xr As DevExpress.XtraReports.UI.XtraReport
        Using writer As StreamWriter = New StreamWriter(New MemoryStream())
            writer.Write(TextoPlantilla)
            writer.Flush()
            writer.BaseStream.Position = 0
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(writer.BaseStream, True)
        End Using
        Try
            Dim parFecha = From p In xr.Parameters Let p1 = DirectCast(p, Parameters.Parameter) Where p1.Name = "Fecha" Select p1
            With parFecha.First
                .Value = Now
                .Visible = False
            End With
        Catch ex As Exception

        End Try

        xr.DataSource = Datos
        xr.CreateDocument()

        xr.ExportToCsv(Ficherocsv)
        xr.Dispose()

    End Sub
    ''' <summary>
    ''' Overload of the PDF export that writes into a new MemoryStream and returns it, so the caller
    ''' owns the stream; the report itself is disposed before returning.
    ''' </summary>
    Public Shared Function ExportarAPDF(Plantilla As Byte(), Datos As Object) As IO.MemoryStream
        Dim TextoPlantilla = Encoding.UTF8.GetString(Plantilla)
        Dim xr As DevExpress.XtraReports.UI.XtraReport
        Using writer As StreamWriter = New StreamWriter(New MemoryStream())
            writer.Write(TextoPlantilla)
            writer.Flush()
            writer.BaseStream.Position = 0
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(writer.BaseStream, True)
        End Using
        Try
            Dim parFecha = From p In xr.Parameters Let p1 = DirectCast(p, Parameters.Parameter) Where p1.Name = "Fecha" Select p1
            With parFecha.First
                .Value = Now
                .Visible = False
            End With
        Catch ex As Exception

        End Try

        xr.DataSource = Datos
        xr.CreateDocument()

        Dim oStream = New IO.MemoryStream
        xr.ExportToPdf(oStream)
        xr.Dispose()

        Return oStream
    End Function

    ''' <summary>
    ''' Unlike the exports, the bytes go straight to LoadLayoutFromXml without being re-encoded; a
    ''' failure while loading is shown in an error message box instead of propagating.
    ''' </summary>
    Public Shared Sub ImprimirPlantilla(Plantilla As Byte(), ImpresoraPredeterminada As Boolean, Copias As Integer, Datos As Object, Optional Fecha As Date? = Nothing)

        Try
            If Fecha Is Nothing Then Fecha = Now
            Dim oStream As New MemoryStream(Plantilla)
            Dim xr As New XtraReport()
            xr.LoadLayoutFromXml(oStream, True)
            ImprimeInforme(xr, ImpresoraPredeterminada, Copias, Datos, Fecha)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub
    Public Shared Sub ImprimeInforme(xr As DevExpress.XtraReports.UI.XtraReport, ImpresoraPredeterminada As Boolean, Copias As Integer, Datos As Object, Optional Fecha As Date? = Nothing)
        Try
            If Fecha Is Nothing Then Fecha = Now
            'rellemos los dátos enviados desde la pantalla
            For Each parm In xr.Parameters
                parm.Visible = False
                If parm.Name = "Fecha" Then parm.Value = Fecha
            Next

            xr.DataSource = Datos
            xr.CreateDocument(True)
            If ImpresoraPredeterminada Then
                ' ------ Utiliza impresora predeterminada
                If Copias < 2 Then
                    NumeroCopias = 1
                    xr.Print("")
                Else
                    NumeroCopias = Copias
                    AddHandler xr.PrintingSystem.StartPrint, AddressOf xr_StartPring
                    xr.Print("")
                End If
            Else
                ' Without the default-printer choice, printing goes through the DevExpress WPF
                ' PrintHelper, and Copias is not applied.
                DevExpress.Xpf.Grid.Printing.PrintHelper.Print(xr)
            End If

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Runs when the print job starts and copies the shared count into the printer settings.
    ''' </summary>
    Private Shared Sub xr_StartPring(sender As Object, e As DevExpress.XtraPrinting.PrintDocumentEventArgs)
        e.PrintDocument.PrinterSettings.Copies = NumeroCopias
    End Sub

End Class
