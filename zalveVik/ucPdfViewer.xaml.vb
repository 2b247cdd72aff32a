' Shows a PDF stream in a viewer control, either on its own or docked as a tab. The second
' constructor looks in the document group for a panel whose Tag equals id. If none is found, it
' creates a panel that hosts this control, uses id as caption and tag, and is removed as soon as
' it closes. The panel is then activated through the shared dock controller.
Imports DevExpress.Xpf.PdfViewer
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.IO
Imports DevExpress.Xpf.Docking
Public Class ucPDFViewer

    Public Sub New(ByVal st As Stream)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        If st IsNot Nothing Then
            Me.VisorPDF.DocumentSource = st
        End If

    End Sub

    Public Sub New(ByVal st As Stream, grd As DevExpress.Xpf.Docking.DocumentGroup, ByVal id As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        If st IsNot Nothing Then
            Me.VisorPDF.DocumentSource = st
        End If

        Dim controller As IDockController
        controller = Comun.dm.DockController
        Dim document As DevExpress.Xpf.Docking.DocumentPanel
        Dim itm = (From p In grd.Items Where p.Tag = id)
        ' An existing panel with this id is reused as it stands, so this new viewer and its stream
        ' are not placed in it.
        If itm.Count > 0 Then
            document = itm.First()
        Else
            document = New DevExpress.Xpf.Docking.DocumentPanel
            document.Caption = id
            document.Content = Me
            document.ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove
            document.Tag = id
            grd.Items.Add(document)
        End If

        controller.Activate(document)

    End Sub

End Class
