Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

''' <summary>
''' Multi-line text.
''' </summary>
Public Class tsMemoEdit
    Inherits MemoEdit
End Class

''' <summary>
''' Alternating background of the rows of a grid (RowStyle): odd rows shaded.
''' </summary>
Public Class ColorFilaConverter
    Implements IValueConverter
    ''' <summary>
    ''' One shared instance, so XAML can reference it statically instead of creating a converter per
    ''' grid.
    ''' </summary>
    Public Shared ReadOnly Instance As New ColorFilaConverter
    ''' <summary>
    ''' Built once and shared by every odd row.
    ''' </summary>
    Private Shared ReadOnly FilaImpar As New SolidColorBrush(Color.FromRgb(242, 242, 242))

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Try
            ' The row handle is read late-bound from the value; handle 3 gives 3 Mod 2 = 1, so it
            ' is shaded, while 4 stays transparent.
            Return If(CInt(value.RowHandle.Value) Mod 2 <> 0, FilaImpar, Brushes.Transparent)
        Catch
            Return Brushes.Transparent
        End Try
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' One-way only, so the source is never written.
        Return Binding.DoNothing
    End Function
End Class

''' <summary>
''' Footer of a grid with the number of rows it shows.
''' </summary>
Public Class uc_GroupFooter
    Inherits UserControl
    ''' <summary>
    ''' The change callback rewires the footer each time another grid is assigned.
    ''' </summary>
    Public Shared ReadOnly GridControlProperty As DependencyProperty = DependencyProperty.Register("GridControl", GetType(GridControl), GetType(uc_GroupFooter), New PropertyMetadata(AddressOf GridControlCambiado))
    Private ReadOnly Texto As New TextBlock With {.Margin = New Thickness(5, 2, 5, 2)}

    Public Sub New()
        Content = Texto
    End Sub

    Public Property GridControl As GridControl
        Get
            Return GetValue(GridControlProperty)
        End Get
        Set(value As GridControl)
            SetValue(GridControlProperty, value)
        End Set
    End Property

    Private Shared Sub GridControlCambiado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim pie As uc_GroupFooter = d
        ' Unhooks the old grid first, so a replaced grid stops updating this footer.
        If e.OldValue IsNot Nothing Then RemoveHandler CType(e.OldValue, GridControl).LayoutUpdated, AddressOf pie.Actualiza
        If e.NewValue IsNot Nothing Then AddHandler CType(e.NewValue, GridControl).LayoutUpdated, AddressOf pie.Actualiza
        ' Refreshes at once, so the text is right before the next layout pass, and shows 0 when
        ' the grid is cleared.
        pie.Actualiza(Nothing, Nothing)
    End Sub

    Private Sub Actualiza(sender As Object, e As EventArgs)
        Dim n = If(GridControl Is Nothing, 0, GridControl.VisibleRowCount)
        Dim t = "Registros: " & n.ToString
        ' LayoutUpdated fires often, so Text is only reassigned when the count has changed.
        If Texto.Text <> t Then Texto.Text = t
    End Sub
End Class
