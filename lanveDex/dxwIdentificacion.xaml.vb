' Login dialog that collects a user, a password and, when there is more than one company, a
' company choice. The caller reads the public Cancelar flag after the window closes to learn the
' outcome. Loaded sets Cancelar to True, so closing the window any other way counts as a cancel.
' Only Button1, or Enter with both fields filled, sets it to False. The constructor makes the
' window taller and shows the company selector only when the list holds more than one company.
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.DXBinding
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Core.Native
Imports bdFactu
Imports bdFactu.db
Imports renveVik
Imports zalveVik

Public Class dxwIdentificacion
    Public Sub New(Empresas As List(Of empresas), Version As String)
        _Version = Version

        ' Llamada necesaria para el diseñador.
        _Empresas = Empresas
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        If Empresas.Count > 1 Then
            Me.Height = 290
            liEmpresa.Visibility = Visibility.Visible
        Else
            Me.Height = 230
        End If
    End Sub

    Private _Empresas As List(Of empresas)
    Private _Version As String
    Public Cancelar As Boolean

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        'cierro la ventana
        Cancelar = False
        Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        'cierro la ventana
        Cancelar = True
        Close()
    End Sub

    Private Sub Window_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles gc.PreviewKeyDown
        'presionando INTRO
        If e.Key = Key.Enter Then
            ' Enter accepts only when both fields have text. Otherwise it moves focus: from the
            ' user field to the password field, and from anywhere else, or when nothing is
            ' focused, back to the user field.
            If teUsuario.Text <> "" And pbeContrasenna.Text <> "" Then
                Cancelar = False
                Close()
            Else
                Dim iFoco As BaseEdit = LayoutHelper.FindParentObject(Of BaseEdit)(Keyboard.FocusedElement)
                If iFoco Is Nothing Then
                    FocusManager.SetFocusedElement(Me, teUsuario)
                Else
                    If iFoco.Name.ToUpper() = "TEUSUARIO" Then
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
    Private Sub dxwIdentificacion_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cbEmpresa.ItemsSource = _Empresas
        ' First throws on an empty company list. Otherwise the first company is preselected.
        cbEmpresa.EditValue = _Empresas.First().idEmpresa
        teUsuario.Focus()
        ' Set here rather than at declaration so a close without Button1 or a completed Enter is
        ' reported as cancelled.
        Cancelar = True
        lVersion.Content = "Versión: " + _Version
    End Sub
End Class
