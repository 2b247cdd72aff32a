''' <summary>
''' Dialog for opening or saving a named grid column layout, chosen from a list of DiseñoGuardado
''' entries. The constructor stores the inputs and a delete callback, and in open mode it hides the
''' save options. Loaded fills the editors and the grid and selects the matching entry. On accept,
''' open mode copies the current entry, while save mode validates the name and asks before
''' overwriting an entry with the same description. The result is left in the public fields
''' _Descripcion, _TodosLosUsuarios and _IdDiseño.
''' </summary>
Public Class dxwDiseñoColumnas

    Private _Codigo As String
    Private _Abrir As String
    Public _Descripcion As String
    Public _TodosLosUsuarios As String
    ''' <summary>
    ''' Stays Nothing when a design is saved under a name that no entry uses; it is set only when an
    ''' entry is opened or overwritten.
    ''' </summary>
    Public _IdDiseño As Integer?
    Private _ld As List(Of DiseñoGuardado)
    Private _DelegadoEliminarDiseño As EliminarDiseño

    Private Sub dxwDiseñoColumnas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            teDescripcion.EditValue = _Descripcion
            cbTodosUsuarios.IsChecked = _TodosLosUsuarios
            gc.ItemsSource = _ld

            If _Descripcion <> "" Then
                ' An entry matches only when both its description and its all-users flag agree, so
                ' a private design and a public design with the same name are told apart.
                If _ld.Any(Function(x) x.Descripcion = _Descripcion And x.TodosLosUsuarios = _TodosLosUsuarios) Then
                    gc.CurrentItem = _ld.First(Function(x) x.Descripcion = _Descripcion And x.TodosLosUsuarios = _TodosLosUsuarios)
                End If
            End If


        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' A failure to close the splash screen is swallowed, so Loaded never reports that
            ' error.
            Try
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch

            End Try
        End Try
    End Sub

    Public Sub New(Codigo As String, Descripcion As String, TodosUsuarios As Boolean, Abrir As Boolean, ld As List(Of DiseñoGuardado), FuncionEliminarDiseño As EliminarDiseño)
        ' This call is required by the designer.
        InitializeComponent()

        ' Abrir True selects open mode: the save options are hidden and the accept button is
        ' relabelled.
        If Abrir Then
            lgOpcionesGuardado.Visibility = Visibility.Hidden
            btAceptar.Content = "Abrir Diseño"
        End If

        _Abrir = Abrir
        _Codigo = Codigo
        _Descripcion = Descripcion
        _TodosLosUsuarios = TodosUsuarios
        _ld = ld
        _DelegadoEliminarDiseño = FuncionEliminarDiseño

        ' The menu belongs to the whole grid, and its item acts on gc.CurrentItem when clicked.
        Dim RowContextMenu As ContextMenu = New ContextMenu()

        Dim MI_EliminarDiseño As New MenuItem()
        MI_EliminarDiseño.Tag = "MI_ELIMINAR_DISEÑO"
        MI_EliminarDiseño.Header = "Eliminar Diseño"


        AddHandler MI_EliminarDiseño.Click, AddressOf _EliminarDiseño

        RowContextMenu.Items.Add(MI_EliminarDiseño)

        gc.ContextMenu = RowContextMenu

    End Sub


    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' Starts False, so the dialog closes unless the user declines an overwrite prompt.
        Dim NoSobreescribir As Boolean

        Try
            If _Abrir Then
                ' With no current item, reading Descripcion throws; the catch shows the message
                ' and the dialog stays open.
                Dim DiseñoGuardado As DiseñoGuardado = gc.CurrentItem
                _Descripcion = DiseñoGuardado.Descripcion
                _TodosLosUsuarios = DiseñoGuardado.TodosLosUsuarios
                _IdDiseño = DiseñoGuardado.idDiseño
            Else
                _Descripcion = teDescripcion.EditValue

                ' Nothing compares equal to "" in VB, so a cleared editor is rejected as well.
                If _Descripcion = "" Then
                    Throw New Exception("La descripción es obligatoria")
                End If

                Dim ListaDiseños As List(Of DiseñoGuardado) = gc.ItemsSource

                If ListaDiseños.Any(Function(x) x.Descripcion = _Descripcion And x.TodosLosUsuarios = cbTodosUsuarios.IsChecked.Value) Then
                    NoSobreescribir = (DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea sobreescribir el diseño de " & _Descripcion & "?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No)
                    If Not NoSobreescribir Then
                        _IdDiseño = ListaDiseños.First(Function(x) x.Descripcion = _Descripcion And x.TodosLosUsuarios = cbTodosUsuarios.IsChecked.Value).idDiseño
                    End If
                Else
                    ' Here no entry matches both name and flag, but one with the same name may
                    ' exist under the other flag. For example, saving "Ventas" as public when only
                    ' a private "Ventas" exists asks to overwrite it as public, and Yes takes that
                    ' entry's idDiseño.
                    If cbTodosUsuarios.IsChecked.Value Then
                        If ListaDiseños.Any(Function(x) x.Descripcion = _Descripcion) Then
                            NoSobreescribir = (DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea sobreescribir el diseño de " & _Descripcion & " y establecerlo como público para todos los usuarios?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No)
                            If Not NoSobreescribir Then
                                _IdDiseño = ListaDiseños.First(Function(x) x.Descripcion = _Descripcion).idDiseño
                            End If
                        End If
                    Else
                        ' This is the mirror case: a public entry with this name becomes private
                        ' if the user confirms.
                        If ListaDiseños.Any(Function(x) x.Descripcion = _Descripcion) Then
                            NoSobreescribir = (DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea sobreescribir el diseño de " & _Descripcion & " y establecerlo como privado para este usuario?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No)
                            If Not NoSobreescribir Then
                                _IdDiseño = ListaDiseños.First(Function(x) x.Descripcion = _Descripcion).idDiseño
                            End If
                        End If
                    End If
                End If

                ' Taken from the checkbox even after a declined prompt, but in that case the
                ' dialog stays open.
                _TodosLosUsuarios = cbTodosUsuarios.IsChecked.Value
            End If

            ' NoSobreescribir is True only when the user answered No. The dialog then stays open so
            ' another name can be chosen.
            If Not NoSobreescribir Then
                DialogResult = True
                Close()
            End If

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub


    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub


    ''' <summary>
    ''' Copies the selected row's name and flag into the editors, so overwriting an existing design
    ''' only needs a row click and accept.
    ''' </summary>
    Private Sub gc_CurrentItemChanged(sender As Object, e As DevExpress.Xpf.Grid.CurrentItemChangedEventArgs) Handles gc.CurrentItemChanged
        Dim DiseñoGuardado As DiseñoGuardado = gc.CurrentItem
        If DiseñoGuardado IsNot Nothing Then
            teDescripcion.EditValue = DiseñoGuardado.Descripcion
            cbTodosUsuarios.IsChecked = DiseñoGuardado.TodosLosUsuarios
        End If
    End Sub

    Private Sub _EliminarDiseño(sender As Object, e As RoutedEventArgs)
        Dim DiseñoGuardado As DiseñoGuardado = gc.CurrentItem
        If DiseñoGuardado Is Nothing Then Exit Sub
        ' The row is removed from the view only after the delegate returns; if the delegate
        ' throws, the row stays.
        _DelegadoEliminarDiseño.Invoke(DiseñoGuardado.idDiseño)
        tv.DeleteRow(tv.FocusedRowHandle)
    End Sub


    ''' <summary>
    ''' The caller's delete routine must match this signature and receives only the idDiseño of the
    ''' row being deleted.
    ''' </summary>
    Public Delegate Sub EliminarDiseño(idDiseño As Integer)

End Class
