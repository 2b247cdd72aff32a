' Modal dialog whose two buttons close it with DialogResult True or False, and which moves
' keyboard focus to pbeContrasenna once loaded.
Imports DevExpress.Xpf.Core

Public Class dxwContrasenna
    Inherits DXWindow

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        DialogResult = True
        Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        DialogResult = False
        Close()
    End Sub

    Private Sub dxwContrasenna_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        pbeContrasenna.Focus()
    End Sub
End Class
