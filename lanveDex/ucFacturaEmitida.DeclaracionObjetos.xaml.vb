Imports bdFactu

Imports rennoNo8.bd
Imports DevExpress.Xpf
Imports DevExpress.Printing
Imports renveVik.Word
Imports DevExpress.Xpf.Grid
Imports System.Data.SqlTypes
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.Xpf.LayoutControl
Imports Microsoft.EntityFrameworkCore
Imports rennoNo8.tsModelView
Imports DevExpress.Xpf.Docking
Imports DevExpress.Utils.Filtering
Imports DevExpress.XtraReports.UI
Imports renveVik.excel
Imports DevExpress.DataAccess.DataFederation
Imports Microsoft.Office.Interop
Imports DevExpress.Xpf.Spreadsheet.Internal

Imports System.Drawing.Printing
Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraPrinting

Imports rennoNo8
Imports lanveDex.tvModels
Imports zalveVik
Imports renveVik.pdfUtils
Imports System.Web

Imports lanveDex.VeriFactu.mdSoap
Imports rennoNo8.validaciones

Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Editors.Settings

Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio

#Region "Declaración de objetos para interfaz"

#End Region

End Class
