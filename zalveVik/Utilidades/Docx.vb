' Mail-merges a DataTable into a Word template and exports .docx content to PDF, using the
' DevExpress RichEditDocumentServer. Each method creates and disposes its own server, so no state
' is shared between calls. Any failure is rethrown as a plain Exception that copies the original
' message and keeps the original as InnerException.
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraPrinting
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Parameters
Imports System.Drawing.Printing

Namespace Utilidades
Public Class Docx

    ''' <summary>
    ''' Fills the template with rows PrimerRegistro through UltimoRegistro of Datos and writes the
    ''' result to Destino in the template's own Formato. For example, 2 and 4 merge three rows, and
    ''' NewSection mode puts each row in its own section.
    ''' </summary>
    Public Shared Sub Combinar(ByVal Plantilla As Stream, ByVal Datos As DataTable, Destino As Stream, PrimerRegistro As Integer, UltimoRegistro As Integer, Formato As DocumentFormat)
        Try
            Using r As New RichEditDocumentServer
                r.LoadDocument(Plantilla, Formato)
                Dim options As MailMergeOptions = r.CreateMailMergeOptions()
                options.FirstRecordIndex = PrimerRegistro
                options.LastRecordIndex = UltimoRegistro
                options.MergeMode = MergeMode.NewSection
                r.Options.MailMerge.DataSource = Datos
                r.Options.MailMerge.ViewMergedData = True
                r.Options.Export.Html.EmbedImages = True
                r.Options.MailMerge.ActiveRecord = 0
                r.MailMerge(options, Destino, Formato)
            End Using

            ' Forces a collection and waits for finalizers, so memory held by the disposed server
            ' is reclaimed before the method returns.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Exporta un fichero docx a pdf
    ''' </summary>
    ''' <param name="FicheroOrigen">Fichero docx Origen</param>
    ''' <param name="FicheroDestino">Pdf creado</param>
    Public Shared Sub ExportarApdf(ByVal FicheroOrigen As String, FicheroDestino As String)
        Try

            Using r As New RichEditDocumentServer
                r.LoadDocument(FicheroOrigen, DocumentFormat.OpenXml)
                r.Options.Export.Html.EmbedImages = True
                ' FileMode.Create overwrites an existing file at FicheroDestino. This overload
                ' uses default PDF options, unlike the stream overload.
                Using Destino As FileStream = New FileStream(FicheroDestino, FileMode.Create, FileAccess.Write)
                    r.ExportToPdf(Destino)
                End Using
            End Using
        Catch ex As Exception

            Throw New Exception(ex.Message, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Writes a compressed PDF to Destino. Neither stream is closed here, so the caller keeps
    ''' ownership of both.
    ''' </summary>
    Public Shared Sub ExportarApdf(ByVal Documento As Stream, Destino As Stream)
        Try
            Using r As New RichEditDocumentServer
                r.LoadDocument(Documento, DocumentFormat.OpenXml)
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


End Class
End Namespace
