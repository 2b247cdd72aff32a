' Shows tabular data in a new read-only document tab. The shared MuestraListado builds the
' control, binds its grid and activates the tab, and the grid's Loaded handler then locks the
' grid's columns against editing.
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports System.Windows

Public Class ucListado
    ''' <summary>
    ''' Shows the data, read-only, in a new tab of the group.
    ''' </summary>
    Public Shared Sub MuestraListado(ByVal Datos As Object, ByVal Titulo As String, ByVal dg As DocumentGroup)
        Dim Listado As New ucListado With {._Titulo = Titulo, ._Datos = Datos}
        Listado.gc.AutoGenerateColumns = AutoGenerateColumnsMode.AddNew
        Listado.gc.ItemsSource = Datos
        ' With ImmediatelyRemove, closing the tab removes the panel from the layout instead of
        ' keeping it hidden.
        Dim Panel As New DocumentPanel With {.Caption = Titulo, .Content = Listado, .ClosingBehavior = ClosingBehavior.ImmediatelyRemove}
        dg.Items.Add(Panel)
        LayoutItemsHelper.GetDockLayoutManager(dg).Activate(Panel)
    End Sub

    Private _Titulo As String
    Private _Datos As Object

    Private Sub gc_Loaded(sender As Object, e As RoutedEventArgs) Handles gc.Loaded
        For Each col As GridColumn In gc.Columns
            col.ReadOnly = True
            col.AllowEditing = DevExpress.Utils.DefaultBoolean.False
        Next

    End Sub
End Class
