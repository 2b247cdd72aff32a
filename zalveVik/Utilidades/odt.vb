' Exports OpenDocument text to PDF through the DevExpress RichEditDocumentServer. The source is a
' file path or a stream, and the PDF goes to a file, to a caller's stream or into a returned byte
' array. The stream-input overloads request compressed PDF output, while the file-path overloads
' use default PDF options. Each overload builds and disposes its own server and then forces a
' garbage collection. Each rethrows any failure as a plain Exception wrapping the original.
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraPrinting
Imports System.IO

Namespace Utilidades
Public Class odt
    ''' <summary>
    ''' Exporta un fichero odt a pdf
    ''' </summary>
    ''' <param name="FicheroOrigen">Fichero odt Origen</param>
    ''' <param name="FicheroDestino">Pdf creado</param>
    Public Shared Sub ExportarApdf(ByVal FicheroOrigen As String, FicheroDestino As String)

        Try
            Using r As New RichEditDocumentServer
                r.LoadDocument(FicheroOrigen, DocumentFormat.OpenDocument)
                r.Options.Export.Html.EmbedImages = True
                ' FileMode.Create overwrites any existing file at FicheroDestino.
                Using Destino As FileStream = New FileStream(FicheroDestino, FileMode.Create, FileAccess.Write)
                    r.ExportToPdf(Destino)
                End Using
            End Using

            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception

            Throw New Exception(ex.Message, ex)
        End Try

    End Sub
    ''' <summary>
    '''Exporta un fichero odt a pdf. Devuelve un array con el pdf creado
    ''' </summary>
    Public Shared Function ExportarApdf(ByVal FicheroOrigen As String) As Byte()

        Try
            ' The MemoryStream is created outside the Using block so its contents can still be
            ' returned after the server is disposed.
            Dim Destino As MemoryStream = New MemoryStream
            Using r As New RichEditDocumentServer
                r.LoadDocument(FicheroOrigen, DocumentFormat.OpenDocument)
                r.ExportToPdf(Destino)
            End Using

            GC.Collect()
            GC.WaitForPendingFinalizers()
            Return Destino.ToArray
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Neither stream is closed here; the caller owns both Documento and Destino.
    ''' </summary>
    Public Shared Sub ExportarApdf(ByVal Documento As Stream, Destino As Stream)
        Try
            Using r As New RichEditDocumentServer
                r.LoadDocument(Documento, DocumentFormat.OpenDocument)
                r.Options.Export.Html.EmbedImages = True
                Dim opciones = New PdfExportOptions()
                opciones.Compressed = True
                r.ExportToPdf(Destino, opciones)
            End Using

            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    '''Exporta un fichero odt a pdf. Sobrecarga en stream
    ''' </summary>
    Public Shared Function ExportarApdf(ByVal Documento As Stream) As Byte()
        Try
            Dim Destino As New MemoryStream
            Using r As New RichEditDocumentServer
                r.LoadDocument(Documento, DocumentFormat.OpenDocument)
                r.Options.Export.Html.EmbedImages = True
                Dim opciones = New PdfExportOptions()
                opciones.Compressed = True
                r.ExportToPdf(Destino, opciones)
            End Using

            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' ToArray copies only the bytes written, whatever the stream position. For example, a
            ' 5,000-byte PDF yields a 5,000-element array even if the internal buffer is larger.
            Return Destino.ToArray
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
End Class
End Namespace
