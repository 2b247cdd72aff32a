Imports System.Windows.Controls.Primitives
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.Xpf.RichEdit.UI
Imports Microsoft.EntityFrameworkCore
Imports TSEnums
Imports zalveVik
Imports GalvoLia


Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio

#Region "Propiedades"


#End Region

End Class
