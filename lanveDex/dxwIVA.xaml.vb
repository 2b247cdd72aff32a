' Lets the user pick one rate from the enumeraciones rows of group "PIVA" and hands it back in the
' IVA field. The constructor presets IVA from the row coded "PIVA.DEFECTO". Loading fills the grid
' with the group's rows, highest ValorNumerico1 first. Accepting, by button, Enter or
' double-click, copies the current row's value into IVA and closes with DialogResult True.
' Cancelling leaves the preset value.
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports bdFactu
Imports bdFactu.dbcontext
Imports bdFactu.db

Imports zalveVik
Public Class dxwIVA
    Private _bd As tscFactu
    Friend IVA As Double
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row, accepting does nothing and the window stays open.
        If gciva.CurrentItem IsNot Nothing Then
            Dim i As enumeraciones = CType(gciva.CurrentItem, enumeraciones)
            IVA = i.ValorNumerico1
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub dxwIVA_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            '    'cargo datos
            gciva.ItemsSource = _bd.enumeraciones.Where(Function(x) x.idGrupoEnumeracionNavigation.Grupo = "PIVA").OrderByDescending(Function(X) X.ValorNumerico1).ToList()
            tviva.Focus()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try

    End Sub

    Public Sub New(bd As tscFactu)

        _bd = bd
        ' First throws if no row has that code, and this runs before InitializeComponent, so a
        ' missing default row stops the window from being built.
        IVA = _bd.enumeraciones.Where(Function(x) x.Codigo = "PIVA.DEFECTO").First.ValorNumerico1

        InitializeComponent()

        Comun.EscalaVentana(Me, grid.LayoutTransform)
    End Sub

    ''' <summary>
    ''' PreviewKeyDown fires before child controls handle the key, so Enter accepts from anywhere in
    ''' the window.
    ''' </summary>
    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tviva.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
