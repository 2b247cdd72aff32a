' Registers tsGridControl grids on the form and handles their editing, validation and deletion.
' Each grid gets a sequential object number, and that number builds the "TSGC-n:row:" keys under
' which ErroresValidacion stores its row errors. Row validation checks the mandatory and unique
' fields, given as comma-separated property names, and keeps the failure under a ":VR" key. Editor
' validation raises ValidarControl and then runs CompruebaUnico and CompruebaObligatorio. Pressing
' Escape on a new row, or using the context-menu delete, first clears that row's errors, then
' removes the item from Contexto, then removes the grid row.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Input
Imports zalveVik.PropiedadesComunes
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Data
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports System.ComponentModel
Imports DevExpress
Imports DevExpress.Xpf.Grid.LookUp


Partial Public MustInherit Class quataLio
    Inherits UserControl

    ''' <summary>
    ''' NumeroObjetos is ByRef, so each call takes the next number from the caller's counter. For
    ''' example, a counter at 3 gives this grid number 4 and leaves the caller's counter at 4.
    ''' </summary>
    Private Sub ObtieneControlestsgc(ByVal tsgc As tsGridControl, ByRef NumeroObjetos As Integer)
        Try
            tsgc.ComandoDelegado = New DevExpress.Mvvm.DelegateCommand(Of Object)(AddressOf Seleccionar)
            tsgc.PropiedadesTSGC.PermisosDefecto = PermisosConcedidos
            Lineas.Add(tsgc)
            NumeroObjetos += 1
            tsgc.PropiedadesTS.NumeroObjeto = NumeroObjetos
            Dim Objeto As New ObjetoSeleccionable(tsgc, tsgc.TabIndex, tsgc.PropiedadesTS)
            ObjetosSeleccionables.Add(Objeto)

            AddHandler tsgc.GotFocus, AddressOf _ObtieneFoco
            AddHandler tsgc.PreviewKeyDown, AddressOf _tsgc_PreviewkeyDown

            ' A view that is not a TableView fails this cast, and the outer Catch rethrows the
            ' error wrapped.
            Dim tv As TableView = DirectCast(tsgc.View, TableView)
            AddHandler tv.ValidateRow, AddressOf _tv_ValidateRow
            AddHandler tv.InvalidRowException, AddressOf _tv_InvvalidRowException

            ' Select Case compares exact Type objects, so only columns whose settings are exactly
            ' TextEditSettings get casing, length and SourceUpdated. Derived or other editor
            ' settings go to Case Else and are skipped. A column with no settings is given
            ' TextEditSettings first, so it is handled as text.
            For Each gc As GridColumn In tsgc.Columns

                If gc.EditSettings Is Nothing Then
                    gc.EditSettings = New TextEditSettings
                End If

                Select Case gc.EditSettings.GetType
                    Case GetType(TextEditSettings)
                        Dim tes As TextEditSettings = DirectCast(gc.EditSettings, TextEditSettings)

                        ' A casing set on the column itself wins, whatever its value. Otherwise
                        ' only a grid-level Upper is copied to the editor, and any other
                        ' grid-level casing leaves the editor unchanged. The type check is exact,
                        ' so a class derived from tsGridColumn follows the grid-level rule.
                        If gc.GetType Is GetType(tsGridColumn) Then
                            Dim tgc As tsGridColumn = DirectCast(gc, tsGridColumn)
                            If tgc.MayusculasMinusculas Is Nothing Then
                                If tsgc.PropiedadesTS.MayusculasMinusculas = CharacterCasing.Upper Then tes.CharacterCasing = CharacterCasing.Upper
                            Else
                                tes.CharacterCasing = tgc.MayusculasMinusculas
                            End If
                        Else
                            If tsgc.PropiedadesTS.MayusculasMinusculas = CharacterCasing.Upper Then tes.CharacterCasing = CharacterCasing.Upper
                        End If


                        ' A grid without its own table name takes the form's NombreTablaBase, and
                        ' that name is then used for the field-length lookup below.
                        If tsgc.NombreTablaBase Is Nothing OrElse tsgc.NombreTablaBase.ToString = "" Then tsgc.NombreTablaBase = NombreTablaBase
                        Try
                            ' The length comes from Contexto only for an editable grid with a base
                            ' table, an enabled column and no MaxLength set yet. A result of 0 or
                            ' less leaves the editor unlimited.
                            If tsgc.PropiedadesTS.Modificable <> TiposModificacion.NoModificable AndAlso tsgc.NombreTablaBase <> "" AndAlso gc.IsEnabled = True AndAlso tes.MaxLength = 0 Then
                                Dim LongCampo As Integer
                                LongCampo = Contexto.ObtieneLongitudCampo(tsgc.NombreTablaBase, gc.FieldName)
                                If LongCampo > 0 Then tes.MaxLength = LongCampo
                            End If
                        Catch er As Exception
                            Throw New Exception(er.Message)
                        End Try

                        ' SourceUpdated is forwarded by _CampoActualizado, which raises
                        ' CampoActualizado only in the Validar or Grabar state.
                        AddHandler gc.SourceUpdated, AddressOf _CampoActualizado


                    Case Else
                        Continue For
                End Select
            Next
            ' The menu is created every time but is assigned to the grid only when it gets at
            ' least one item. Opened is subscribed once, either by the delete branch or by the
            ' export branch when delete is off, so it never fires twice.
            Dim cmn As New ContextMenu
            If tsgc.PropiedadesTSGC.PermitirEliminar = True Then
                Dim MI_EliminaLinea As New MenuItem
                MI_EliminaLinea.Tag = "MI_ELIMINA"
                MI_EliminaLinea.Header = "Elimina " + tsgc.PropiedadesTSGC.Descripcion
                AddHandler MI_EliminaLinea.Click, AddressOf _EliminaLinea
                cmn.Items.Add(MI_EliminaLinea)
                tsgc.ContextMenu = cmn
                AddHandler tsgc.ContextMenu.Opened, AddressOf _tsgc_Opened
            End If

            If PermisosConcedidos.Exportar = True Then
                Dim MI_ExportarXLS As New MenuItem
                MI_ExportarXLS.Tag = "MI_EXPORTAR_EXCEL"
                MI_ExportarXLS.Header = "Exportar a Excel"
                AddHandler MI_ExportarXLS.Click, AddressOf _ExportarExcel
                cmn.Items.Add(MI_ExportarXLS)

                Dim MI_Exportar As New MenuItem
                MI_Exportar.Tag = "MI_EXPORTAR"
                MI_Exportar.Header = "Exportar Otros Formatos"
                AddHandler MI_Exportar.Click, AddressOf _Exportar
                cmn.Items.Add(MI_Exportar)

                tsgc.ContextMenu = cmn
                If tsgc.PropiedadesTSGC.PermitirEliminar = False Then
                    AddHandler tsgc.ContextMenu.Opened, AddressOf _tsgc_Opened
                End If
            End If
        Catch er As Exception
            Throw New Exception(er.Message, er)
        End Try
    End Sub

    ''' <summary>
    ''' Binding updates outside the Validar and Grabar states are dropped.
    ''' </summary>
    Private Sub _CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs)
        If Me.Estado = renveVik.EstadosAplicacion.Validar _
            OrElse Me.Estado = renveVik.EstadosAplicacion.Grabar Then
            RaiseEvent CampoActualizado(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Sets FuerzaValidacion so that _ValidarControl skips its "value unchanged" filter. Finally
    ''' always resets the flag, and exceptions from the late-bound DoValidate are swallowed.
    ''' </summary>
    Public Sub FuerzaValidarControl(Sender As Object)
        Try
            FuerzaValidacion = True
            Sender.DoValidate()
        Catch
        Finally
            FuerzaValidacion = False
        End Try
    End Sub
    ''' <summary>
    ''' Runs only when ValidarControles is on, outside design mode, and when e.UpdateSource matches
    ''' the listed UpdateEditorSource values.
    ''' </summary>
    Private Sub _ValidarControl(sender As Object, e As ValidationEventArgs)
        Try
            If ValidarControles = True Then
                If Me IsNot Nothing AndAlso (DesignerProperties.GetIsInDesignMode(Me) = False And (Not (e.UpdateSource <> CType(1, DevExpress.Xpf.Editors.Validation.Native.UpdateEditorSource) AndAlso e.UpdateSource <> CType(5, DevExpress.Xpf.Editors.Validation.Native.UpdateEditorSource)) OrElse e.UpdateSource = CType(2, DevExpress.Xpf.Editors.Validation.Native.UpdateEditorSource))) Then
                    ' Validation goes ahead if it is forced, or the editor is a DateEdit or
                    ' LookUpEdit, or the value switches between Nothing and non-Nothing, or the
                    ' old and new values differ. Any other editor whose value is unchanged is
                    ' skipped.
                    If Not (FuerzaValidacion = False AndAlso sender.GetType IsNot GetType(DateEdit) AndAlso Not (sender.EditValue Is Nothing And e.Value IsNot Nothing) AndAlso Not (sender.EditValue IsNot Nothing And e.Value Is Nothing) AndAlso sender.GetType IsNot GetType(LookUpEdit)) OrElse sender.EditValue <> e.Value Then
                        Dim res As ErrorValidacion = Nothing
                        Dim Valor As Object = Nothing
                        ' Handlers fill res and Valor by reference. A Nothing res clears the error
                        ' registered under the parent control's object number. Otherwise res is
                        ' stored, and its id defaults to that number.
                        RaiseEvent ValidarControl(sender, e, res, Valor)

                        If res Is Nothing Then
                            ErroresValidacion.EliminaError(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto)
                        Else
                            If res.id Is Nothing Then res.id = CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto
                            ErroresValidacion.AgregaError(res, e)
                        End If

                        ' The value checked is Valor when a handler supplied one, or else e.Value
                        ' with Nothing mapped to "". For example, a cleared editor with no Valor
                        ' is checked as "". A uniqueness failure marks the value invalid and skips
                        ' the mandatory check.
                        If e.IsValid = True Then
                            Dim Chequeo As Object
                            If Valor Is Nothing Then
                                Chequeo = e.Value
                                If Chequeo Is Nothing Then Chequeo = ""
                            Else
                                Chequeo = Valor
                            End If
                            If CompruebaUnico(sender.parent, Chequeo) = True Then
                                If CompruebaObligatorio(sender.parent, Chequeo) = False Then
                                    e.IsValid = False
                                End If
                            Else
                                e.IsValid = False
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception is reported and shown but not rethrown, so e.IsValid keeps whatever it
            ' held when the error happened.
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' ObjetoActual follows the grid that last received focus.
    ''' </summary>
    Private Sub _ObtieneFoco(sender As Object, e As RoutedEventArgs)
        ObjetoActual = sender
    End Sub

    ''' <summary>
    ''' Called through the DelegateCommand set on each grid with the cell data, and raises Enlazar
    ''' with False. The Enter key raises Enlazar with Nothing and True instead.
    ''' </summary>
    Private Sub Seleccionar(Celda As EditGridCellData)
        RaiseEvent Enlazar(Celda, False)
    End Sub

    ''' <summary>
    ''' Escape on the new-item row clears that row's errors, but only when the view reports a
    ''' validation error. It then removes the pending item from Contexto and cancels the edit.
    ''' Escape is also marked handled whenever the focused row has no changes.
    ''' </summary>
    Private Sub _tsgc_PreviewkeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Then
            Dim tsgc As tsGridControl = DirectCast(sender, tsGridControl)
            If tsgc.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                If tsgc.View.HasValidationError = True Then ErroresValidacion.LimpiarErrores("TSGC-" + tsgc.PropiedadesTS.NumeroObjeto.ToString() + ":" + tsgc.View.FocusedRowHandle.ToString() + ":")
                If Contexto IsNot Nothing Then
                    Try
                        Contexto.EliminaObjeto(tsgc.CurrentItem)
                    Catch ex As Exception
                        Throw New Exception(ex.Message, ex)
                    End Try
                End If
                tsgc.View.CancelRowEdit()
                e.Handled = True
            End If
            If tsgc.View.IsFocusedRowModified = False Then
                e.Handled = True
            End If
        End If
        ' Enter links only in a non-editable grid that has a templated column, and only when the
        ' current cell is in a templated column. Because And evaluates both sides, a missing
        ' CurrentColumn throws, and the empty Catch swallows that.
        If e.Key = Key.Enter Then
            Try
                Dim tsgc As tsGridControl = DirectCast(sender, tsGridControl)
                If tsgc.Columns.Any(Function(x) x.CellTemplate IsNot Nothing) And tsgc.View.AllowEditing = False Then
                    If tsgc.CurrentItem IsNot Nothing And tsgc.CurrentColumn.CellTemplate IsNot Nothing Then
                        RaiseEvent Enlazar(Nothing, True)
                        e.Handled = True
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Any failure throws inside the Try, and the Catch turns it into a row error. Validation
    ''' passes only when the mandatory and unique checks both finish without throwing.
    ''' </summary>
    Private Sub _tv_ValidateRow(sender As Object, e As DevExpress.Xpf.Grid.GridRowValidationEventArgs)
        Dim tv As TableView = DirectCast(sender, TableView)
        Dim tsgc As tsGridControl = DirectCast(tv.Grid, tsGridControl)
        Dim Fila As Object = Nothing
        Try
            Fila = tsgc.GetRow(e.RowHandle)

            If tsgc.PropiedadesTSGC.CamposObligatorios IsNot Nothing AndAlso tsgc.PropiedadesTSGC.CamposObligatorios.ToString <> "" Then
                ' Names are split on commas and not trimmed, so each piece must exactly match a
                ' property name. An unknown name makes GetProperty return Nothing, and the
                ' resulting NullReferenceException is rethrown as a readable message.
                Dim CamposObligatorios() As String = tsgc.PropiedadesTSGC.CamposObligatorios.Split(",")
                Dim MsgInvalidos As String = ""
                For Each s As String In CamposObligatorios
                    Dim Valor As Object = Nothing
                    Try
                        Valor = Fila.GetType.GetProperty(s).GetValue(Fila, Nothing)
                    Catch ex As NullReferenceException
                        Throw New Exception("El campo " + s + " no existe y no puede ponerse como obligatorio.")
                    End Try


                    ' A field counts as missing only when it is Nothing or an Integer or Double
                    ' equal to 0. Empty strings, Long and Decimal values pass. For example, with
                    ' "Codigo,Cantidad", Codigo Nothing and Cantidad 0 under the header "Cant.",
                    ' MsgInvalidos becomes ", Codigo, Cant.", and Substring(2) leaves "Codigo,
                    ' Cant.".
                    If Valor Is Nothing Then
                        If tsgc.Columns(s) IsNot Nothing AndAlso tsgc.Columns(s).Header IsNot Nothing Then
                            MsgInvalidos = MsgInvalidos & ", " & tsgc.Columns(s).Header
                        Else
                            MsgInvalidos = MsgInvalidos + ", " + s
                        End If
                    Else
                        If Valor.GetType Is GetType(Integer) OrElse Valor.GetType Is GetType(Int32) Then
                            If Valor = 0 Then
                                If tsgc.Columns(s) IsNot Nothing AndAlso tsgc.Columns(s).Header IsNot Nothing Then
                                    MsgInvalidos = MsgInvalidos & ", " & tsgc.Columns(s).Header
                                Else
                                    MsgInvalidos = MsgInvalidos + ", " + s
                                End If
                            End If
                        ElseIf Valor.GetType Is GetType(System.Double) Then
                            If Valor = 0 Then
                                If tsgc.Columns(s) IsNot Nothing AndAlso tsgc.Columns(s).Header IsNot Nothing Then
                                    MsgInvalidos = MsgInvalidos & ", " & tsgc.Columns(s).Header
                                Else
                                    MsgInvalidos = MsgInvalidos + ", " + s
                                End If
                            End If
                        End If
                    End If

                Next
                If MsgInvalidos <> "" Then
                    Throw New Exception("Los Campos " + MsgInvalidos.Substring(2) + " son obligatorios.")
                End If
            End If

            ' For each unique field, the value of the row being validated is compared with every
            ' other row, taken by list index from 0 until GetRowByListIndex returns Nothing. A
            ' Nothing value is not checked. String values are trimmed before the late-bound
            ' comparison, and the first match throws, naming the column header when one exists.
            If tsgc.PropiedadesTSGC.CamposUnicos IsNot Nothing AndAlso tsgc.PropiedadesTSGC.CamposUnicos.ToString <> "" Then
                Dim CamposUnicos() As String = tsgc.PropiedadesTSGC.CamposUnicos.Split(",")
                If CamposUnicos.Length > 0 Then
                    Fila = tsgc.GetRow(e.RowHandle)
                    If Fila IsNot Nothing Then
                        For Each s As String In CamposUnicos
                            Fila = tsgc.GetRow(e.RowHandle)
                            Dim i As Integer = 0
                            Dim ValorBuscar As Object = Nothing
                            If Fila IsNot Nothing Then
                                ValorBuscar = Fila.GetType.GetProperty(s).GetValue(Fila, Nothing)
                                Do While ValorBuscar IsNot Nothing
                                    ' The row being validated is skipped by comparing handles, so
                                    ' it never matches itself.
                                    If tsgc.GetRowHandleByListIndex(i) <> e.RowHandle Then
                                        Fila = tsgc.GetRowByListIndex(i)
                                        If Fila IsNot Nothing Then
                                            If ValorBuscar.GetType = GetType(String) Then
                                                ValorBuscar = ValorBuscar.ToString.Trim
                                            End If
                                            If ValorBuscar = Fila.GetType.GetProperty(s).GetValue(Fila, Nothing) Then
                                                If tsgc.Columns(s) Is Nothing Then
                                                    Throw New Exception("No se permite valores duplicados en la columna " + s)
                                                Else
                                                    Throw New Exception("No se permite valores duplicados en la columna " & tsgc.Columns(s).Header)
                                                End If
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                    End If
                                    i += 1
                                Loop
                            End If
                        Next
                    End If
                End If
            End If
            ' On success only this row's ":VR" entry is removed. The remaining errors are
            ' redisplayed if any are left.
            ErroresValidacion.EliminaError("TSGC-" + tsgc.PropiedadesTS.NumeroObjeto.ToString() + ":" + e.RowHandle.ToString() + ":VR")
            If ErroresValidacion.Count > 0 Then ErroresValidacion.RellenaErrores()
        Catch ex As Exception
            ' Any exception above ends here, including a missing property. It is stored as a
            ' Critical row error under the same ":VR" key that success removes.
            e.IsValid = False
            ' The message is set on the row and also stored under the same ":VR" key that a later
            ' success removes. Handled together with InvalidRowException's NoAction, this keeps
            ' the row invalid without the grid's own prompt.
            e.SetError(ex.Message, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            ErroresValidacion.AgregaError(New ErrorValidacion("TSGC-" + tsgc.PropiedadesTS.NumeroObjeto.ToString() + ":" + e.RowHandle.ToString() + ":VR", sender, ex.Message, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
            e.Handled = True
        End Try
    End Sub


    ''' <summary>
    ''' NoAction stops the grid's built-in exception handling. The error stays visible only through
    ''' SetError and ErroresValidacion.
    ''' </summary>
    Private Sub _tv_InvvalidRowException(sender As Object, e As InvalidRowExceptionEventArgs)
        e.ExceptionMode = ExceptionMode.NoAction
    End Sub

    ''' <summary>
    ''' Finds the grid through the menu's PlacementTarget. If LanzaAntesEliminar returns True, the
    ''' delete is cancelled. On success, RefreshData and LanzaDespuesEliminar run after either
    ''' branch.
    ''' </summary>
    Private Sub _EliminaLinea(sender As Object, e As RoutedEventArgs)
        Dim mi As MenuItem = DirectCast(sender, MenuItem)
        Dim cmn As ContextMenu = DirectCast(mi.Parent, ContextMenu)
        Dim tsgc As tsGridControl = DirectCast(cmn.PlacementTarget, tsGridControl)
        Dim tv As TableView = DirectCast(tsgc.View, TableView)
        Try
            If tsgc.LanzaAntesEliminar(tsgc) = False Then
                ' Items are removed from Contexto starting from the last selected one, and a
                ' failure on one item is ignored. Then each selected handle's errors are cleared
                ' and its row deleted, all inside Begin/EndDataUpdate.
                If tsgc.SelectionMode = MultiSelectMode.MultipleRow Then
                    tv.CancelRowEdit()
                    tsgc.BeginDataUpdate()

                    ' Going from the last item to the first keeps the indices still to be visited
                    ' valid if removing an item shrinks SelectedItems.
                    For x = tsgc.SelectedItems.Count - 1 To 0 Step -1
                        Try
                            Contexto.EliminaObjeto(tsgc.SelectedItems(x))
                        Catch
                        End Try
                    Next x

                    For Each i As Integer In tsgc.GetSelectedRowHandles
                        ErroresValidacion.LimpiarErrores("TSGC-" + tsgc.PropiedadesTS.NumeroObjeto.ToString() + ":" + i.ToString() + ":")
                        Try
                            tv.DeleteRow(i)
                        Catch ex As Exception

                        End Try
                    Next i
                    tsgc.UnselectAll()
                    tsgc.EndDataUpdate()
                    If ErroresValidacion.Count > 0 Then ErroresValidacion.RellenaErrores()
                Else
                    ' With a single row, errors are cleared and the item removed from Contexto
                    ' before the focused row is deleted. A failure there is only written to Debug,
                    ' and DeleteRow still runs.
                    Try
                        ErroresValidacion.LimpiarErrores("TSGC-" + tsgc.PropiedadesTS.NumeroObjeto.ToString() + ":" + tv.FocusedRowHandle.ToString() + ":")
                        Contexto.EliminaObjeto(tsgc.CurrentItem)
                        tv.CancelRowEdit()
                    Catch ex As Exception
                        Debug.WriteLine(ex.Message)
                    End Try
                    tv.DeleteRow(tv.FocusedRowHandle)
                    If ErroresValidacion.Count > 0 Then ErroresValidacion.RellenaErrores()
                End If
                tsgc.RefreshData()
                tsgc.LanzaDespuesEliminar(tsgc)
            End If
        Catch ex As Exception
            ' Errors are logged, passed to DelegadoErrorNoControlado and shown in a message box,
            ' but not rethrown.
            Console.WriteLine(ex.Message)
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
