' Replaces the default Save of the DevExpress WPF preview control and of the XtraReport preview
' model with a save dialog that offers only PDF. Both propose the document's default file name.
' The control builds export options and hands them to its own Export, which opens the file
' afterwards. The model writes the PDF straight through its PrintingSystem.
Imports System.IO
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Printing.PreviewControl
Imports DevExpress.XtraReports.UI
Imports renveVik.ConDatos

Public Class tsDocumentPreviewControl
    Inherits DocumentPreviewControl
    Public Overrides Sub Save()
        Dim saveDialog As New Microsoft.Win32.SaveFileDialog With {
            .FileName = Document.DefaultFileName,
            .Filter = "Archivo pdf|*.pdf",
            .DefaultExt = ".pdf"
        }
        If saveDialog.ShowDialog() Then
            ' The options take the format and the path from the dialog, so Export shows no further
            ' prompt.
            Dim options = ExportOptionsViewModel.Create(Document.PrintingSystem, ExportFormat.Pdf, Nothing)
            options.FileName = saveDialog.FileName
            options.OpenFileAfterExport = True
            Export(options)
        End If
    End Sub

End Class

Public Class tsXtraReportPreviewModel
    Inherits XtraReportPreviewModel
    Public Sub New(report As XtraReport)
        MyBase.New(report)
    End Sub
    Protected Overrides Sub Save(parameter As Object)
        Dim saveDialog As New Microsoft.Win32.SaveFileDialog With {
            .FileName = PrintingSystem.ExportOptions.PrintPreview.DefaultFileName,
            .Filter = "Archivo pdf|*.pdf",
            .DefaultExt = ".pdf"
        }
        If saveDialog.ShowDialog() Then
            ' Cancelling the dialog exports nothing.
            PrintingSystem.ExportToPdf(saveDialog.FileName)

        End If
    End Sub
End Class
