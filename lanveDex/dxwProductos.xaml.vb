' Shows a searchable grid over a product list supplied by the caller, and lets the user pick one.
' Accepting stores the selected row's idProducto and closes the window with DialogResult True.
' Cancelling closes it with False. Pressing Enter anywhere in the window and double-clicking the
' product view both run the accept handler.
Imports System.Windows.Input
Imports System.Windows
Imports System

Public Class dxwProductos
    Friend idProducto As Integer
    Friend _bd As bdFactu.tscFactu

    Private _Lproductos As List(Of bdFactu.db.productos)

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        If gc.CurrentItem IsNot Nothing Then
            Dim p As bdFactu.db.productos
            p = gc.CurrentItem
            idProducto = p.idProducto
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub dxwproductos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' ToList binds a new list to the grid rather than the caller's list. If the list is
            ' Nothing, ToList throws, and the catch shows that error.
            gc.ItemsSource = _Lproductos.ToList
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub

    Public Sub New(lProductos As List(Of bdFactu.db.productos), Optional OcultarStock As Boolean = False)
        InitializeComponent()
        If OcultarStock Then
            gcStock.Visible = False
            gcUnidadesAlquiladas.Visible = False
        End If
        Comun.EscalaVentana(Me, grid.LayoutTransform)
        ' The list is only stored here. It reaches the grid when the Loaded handler runs.
        _Lproductos = lProductos
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tvProductos.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub

End Class
