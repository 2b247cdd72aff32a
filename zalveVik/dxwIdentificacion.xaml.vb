' Shows a sign-in dialog with user and password fields and a version label, and reports the
' outcome through the public Cancelar flag, which the caller reads after the window closes. Loaded
' sets Cancelar to True, so only Button1 or Enter with both fields filled clear it. Button2 and
' any other way of closing leave it True.
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Editors
Public Class dxwIdentificacion
  ''' <summary>
  ''' Held until Loaded, when it is shown in lVersion; the default empty string leaves that label
  ''' blank.
  ''' </summary>
  Dim _Version As String
  Sub New(Optional Version As String = "")
    ' Esta llamada es exigida por el diseñador.
    _Version = Version
    InitializeComponent()
  End Sub
  Public Cancelar As Boolean

  Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
    Cancelar = False
    Close()
  End Sub

  Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
    Cancelar = True
    Close()
  End Sub

  ''' <summary>
  ''' Enter confirms only when both fields have text; otherwise it moves focus from teUsuario to
  ''' pbeContrasenna, and from any other editor, or from no editor at all, back to teUsuario.
  ''' </summary>
  Private Sub Window_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles gc.PreviewKeyDown
    If e.Key = Key.Enter Then
      If teUsuario.Text <> "" And pbeContrasenna.Text <> "" Then
        Cancelar = False
        Close()
      Else
        Dim x As BaseEdit
        x = LayoutHelper.FindParentObject(Of BaseEdit)(Keyboard.FocusedElement)
        If x Is Nothing Then
          FocusManager.SetFocusedElement(Me, teUsuario)
        Else
          If x.Name.ToUpper = "TEUSUARIO" Then
            FocusManager.SetFocusedElement(Me, pbeContrasenna)
          Else
            FocusManager.SetFocusedElement(Me, teUsuario)
          End If
        End If
      End If
    End If
  End Sub

  Private Sub dxwIdentificacion_Activated(sender As Object, e As EventArgs) Handles Me.Activated

  End Sub

#Region "Inicio"
  Private Sub dxwIdentificacion_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    teUsuario.Focus()
    Cancelar = True
    lVersion.Content = _Version
  End Sub
#End Region
End Class
