' Shows a searchable grid of municipalities read from the database context passed to the
' constructor, and lets the user pick one. Accepting copies the selected row's CodigoMunicipio
' into the field and closes the window with DialogResult True. Cancelling closes it with False and
' leaves the field unchanged. The Enter key and a double-click on the view both run the same
' accept logic.
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.EntityFrameworkCore

Public Class dxwPoblaciones
    Friend CodigoMunicipio As String
    Friend _bd As bdFactu.tscFactu

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Dim m As bdFactu.db.municipios
        ' With no current row nothing happens and the window stays open.
        If gc.CurrentItem IsNot Nothing Then
            m = gc.CurrentItem
            CodigoMunicipio = m.CodigoMunicipio
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub dxwPoblaciones_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Loads each municipality's province navigation together with it and sorts by name
            ' before binding. A database error here is caught below and shown as a message box.
            gc.ItemsSource = _bd.municipios.Include(Function(x) x.CodigoProvinciaNavigation).OrderBy(Function(x) x.Nombre).ToList
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub


    Public Sub New(bd As bdFactu.tscFactu)
        InitializeComponent()
        Comun.EscalaVentana(Me, grid.LayoutTransform)
        _bd = bd
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
