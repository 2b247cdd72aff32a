' Selection dialog that lists the articles of one product and returns the chosen article's id. The
' caller passes the full article list and a product id. On Loaded that list is filtered and bound
' to the grid. The Accept button, the Enter key and a double-click all go through btAceptar_Click,
' which fills idArticulo and closes with DialogResult True only when a row is current.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports bdFactu.db
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Data.Filtering.Helpers


Public Class dxwArticulos
    Private _idProducto As Integer

    Private _LArticulos As List(Of articulos)

    ''' <summary>
    ''' Result of the dialog; keeps its default of 0 unless a row was accepted.
    ''' </summary>
    Friend idArticulo As Integer
    Public Sub New(lArticulos As List(Of articulos), idProducto As Integer)
        InitializeComponent()
        EscalaVentana(Me, grid.LayoutTransform)
        _LArticulos = lArticulos
        _idProducto = idProducto
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        If gcArticulos.CurrentItem IsNot Nothing Then
            Dim c As articulos = gcArticulos.CurrentItem
            idArticulo = c.idArticulo
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwArticulos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Only articles whose idProducto matches are shown, ordered by CodigoArticulo; if none
            ' match, the grid is simply empty.
            gcArticulos.ItemsSource = _LArticulos.Where(Function(x) x.idProducto = _idProducto).OrderBy(Function(x) x.CodigoArticulo).ToList
            gcArticulos.View.SearchControl.Focus()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs in Finally so the splash screen closes whether loading succeeded or failed.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' With no current row, Enter does nothing and the window stays open.
    ''' </summary>
    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tvArticulos.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
