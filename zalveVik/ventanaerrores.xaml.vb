' Shows the owner form's validation errors in a popup window animated by storyboard resources. The
' show methods refresh the error list and position before starting their animation, while hiding
' only plays its storyboard.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media.Animation

Public Class VentanaErr
    Friend propietario As zalveVik.Frm
    Public Sub MostrarVentana()
        RellenaDatos()

        Dim s As Storyboard = FindResource("Mostrar")
        s.Begin(Me)
    End Sub
    Public Sub OcultarVentana()

        Dim s As Storyboard = FindResource("Ocultar")
        s.Begin(Me)
    End Sub
    Public Sub MostrarYOcultarVentana()
        RellenaDatos()

        Dim s As Storyboard = FindResource("MostrarYOcultar")
        s.Begin(Me)
    End Sub
    Private Sub RellenaDatos()
        Dim cvs = New CollectionViewSource
        Dim errores = Me.propietario._Aplicacion.ErroresValidacion.Errores.Select(Function(er) er.ErrorContent).ToList
        Me.DataContext = errores

        Dim w = Window.GetWindow(propietario)
        ' Anchors the window near the owner window's bottom-right corner: with Left 100, width 800
        ' and this window 300 wide, Left becomes 800 - 300 + 100 - 30 = 570.
        Me.Left = (w.ActualWidth - Me.ActualWidth) + w.Left - 30
        Me.Top = (w.ActualHeight - Me.ActualHeight) + w.Top - 70

    End Sub
End Class
