' Hosts a DevExpress rich text editor in a WPF window: it loads a document from a caller's stream
' and returns the saved result through caller-supplied delegates. Each of the three constructors
' sets the formats and the read-only flag, then calls Nuevo, which builds the UI behind a splash
' screen and either loads the document or defaults to an A4 page. Saving writes the document to a
' new memory stream in the destination format. When the HTML delegate is set, saving also produces
' an HTML export with inline CSS and embedded images. On Loaded, the mail-merge delegate receives
' the editor control, or the mail-merge page is hidden when there is no such delegate.
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Export
Imports DevExpress.XtraRichEdit.Export.Html
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraRichEdit.Services
Imports System.IO
Imports System.Text
Imports System.Windows

Partial Public Class dxwEditor
    Inherits Window
    ''' <summary>
    ''' Each constructor fills only one of the two save delegates, so a click normally reaches a
    ''' single callback.
    ''' </summary>
    Private DlGuardar As Guardar
    Private DlGuardarYExportarHTML As GuardarYExportarHTML
    Private DlCargarDatosMailMerge As CargarDatosMailMerge
    ''' <summary>
    ''' Both formats keep OpenXml when the first constructor is used, because it never overwrites
    ''' them.
    ''' </summary>
    Private _FormatoOrigen As DocumentFormat = DocumentFormat.OpenXml
    Private _FormatoDestino As DocumentFormat = DocumentFormat.OpenXml
    Private _SoloLectura As Boolean
    Public Delegate Sub Guardar(ms As Stream)
    Public Delegate Sub GuardarYExportarHTML(ms As Stream, msHTML As Stream)
    Public Delegate Sub CargarDatosMailMerge(dxrte As DevExpress.Xpf.RichEdit.RichEditControl)
    Private Sub biGuardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' Read-only mode also blocks the save that runs through Guardar y Salir, even though that
        ' path still closes the window.
        If _SoloLectura Then
            Return
        End If
        ' A fresh stream is created on every click and handed to the delegate, which then holds
        ' its only reference.
        Dim ms As New MemoryStream
        recEditor.SaveDocument(ms, _FormatoDestino)

        If DlGuardar IsNot Nothing Then
            DlGuardar.Invoke(ms)
        End If
        If DlGuardarYExportarHTML IsNot Nothing Then
            Dim opts As New HtmlDocumentExporterOptions()
            opts.ExportRootTag = ExportRootTag.Html
            opts.CssPropertiesExportType = CssPropertiesExportType.Inline
            opts.EmbedImages = True
            ' The HTML is built from the editor's live model, not from ms, so it reflects the
            ' current content whatever the destination format is.
            Dim exporter As New HtmlExporter(recEditor.Model, opts)
            Dim html As String = exporter.Export()
            ' The HTML string is encoded as UTF-8 bytes in its own stream, separate from the saved
            ' document.
            Dim msHTML As New MemoryStream(Encoding.UTF8.GetBytes(html))
            DlGuardarYExportarHTML.Invoke(ms, msHTML)
        End If
    End Sub

    Private Sub biGuardarYSalir_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' The window closes after the save attempt, even when the save returned early or no
        ' delegate was set.
        biGuardar_ItemClick(sender, e)
        Me.Close()
    End Sub
    Public Sub New(Documento As Stream,
                   DelegadoGuardar As Guardar,
                    Optional DelegadoCargaMailMerge As CargarDatosMailMerge = Nothing,
                   Optional SoloLectura As Boolean = False)
        MyBase.New()
        ' This must be set before Nuevo runs, because Nuevo reads it to disable the save button.
        _SoloLectura = SoloLectura
        Nuevo(Documento, DelegadoGuardar, Nothing, DelegadoCargaMailMerge)
    End Sub

    Public Sub New(Documento As Stream,
                   FormatoOrigen As DocumentFormat,
                   FormatoDestino As DocumentFormat,
                   DelegadoGuardarYExportarHTML As GuardarYExportarHTML,
                    Optional DelegadoCargaMailMerge As CargarDatosMailMerge = Nothing,
                   Optional SoloLectura As Boolean = False)
        MyBase.New()
        _FormatoOrigen = FormatoOrigen
        _FormatoDestino = FormatoDestino
        _SoloLectura = SoloLectura
        Nuevo(Documento, Nothing, DelegadoGuardarYExportarHTML, DelegadoCargaMailMerge)
    End Sub

    Public Sub New(Documento As Stream,
                     FormatoOrigen As DocumentFormat,
                   FormatoDestino As DocumentFormat,
                   DelegadoGuardar As Guardar,
                    Optional DelegadoCargaMailMerge As CargarDatosMailMerge = Nothing,
                   Optional SoloLectura As Boolean = False)
        MyBase.New()
        _FormatoOrigen = FormatoOrigen
        _FormatoDestino = FormatoDestino
        _SoloLectura = SoloLectura
        Nuevo(Documento, DelegadoGuardar, Nothing, DelegadoCargaMailMerge)
    End Sub
    Private Sub Nuevo(Documento As Stream,
                      DelegadoGuardar As Guardar,
                      Optional DelegadoGuardaryExportarHTML As GuardarYExportarHTML = Nothing,
                      Optional DelegadoCargaMailMerge As CargarDatosMailMerge = Nothing)
        ' The inner Catch closes the splash before the error box so the message is not hidden
        ' behind it. The outer Finally closes the splash on the success path.
        Try
            Try
                DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Cargando Documento ...")
                InitializeComponent()

                DlGuardar = DelegadoGuardar
                If _SoloLectura Then
                    biGuardar.IsEnabled = False
                End If
                DlGuardarYExportarHTML = DelegadoGuardaryExportarHTML
                DlCargarDatosMailMerge = DelegadoCargaMailMerge
                If Documento IsNot Nothing Then
                    recEditor.LoadDocument(Documento, _FormatoOrigen)
                Else
                    ' With no source stream, the editor starts empty and its first section is set
                    ' to A4 paper.
                    recEditor.Document.Sections(0).Page.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
                End If
            Catch ex As Exception
                If DXSplashScreen.IsActive Then
                    DXSplashScreen.Close()
                End If
                DXMessageBox.Show(ex.Message, "Error Cargando Documento")
            End Try
        Finally
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub

    Private Sub dxwEditor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires after the constructor, so recEditor is already initialized when the
        ' mail-merge delegate receives it.
        If DlCargarDatosMailMerge IsNot Nothing Then
            DlCargarDatosMailMerge.Invoke(recEditor)
        Else
            pageMailMerge.IsVisible = False
        End If
    End Sub
End Class
