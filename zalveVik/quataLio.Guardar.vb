' Saves the record being edited and drives grid context menus. Guardar runs a fixed sequence: it
' clears earlier save errors, commits the focused editor through ValidaControlObjetoActual and
' each line grid, then runs the required and unique checks and the AntesGuardar event, checks the
' lock version for concurrency, persists through Contexto and finally updates state, buttons and
' animations. Errors are collected in ErroresValidacion under keys prefixed "Almacenar-", and that
' prefix is cleared again at the start of the next save. The menu handlers read the grid from the
' ContextMenu's PlacementTarget, so they only work for menus placed on a tsGridControl.
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.DXSplashScreen
Imports DevExpress.Xpf.Spreadsheet
Imports renveVik
Imports renveVik.Extensiones

Partial Public MustInherit Class quataLio
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Runs as the grid's context menu opens and enables items by their Tag; items are accessed
    ''' late-bound, so only the Tag and IsEnabled members are assumed. With no current row, delete
    ''' is always disabled, while export still follows PermitirExportar, falling back to
    ''' PermisosDefecto.Exportar when it is Nothing.
    ''' </summary>
    Private Sub _tsgc_Opened(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim tsgc = DirectCast(CType(sender, System.Windows.Controls.ContextMenu).PlacementTarget, tsGridControl)

            Dim c = tsgc.CurrentItem

            If c Is Nothing Then
                For Each mi In CType(sender, System.Windows.Controls.ContextMenu).Items
                    Dim tag = mi.tag
                    If tag = "MI_ELIMINA" Then
                        mi.isenabled = False
                    ElseIf tag = "MI_EXPORTAR_EXCEL" OrElse tag = "MI_EXPORTAR" Then
                        If tsgc.PropiedadesTSGC.PermitirExportar IsNot Nothing Then
                            mi.isenabled = tsgc.PropiedadesTSGC.PermitirExportar.Value
                        Else
                            mi.isenabled = tsgc.PropiedadesTSGC.PermisosDefecto.Exportar
                        End If
                    End If
                Next
            Else
                For Each mi In CType(sender, System.Windows.Controls.ContextMenu).Items
                    Dim tag = mi.tag
                    If tag = "MI_ELIMINA" Then
                        ' Delete needs PermitirEliminar plus an edit mode that matches
                        ' Modificable. For example, with Modificable = ModificableEnNuevos and
                        ' Estado = Editando, both mode terms are False, so delete is disabled even
                        ' when PermitirEliminar is True. With Modificable = Modificable, the mode
                        ' is irrelevant. The And operators do not short-circuit, so every property
                        ' is read.
                        mi.isEnabled = (If(Estado = EstadosAplicacion.Consultando, tsgc.PropiedadesTSGC.PermitirEliminar, True) _
                                            And tsgc.PropiedadesTSGC.permitirEliminar _
                                            And ((tsgc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes And Estado = EstadosAplicacion.Editando) _
                                                        Or ((tsgc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos And Estado = EstadosAplicacion.Añadiendo) _
                                                                Or tsgc.PropiedadesTS.Modificable = TiposModificacion.Modificable)))
                    ElseIf tag = "MI_EXPORTAR_EXCEL" OrElse tag = "MI_EXPORTAR" Then
                        If tsgc.PropiedadesTSGC.PermitirExportar IsNot Nothing Then
                            mi.isenabled = tsgc.PropiedadesTSGC.PermitirExportar.Value
                        Else
                            mi.isenabled = tsgc.PropiedadesTSGC.PermisosDefecto.Exportar
                        End If
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Exports the grid to a spreadsheet chosen by the user and then opens the written file in its
    ''' shell-associated program. Any failure goes to DelegadoErrorNoControlado, if one is set, and
    ''' is shown in a message box.
    ''' </summary>
    Private Sub _ExportarExcel(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim mi As System.Windows.Controls.MenuItem
            Dim cm As System.Windows.Controls.ContextMenu
            Dim tsgc As tsGridControl

            mi = CType(sender, System.Windows.Controls.MenuItem)

            cm = CType(mi.Parent, System.Windows.Controls.ContextMenu)

            tsgc = CType(cm.PlacementTarget, tsGridControl)

            ' Only columns whose exact type is tsGridColumn are touched; subclasses of
            ' tsGridColumn fail the GetType comparison.
            For Each columna In tsgc.Columns
                If columna.GetType Is GetType(tsGridColumn) Then
                    If DirectCast(columna, tsGridColumn).Imprimible = False Then
                        columna.AllowPrinting = True
                    End If
                End If
            Next

            Dim tv = CType(tsgc.View, TableView)

            Dim soloseleccionados = False
            ' Exporting only the selected rows is offered only when the checkbox selector column
            ' is shown and at least one row is selected, and only if the user answers Yes.
            If tv.ShowCheckBoxSelectorColumn Then
                If tsgc.ElementosSeleccionados.Count > 0 Then
                    If DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea exportar solo los elementos seleccionados?", "Atención", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes Then
                        soloseleccionados = True
                    End If
                End If
            End If

            Dim sfd As New Microsoft.Win32.SaveFileDialog

            sfd.FileName = System.IO.Path.GetDirectoryName("Exportacion") + (tsgc.NombreTablaBase.NothingAVacio() + " Exportacion.xlsx").Trim
            ' A selection-only export is written by IEnumerableAExcel from the selected items, so
            ' only .xlsx is offered. A full export goes through the view's own exporters, which
            ' support three formats.
            If soloseleccionados Then
                sfd.Filter = "Fichero Excel (*.xlsx)|*.xlsx"
            Else
                sfd.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
            End If
            sfd.DefaultExt = ".xlsx"

            If sfd.ShowDialog Then

                If soloseleccionados Then
                    Utilidades.Varias.IEnumerableAExcel(tsgc.ElementosSeleccionados.AsEnumerable, sfd.FileName)
                Else
                    Dim ext = System.IO.Path.GetExtension(sfd.FileName).ToLower
                    ' The lower-cased extension chooses the exporter, so "DATA.XLSX" still maps to
                    ' ExportToXlsx. An extension not listed here writes nothing.
                    Select Case ext
                        Case ".xls"
                            tv.ExportToXls(sfd.FileName)
                        Case ".xlsx"
                            tv.ExportToXlsx(sfd.FileName)
                        Case ".csv"
                            tv.ExportToCsv(sfd.FileName)
                    End Select

                End If

                Process.Start(New ProcessStartInfo(sfd.FileName) With {.UseShellExecute = True})

            End If

        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If

            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

        End Try
    End Sub

    ''' <summary>
    ''' Exports the grid to PDF, HTML, text or CSV unless LanzaAntesExportar reports that it already
    ''' handled the export. Errors from the dialog or the export are only written to the console.
    ''' </summary>
    Private Sub _Exportar(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim mi As System.Windows.Controls.MenuItem
        Dim cm As System.Windows.Controls.ContextMenu
        Dim tsgc As tsGridControl

        mi = CType(sender, System.Windows.Controls.MenuItem)

        cm = CType(mi.Parent, System.Windows.Controls.ContextMenu)

        tsgc = CType(cm.PlacementTarget, tsGridControl)

        For Each columna In tsgc.Columns
            If columna.GetType Is GetType(tsGridColumn) Then
                If DirectCast(columna, tsGridColumn).Imprimible = False Then
                    columna.AllowPrinting = False
                End If
            End If
        Next

        ' A True result from LanzaAntesExportar skips the built-in dialog and export entirely.
        Dim lanzado = tsgc.LanzaAntesExportar(tsgc)

        If Not lanzado Then

            Dim tv = CType(tsgc.View, TableView)
            Try
                ' The filter order defines the dialog's file types, and the chosen file's
                ' extension later selects the matching Export call.
                Dim sfd As New Microsoft.Win32.SaveFileDialog With {.Filter = "PDF (*.pdf)|*.pdf|Página web (*.html)|*.html|Texto (*.txt)|*.txt|CSV (*.csv)|*.csv",
                    .FileName = (tsgc.NombreTablaBase & " Exportacion").Trim}
                If sfd.ShowDialog Then
                    Select Case System.IO.Path.GetExtension(sfd.FileName).ToLower
                        Case ".pdf"
                            tv.ExportToPdf(sfd.FileName)
                        Case ".html"
                            tv.ExportToHtml(sfd.FileName)
                        Case ".txt"
                            tv.ExportToText(sfd.FileName)
                        Case ".csv"
                            tv.ExportToCsv(sfd.FileName)
                    End Select
                    Process.Start(New ProcessStartInfo(sfd.FileName) With {.UseShellExecute = True})
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Commits the pending value of the editor that contains ObjetoActual, so that later checks see
    ''' what the user typed. Guardar calls it before its own checks.
    ''' </summary>
    Public Sub ValidaControlObjetoActual()

        Dim b = ObjetoActual

        Dim edit As DevExpress.Xpf.Editors.BaseEdit = Nothing

        Try
            ' Any exception while walking up the visual tree is treated the same as finding no
            ' editor, and the method simply returns.
            edit = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.BaseEdit)(b)
        Catch ex As Exception

        End Try

        If edit Is Nothing Then Return

        Dim tipo = edit.GetType

        ' Matching uses exact types, so a subclass of any listed editor is skipped. CheckEdit has
        ' an empty branch and is never committed here.
        If tipo = GetType(DevExpress.Xpf.Editors.TextEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.PasswordBoxEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.ButtonEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.DateEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) OrElse tipo = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
            Dim bid = TryCast(edit.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty), System.Windows.Data.BindingExpression)

            ' Under WaitForValidValue the editor is validated before a dirty binding is pushed to
            ' its source. Under every other behaviour the value is pushed first and validated
            ' afterwards.
            Select Case Configuracion.ComportamientoValidacion
                Case DevExpress.Xpf.Editors.Validation.InvalidValueBehavior.WaitForValidValue
                    edit.DoValidate()
                    If bid IsNot Nothing Then
                        If bid.IsDirty Then
                            bid.UpdateSource()
                        End If
                    End If

                Case Else
                    If bid IsNot Nothing Then
                        If bid.IsDirty Then
                            bid.UpdateSource()
                        End If
                    End If
                    edit.DoValidate()

            End Select

        ElseIf tipo = GetType(DevExpress.Xpf.Editors.CheckEdit) Then

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the save was cancelled or failed, and False when it succeeded.
    ''' OpcionGuardado = 1 keeps the state and animation logic from running after a successful save,
    ''' and OcultarStoryBoard suppresses the result animations.
    ''' </summary>
    Public Function Guardar(sender As Object, e As ItemClickEventArgs, Optional OcultarStoryBoard As Boolean = False, Optional FuerzaCambioEstado As Boolean = True, Optional OpcionGuardado As Integer = 0) As Boolean
        Dim CancelarGuardar = False
        Try
            Dim Errores As Collections.Hashtable = Nothing

            ' Removes the "Almacenar-" errors left by a previous attempt, so they don't block this
            ' attempt through the Critical check below.
            ErroresValidacion.LimpiarErrores("Almacenar-")

            ValidaControlObjetoActual()

            If Not CancelarGuardar Then

                ' Each line grid's open cell edit is committed first, and any grid left with a
                ' validation error cancels the save before the field checks run.
                For Each ltsgc In Lineas
                    ltsgc.View.CommitEditing()
                    If ltsgc.View.HasValidationError Then
                        CancelarGuardar = True
                    End If
                Next

            End If

            If Not CancelarGuardar Then

                ' When CompruebaObligatoriosOUnicos reports a missing or duplicate value, the save
                ' is cancelled without raising AntesGuardar.
                If CompruebaObligatoriosOUnicos() Then

                    ' Si se quiere cancelar el guardado desde el manejador del evento, el manejador tiene que poder aportar errores.

                    RaiseEvent AntesGuardar(sender, e, CancelarGuardar, Errores, OpcionGuardado)

                    ' Any Critical entry in ErroresValidacion, including ones added by an
                    ' AntesGuardar handler, cancels the save.
                    If ErroresValidacion.Count > 0 Then
                        Dim er = (From m In ErroresValidacion.Errores Where m.Tipo = DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical).Count

                        If er > 0 Then
                            CancelarGuardar = True
                        End If
                    End If

                    If Not CancelarGuardar Then
                        If BloqueoActivo IsNot Nothing Then
                            Dim vanterior = BloqueoActivo.Version

                            ' The lock delegate is asked for the current lock, and a Version
                            ' greater than the stored one means the record changed elsewhere. For
                            ' example, a stored version of 3 against a current version of 4
                            ' cancels the save.
                            CancelarGuardar = _DelegadoBloqueo.Invoke(Me, True).Version > vanterior
                            If CancelarGuardar Then
                                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                                End If
                                ' When PermitirGuardarConCambios is set, answering Yes clears the
                                ' cancellation and the save goes ahead over the other session's
                                ' changes. Otherwise a "Concurrencia" error is queued and is
                                ' reported further down.
                                If BloqueoActivo.PermitirGuardarConCambios Then
                                    Dim resultado = DevExpress.Xpf.Core.DXMessageBox.Show("El registro ha sido cambiado en otra sesión. ¿Desea continuar?", "Atención", System.Windows.MessageBoxButton.YesNo)
                                    If resultado = System.Windows.MessageBoxResult.Yes Then
                                        CancelarGuardar = False
                                    Else
                                        Errores = New Hashtable
                                        Errores.Add("Concurrencia", "Registro cambiado en otra sesión.")
                                    End If
                                Else
                                    Errores = New Hashtable
                                    Errores.Add("Concurrencia", "Registro cambiado en otra sesión. Refresque y vuelva a realizar los cambios.")
                                End If

                            End If
                        End If
                    End If

                    If Not CancelarGuardar Then

                        ' A new object is attached to the context only while adding, so that
                        ' GuardarCambios inserts it along with the other changes.
                        If Estado = EstadosAplicacion.Añadiendo Then Contexto.AñadeObjeto(Me.DataContext)

                        Try
                            Contexto.GuardarCambios()
                        Catch ex As Exception
                            RaiseEvent ErrorGuardando(sender, ex, OpcionGuardado)
                            ' ErrorGuardando is raised before the exception is rethrown, and the
                            ' outer Catch then records the error and marks the save as cancelled.
                            Throw New Exception(ex.Message, ex)

                        End Try

                        ' The lock is fetched again after saving, so the next save compares
                        ' against the version this save produced.
                        If _DelegadoBloqueo IsNot Nothing Then
                            BloqueoActivo = _DelegadoBloqueo.Invoke(Me, True)
                        End If

                        RaiseEvent DespuesGuardar(sender, e, OpcionGuardado)

                        If FuerzaCambioEstado And OpcionGuardado <> 1 Then

                            If Not OcultarStoryBoard Then _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() _ContenedorAplicacion.IniciaAnimacion("Datos Guardadados", System.Windows.Media.Colors.Black)), System.Windows.Threading.DispatcherPriority.Normal)
                            If ModoSuperUsuario Then _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() ContenedorAplicacion.IniciaAnimacionBlink("Modo Super Usuario", System.Windows.Media.Colors.Red)), System.Windows.Threading.DispatcherPriority.Normal)

                            ' A successful save of a new record moves the state to Editando and
                            ' fetches the lock again with False. An existing record goes through
                            ' CambiarEstado, and only a True result raises EstadoCambiado and
                            ' rechecks the lock.
                            If Estado = EstadosAplicacion.Añadiendo Then
                                Estado = EstadosAplicacion.Editando
                                If _DelegadoBloqueo IsNot Nothing Then
                                    BloqueoActivo = _DelegadoBloqueo.Invoke(Me, False)
                                End If
                            Else
                                If CambiarEstado(Estado, EstadosAplicacion.Editando, True) Then
                                    RaiseEvent EstadoCambiado(Estado, EstadosAplicacion.Editando)
                                    Me.CompruebaBloqueo()
                                End If
                            End If

                        End If

                        If GrupoDocumentos IsNot Nothing Then

                            ' docpanel.Tag still holds its earlier value at this point, because it
                            ' is set to idRegistroAplicacionActual only after this refresh.
                            Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, CStr(docpanel.Tag), Tipo_ucControlBusqueda)

                        End If

                    Else

                        ' Errors queued earlier, such as the concurrency message, are added to
                        ' ErroresValidacion as Critical errors keyed "Almacenar-" plus their key.
                        ' For example, the key "Concurrencia" becomes "Almacenar-Concurrencia".
                        If Errores IsNot Nothing Then

                            Dim de = Errores.GetEnumerator

                            While de.MoveNext

                                Dim dict = DirectCast(de.Current, System.Collections.DictionaryEntry)

                                ErroresValidacion.AgregaError(New ErrorValidacion(CStr("Almacenar-" & dict.Key), _ContenedorAplicacion, dict.Value, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)

                            End While

                        End If

                    End If
                Else
                    CancelarGuardar = True
                End If


            End If

            Me.EstableceTitulo()

            If docpanel IsNot Nothing Then
                docpanel.Tag = idRegistroAplicacionActual
            End If

        Catch ex As Exception

            ' Every failure in the save path ends here. The messages of the whole InnerException
            ' chain are joined with " -- " into a single Critical "Almacenar-Excepcion" error.
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If

            CancelarGuardar = True
            Dim mensajeerror = ex.Message

            Dim ExcepcionInterna = ex.InnerException
            While ExcepcionInterna IsNot Nothing
                mensajeerror &= " -- " & ExcepcionInterna.Message
                ExcepcionInterna = ExcepcionInterna.InnerException
            End While

            ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-" & "Excepcion", _ContenedorAplicacion, mensajeerror, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)

        Finally
            ' After a successful save, the save buttons follow the permission for the current
            ' state. After a cancelled save, they are re-enabled unconditionally so the user can
            ' retry, and DespuesCancelarGuardar is raised.
            If CancelarGuardar = False Then
                Select Case Estado
                    Case EstadosAplicacion.Editando

                        _ContenedorAplicacion.btGuardar.IsEnabled = PermisosConcedidos.Modificar
                        _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = PermisosConcedidos.Modificar

                    Case EstadosAplicacion.Añadiendo

                        _ContenedorAplicacion.btGuardar.IsEnabled = PermisosConcedidos.Nuevos
                        _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = PermisosConcedidos.Nuevos

                End Select
            Else
                _ContenedorAplicacion.btGuardar.IsEnabled = True
                _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = True
                RaiseEvent DespuesCancelarGuardar(sender, e, OpcionGuardado)
            End If
        End Try
        ' The failure animation shows only when the save was cancelled and at least one error is
        ' listed, unless OcultarStoryBoard is set.
        If CancelarGuardar And (Me.ErroresValidacion.Errores.Count > 0) And Not OcultarStoryBoard Then
            _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() _ContenedorAplicacion.IniciaAnimacion("Datos no guardadados. Revise los mensajes.", System.Windows.Media.Colors.Red)), System.Windows.Threading.DispatcherPriority.Normal)
            If ModoSuperUsuario Then
                If ModoSuperUsuario Then _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() ContenedorAplicacion.IniciaAnimacionBlink("Modo Super Usuario", System.Windows.Media.Colors.Red)), System.Windows.Threading.DispatcherPriority.Normal)
            End If
        End If

        Return CancelarGuardar

    End Function

    ''' <summary>
    ''' Evaluates every control marked Unico or Obligatorio. Results are combined with And, which
    ''' does not short-circuit, so each failing control adds its own error instead of the loop
    ''' stopping at the first one.
    ''' </summary>
    Private Function CompruebaObligatoriosOUnicos() As Boolean
        Dim Obligatorios As Boolean
        Try
            Obligatorios = True
            For Each c In ControlesTS.Where(Function(x) (x.PropiedadesTS.Unico OrElse x.PropiedadesTS.Obligatorio)).ToList
                Obligatorios = Obligatorios And CompruebaObligatorio(c, Nothing)
                Obligatorios = Obligatorios And CompruebaUnico(c, Nothing)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
        Return Obligatorios
    End Function

    ''' <summary>
    ''' Returns False and adds a Critical error keyed by NumeroObjeto when a required editor is
    ''' empty. A non-Nothing valor is checked in place of the editor's EditValue. Dispatch uses
    ''' exact editor types, so CheckEdit and unlisted types always pass.
    ''' </summary>
    Private Function CompruebaObligatorio(c As tsLayoutItem, Optional ByVal valor As Object = Nothing) As Boolean
        Dim obligatorios As Boolean
        Try
            obligatorios = True
            If c.PropiedadesTS.Obligatorio Then
                Dim tipo = c.Content.GetType

                If tipo = GetType(DevExpress.Xpf.Editors.CheckEdit) Then

                ElseIf tipo = GetType(DevExpress.Xpf.Editors.ButtonEdit) Then

                    Dim tc = DirectCast(c.Content, DevExpress.Xpf.Editors.ButtonEdit)

                    If valor Is Nothing Then
                        valor = tc.EditValue
                    End If

                    If valor Is Nothing OrElse valor.ToString = "" Then
                        obligatorios = False
                        ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), tc, "El campo " & c.Label.ToString & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf tipo = GetType(DevExpress.Xpf.Editors.TextEdit) Then

                    Dim tc = DirectCast(c.Content, DevExpress.Xpf.Editors.TextEdit)

                    If valor Is Nothing Then
                        valor = tc.EditValue
                    End If

                    If valor Is Nothing OrElse valor.ToString = "" Then
                        obligatorios = False
                        ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), tc, "El campo " & c.Label.ToString & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf tipo = GetType(DevExpress.Xpf.Editors.DateEdit) Then

                    Dim tc = DirectCast(c.Content, DevExpress.Xpf.Editors.DateEdit)

                    If valor Is Nothing Then
                        valor = tc.EditValue
                    End If

                    ' For DateEdit only Nothing counts as empty, whereas the other editors also
                    ' reject a value whose ToString is "".
                    If valor Is Nothing Then
                        obligatorios = False
                        ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), tc, "El campo " & c.Label.ToString & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf tipo = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) Then

                    Dim tc = DirectCast(c.Content, DevExpress.Xpf.Editors.ComboBoxEdit)

                    If valor Is Nothing Then
                        valor = tc.EditValue
                    End If

                    If valor Is Nothing OrElse valor.ToString = "" Then
                        obligatorios = False
                        ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), tc, "El campo " & c.Label.ToString & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf tipo = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then

                    Dim tc = DirectCast(c.Content, DevExpress.Xpf.Grid.LookUp.LookUpEdit)

                    If valor Is Nothing Then
                        valor = tc.EditValue
                    End If

                    If valor Is Nothing OrElse valor.ToString = "" Then
                        obligatorios = False
                        ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), tc, "El campo " & c.Label.ToString & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If

                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
        Return obligatorios

    End Function

    ''' <summary>
    ''' Delegates the uniqueness test to the given context, passing the current state, the field
    ''' name, the value, the base table and DataContext, and returns that context's answer
    ''' unchanged.
    ''' </summary>
    Public Function CompruebaUnico(c As tsLayoutItem, Contexto As renveVik.ItsContexto, valor As Object) As Boolean

        Return Contexto.CompruebaUnico(Estado, c.PropiedadesTS.NombreCampo, valor, NombreTablaBase, DataContext)

    End Function

End Class
