' Grid table view that enables the fixed-column menu and, when ColorFuentePersonalizado is on,
' applies the tsRowStyle and tsCellStyle resources on load. Its row-appearance handler recolours
' selected rows only. Where a conditional brush differs from the original colour, it returns a
' darker copy, with halved opacity when the grid lacks keyboard focus. With the custom-font
' option, the foreground brush is taken from each row's ColorFuenteFila property.
Imports DevExpress.Xpf.Grid
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports DevExpress.Xpf.Core.ConditionalFormatting

Public Class tsTableView
    Inherits TableView

    Public Property ColorFuentePersonalizado As Boolean

    Public Sub New()
        Me.InitializeComponent()
        AllowFixedColumnMenu = True
    End Sub

    Public Sub New(ByVal masterRootNode As MasterNodeContainer, ByVal masterRootDataItem As MasterRowsContainer, ByVal detailDescriptor As DataControlDetailDescriptor)
        MyBase.New(masterRootNode, masterRootDataItem, detailDescriptor)
        Me.InitializeComponent()
        AllowFixedColumnMenu = True
    End Sub

    Private Function ShadeBrush(ByVal brush As SolidColorBrush) As SolidColorBrush
        Dim c As Color = brush.Color
        ' Each RGB channel is scaled by 0.9, so red 200 becomes 180. Without focus, alpha 255
        ' halves to 127.5, which CByte rounds to the even value 128.
        Dim luminosity As Single = 0.9
        Dim alpha As Byte = c.A
        If Not Grid.IsKeyboardFocusWithin Then
            alpha = CByte(c.A / 2)
        End If
        Dim red As Byte = CByte(c.R * luminosity)
        Dim green As Byte = CByte(c.G * luminosity)
        Dim blue As Byte = CByte(c.B * luminosity)
        Return New SolidColorBrush(Color.FromArgb(alpha, red, green, blue))
    End Function

    Private Sub TableView_CustomRowAppearance(ByVal sender As Object, ByVal e As CustomRowAppearanceEventArgs)
        ' Unselected rows are not handled, so they keep the grid's default appearance.
        If e.RowSelectionState <> CustomRowSelectionState.None Then
            Dim newValue As Object = e.ConditionalValue
            If e.Property Is TextBlock.ForegroundProperty OrElse e.Property Is TextBlock.BackgroundProperty Then
                Dim originalBrush As SolidColorBrush = TryCast(e.OriginalValue, SolidColorBrush)
                Dim conditionalBrush As SolidColorBrush = TryCast(e.ConditionalValue, SolidColorBrush)
                If ColorFuentePersonalizado AndAlso e.Property Is TextBlock.ForegroundProperty Then
                    Dim Registro As Object = Me.Grid.GetRow(e.RowHandle)
                    ' Each row object must expose a ColorFuenteFila property. A value that is not
                    ' a SolidColorBrush gives Nothing, which leaves the result unchanged.
                    conditionalBrush = TryCast(Registro.GetType().GetProperty("ColorFuenteFila").GetValue(Registro), SolidColorBrush)
                End If
                If conditionalBrush IsNot Nothing AndAlso (originalBrush Is Nothing OrElse originalBrush.Color <> conditionalBrush.Color) Then
                    newValue = ShadeBrush(conditionalBrush)
                End If
            End If
            e.Result = newValue
            e.Handled = True
        End If
    End Sub

    Private Sub tsTableView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If ColorFuentePersonalizado Then
            Me.RowStyle = FindResource("tsRowStyle")
            Me.CellStyle = FindResource("tsCellStyle")
        End If
    End Sub
End Class
