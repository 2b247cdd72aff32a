' Converts a document in any format the DevExpress rich edit server reads into a compressed PDF.
' The file-path overload opens both files and passes the streams to the stream overload, which
' does the loading and the export.
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraPrinting
Imports System.IO
Imports Microsoft.VisualBasic.CompilerServices

Namespace Utilidades
Public Class Pdf
    Public Shared Sub DocumentoApdf(ByVal DocumentoOrigen As String, TipoDocumentoOrigen As DocumentFormat, PdfDestino As String)
        Try
            Dim r As New RichEditDocumentServer
            ' The source is opened read-only and the destination is created or truncated. After
            ' conversion, the destination is closed before the source.
            Dim FlujoOrigen = New FileStream(DocumentoOrigen, FileMode.Open, FileAccess.Read)
            Dim FlujoDestino = New FileStream(PdfDestino, FileMode.Create, FileAccess.ReadWrite)
            DocumentoApdf(FlujoOrigen, TipoDocumentoOrigen, FlujoDestino)
            FlujoDestino.Close()
            FlujoOrigen.Close()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
    Public Shared Sub DocumentoApdf(ByVal DocumentoOrigen As Stream, TipoDocumentoOrigen As DocumentFormat, PdfDestino As Stream)
        Try
            Dim r As New RichEditDocumentServer
            r.LoadDocument(DocumentoOrigen, TipoDocumentoOrigen)
            r.Options.Export.Html.EmbedImages = True
            Dim opciones = New PdfExportOptions()
            opciones.Compressed = True
            r.ExportToPdf(PdfDestino, opciones)
            ' The server is disposed explicitly before the forced collection that follows.
            r.Dispose()

            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


End Class
End Namespace
