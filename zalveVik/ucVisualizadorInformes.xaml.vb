' A report viewer control that, once loaded, sets the Tag of its hosting DocumentPanel to
' "visualizadorinformes". The subclass repeats the same constructor and Loaded handler.
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Docking
Public Class ucVisualizadorInformes

    Public Sub New()
        InitializeComponent()
    End Sub
    Private Sub ucVisualizadorInformes_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' A parent that is Nothing or not a DocumentPanel throws here, and the empty Catch
            ' ignores it.
            CType(Me.Parent, DocumentPanel).Tag = "visualizadorinformes"
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ucVisualizadorInformes_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded

    End Sub
End Class

Public Class ucVisualizadorInformesa
    Inherits ucVisualizadorInformes

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' This handler and the base class's handler both run on Loaded, and both set the same tag.
    ''' </summary>
    Private Sub ucVisualizadorInformes_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            CType(Me.Parent, DocumentPanel).Tag = "visualizadorinformes"
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ucVisualizadorInformes_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded

    End Sub
End Class
