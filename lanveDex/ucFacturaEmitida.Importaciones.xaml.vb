Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Office.UI
Imports DevExpress.Xpf.RichEdit.UI

Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio

End Class
