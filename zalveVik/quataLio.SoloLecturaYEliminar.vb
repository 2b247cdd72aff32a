' Part of an abstract WPF user control that checks editor values before actions run, toggles
' controls to read-only, zips a string and deletes records. LanzaEjecutaAccion and
' LanzaImprimirPlantilla push the focused editor's pending value into its binding and commit every
' grid in Lineas; they raise their event only when no grid reports a validation error. Eliminar
' raises AntesEliminar and checks ErroresValidacion. It then deletes either the rows selected in
' GridSeleccion or the current DataContext through Contexto, and saves. Messages returned in
' MensajesError are stored as errors with an "Almacenar-" id, and the critical-error check skips
' that prefix.
Imports renveVik
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.XtraEditors
Imports zalveVik.Window
Imports zalveVik.UserControl
Imports DevExpress.Xpf.Docking
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Text
Imports System.Windows.Controls

Partial Public MustInherit Class quataLio
    Inherits System.Windows.Controls.UserControl
#Region "Propiedades"

#End Region

#Region "Bloqueo"

#End Region
#Region "Arranque"
#End Region

#Region "Grids"

#End Region

#Region "Eliminación"

#End Region
#Region "Validaciones"

#Region "Registro único"
    ''' <summary>
    ''' Returns True unless the item is flagged Unico and the three-argument overload reports a
    ''' clash for a non-empty value. A clash also adds a critical error on the editor. A CheckEdit,
    ''' or any content type not listed, is never checked and counts as unique.
    ''' </summary>
    Private Function CompruebaUnico(c As tsLayoutItem, Optional valor As Object = Nothing) As Boolean
        Dim Continua As Boolean = False
        Dim esunico As Boolean
        Try
            'Si se define esta propiedad a True se debe comprobar que no exista ningún valor igual en la bbdd
            esunico = True
            If c.PropiedadesTS.Unico Then
                ' Select Case on a Type compares for exact equality, so an editor derived from one
                ' of these classes matches no case and is treated as unique.
                Select Case c.Content.GetType
                    Case GetType(CheckEdit)
                    Case GetType(ButtonEdit)
                        Dim aux As ButtonEdit = c.Content
                        ' A value passed by the caller takes priority over the editor's EditValue,
                        ' so a value can be checked before it reaches the editor. A null or
                        ' empty-string value skips the lookup and keeps esunico True.
                        If valor Is Nothing Then valor = aux.EditValue
                        If valor IsNot Nothing AndAlso valor.ToString <> "" Then
                            esunico = CompruebaUnico(c, Contexto, valor)
                        End If
                        If Not esunico Then
                            ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, aux, "Ya existe un registro con el valor " & valor, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                        End If
                    Case GetType(TextEdit)
                        Dim aux As TextEdit = c.Content
                        If valor Is Nothing Then valor = aux.EditValue
                        If valor IsNot Nothing AndAlso valor.ToString <> "" Then
                            esunico = CompruebaUnico(c, Contexto, valor)
                        End If
                        If Not esunico Then
                            ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, aux, "Ya existe un registro con el valor " & valor, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                        End If
                    Case GetType(DateEdit)
                        Dim aux As DateEdit = c.Content
                        If valor Is Nothing Then valor = aux.EditValue
                        If valor IsNot Nothing AndAlso valor.ToString <> "" Then
                            esunico = CompruebaUnico(c, Contexto, valor)
                        End If
                        If Not esunico Then
                            ' DirectCast requires valor to hold a Date here. Any other value
                            ' throws InvalidCastException, which the Catch below rethrows.
                            ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, aux, "Ya existe un registro con el valor " & DirectCast(valor, Date).ToShortDateString, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                        End If
                    Case GetType(ComboBoxEdit)
                        Dim aux As ComboBoxEdit = c.Content
                        If valor Is Nothing Then valor = aux.EditValue
                        If valor IsNot Nothing AndAlso valor.ToString <> "" Then
                            esunico = CompruebaUnico(c, Contexto, valor)
                        End If
                        If Not esunico Then
                            ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, aux, "Ya existe un registro con el valor " & valor.ToString, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                        End If
                    Case GetType(LookUpEdit)
                        Dim aux As LookUpEdit = c.Content
                        If valor Is Nothing Then valor = aux.EditValue
                        If valor IsNot Nothing AndAlso valor.ToString <> "" Then
                            esunico = CompruebaUnico(c, Contexto, valor)
                        End If
                        If Not esunico Then
                            ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, aux, "Ya existe un registro con el valor " & valor.ToString, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Rethrows with the same message and keeps the original exception as the inner
            ' exception, so callers still see the underlying error.
            Throw New Exception(ex.Message, ex)
        End Try
        Return esunico
    End Function
#End Region
#End Region

#Region "Binding"
    ''' <summary>
    ''' Builds a BindingList over the given collection, so bound grids can receive list-change
    ''' notifications.
    ''' </summary>
    Public Shared Function Obtienebl(Of T)(Coleccion As ICollection(Of T)) As BindingList(Of T)
        Return New BindingList(Of T)(Coleccion)
    End Function
#End Region

#Region "Eventos Activadores"

    Private Shared Sub bl_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs)
        If e.ListChangedType = ListChangedType.ItemAdded Then
        End If
    End Sub

    ''' <summary>
    ''' Validates and flushes the focused editor, commits pending edits in every grid in Lineas, and
    ''' raises EjecutarAccion only if no grid has a validation error.
    ''' </summary>
    Public Sub LanzaEjecutaAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer)
        Try
            Dim EditorActivo As BaseEdit = Nothing
            Try
                ' A failed lookup is ignored and leaves EditorActivo as Nothing, so the editor step is
                ' skipped.
                EditorActivo = LayoutHelper.FindParentObject(Of BaseEdit)(Keyboard.FocusedElement)
            Catch ex As Exception
            End Try
            ErroresValidacion.LimpiarErrores(True)
            'Aquí se lanza la validación de los objetos dependiendo del evento
            If EditorActivo IsNot Nothing Then
                Select Case EditorActivo.GetType()
                    Case GetType(TextEdit), GetType(PasswordBoxEdit), GetType(ButtonEdit), GetType(DateEdit), GetType(ComboBoxEdit), GetType(LookUpEdit)
                        Dim be As System.Windows.Data.BindingExpression = EditorActivo.GetBindingExpression(BaseEdit.EditValueProperty)
                        ' Both branches push a dirty binding to its source, so handlers of the
                        ' event see what the user typed even while focus is still in the editor.
                        ' Only the order relative to DoValidate changes.
                        If Configuracion.ComportamientoValidacion = DevExpress.Xpf.Editors.Validation.InvalidValueBehavior.AllowLeaveEditor Then
                            'Validamos para crear los errores en el objeto, pero no guardamos
                            EditorActivo.DoValidate()
                            If be IsNot Nothing AndAlso be.IsDirty Then
                                be.UpdateSource()
                            End If
                        Else
                            'Validamos y guardamos para no crear errores en el objeto
                            If be IsNot Nothing AndAlso be.IsDirty Then
                                be.UpdateSource()
                            End If
                            EditorActivo.DoValidate()
                        End If
                    Case GetType(CheckEdit)
                End Select
            End If

            Dim errores As Boolean = False

            ' The loop does not stop at the first error, so every grid commits its pending row
            ' edit before the decision is made.
            For Each gc As tsGridControl In Lineas
                gc.View.CommitEditing()
                If gc.View.HasValidationError Then
                    errores = True
                End If
            Next
            If Not errores Then
                ' Only grid errors block the event. Errors raised by DoValidate on the focused
                ' editor above do not stop it here.
                RaiseEvent EjecutarAccion(sender, e, idAccion)
            End If
        Catch ex As Exception
            ' Exceptions are passed to the delegate when one is set, and are always shown to the
            ' user as well.
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show("Error en LanzaEjecutaAccion " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors LanzaEjecutaAccion, including how an exception is passed to the delegate and
    ''' shown to the user.
    ''' </summary>
    Public Sub LanzaImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer, Previsualizar As Boolean)
        Try
            Dim EditorActivo As BaseEdit = Nothing
            Try
                EditorActivo = LayoutHelper.FindParentObject(Of BaseEdit)(Keyboard.FocusedElement)
            Catch ex As Exception
            End Try
            ErroresValidacion.LimpiarErrores(True)
            'Aquí se lanza la validación de los objetos dependiendo del evento
            If EditorActivo IsNot Nothing Then
                Select Case EditorActivo.GetType()
                    Case GetType(TextEdit), GetType(PasswordBoxEdit), GetType(ButtonEdit), GetType(DateEdit), GetType(ComboBoxEdit), GetType(LookUpEdit)
                        Dim be As System.Windows.Data.BindingExpression = EditorActivo.GetBindingExpression(BaseEdit.EditValueProperty)
                        If Configuracion.ComportamientoValidacion = DevExpress.Xpf.Editors.Validation.InvalidValueBehavior.AllowLeaveEditor Then
                            'Validamos para crear los errores en el objeto, pero no guardamos
                            EditorActivo.DoValidate()
                            If be IsNot Nothing AndAlso be.IsDirty Then
                                be.UpdateSource()
                            End If
                        Else
                            'Validamos y guardamos para no crear errores en el objeto
                            If be IsNot Nothing AndAlso be.IsDirty Then
                                be.UpdateSource()
                            End If
                            EditorActivo.DoValidate()
                        End If
                    Case GetType(CheckEdit)
                End Select
            End If

            Dim errores As Boolean = False

            For Each gc As tsGridControl In Lineas
                gc.View.CommitEditing()
                If gc.View.HasValidationError Then
                    errores = True
                End If
            Next
            If Not errores Then
                RaiseEvent ImprimirPlantilla(sender, e, idPlantilla, Previsualizar)
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            Debug.Write(ex.Message)
            DXMessageBox.Show("Error en LanzaImprimirPlantilla " & ex.Message, "Error")
        End Try
    End Sub

#Region "Impresiones"
#End Region
#End Region

    ''' <summary>
    ''' Returns the bytes of an in-memory zip file with one entry named NombreFicheroInterno that
    ''' holds Cadena as UTF-8. For example, ("abc", "a.txt") gives a zip whose a.txt holds 3 bytes.
    ''' A null Cadena makes GetBytes throw.
    ''' </summary>
    Public Shared Function ComprimirCadena(Cadena As String, NombreFicheroInterno As String) As Byte()
        Dim ms As New System.IO.MemoryStream
        ' The final True leaves ms open after the archive is disposed, so its bytes can still be
        ' read.
        Dim archive As New System.IO.Compression.ZipArchive(ms, System.IO.Compression.ZipArchiveMode.Create, True)
        Dim EntradaZip As System.IO.Compression.ZipArchiveEntry = archive.CreateEntry(NombreFicheroInterno)
        Dim stream As System.IO.Stream = EntradaZip.Open()
        Dim writer As New System.IO.BinaryWriter(stream)
        ' BinaryWriter.Write with a byte array writes the raw bytes with no length prefix, so the
        ' entry holds exactly the UTF-8 text.
        writer.Write(System.Text.Encoding.UTF8.GetBytes(Cadena))
        writer.Close()
        stream.Close()
        ' The zip's central directory is written on Dispose, so the archive must be disposed
        ' before ms is read or the returned bytes are not a complete zip.
        archive.Dispose()
        ms.Seek(0, IO.SeekOrigin.Begin)
        Return ms.ToArray
    End Function

#Region "Solo lectura"
    ''' <summary>
    ''' Método que estable una lista de controles en modo solo lectura
    ''' </summary>
    ''' <param name="ListaControles"></param>
    ''' <param name="SoloLectura"></param>
    ''' <remarks></remarks>
    Public Sub EstableceSoloLectura(ListaControles As List(Of tsLayoutItem), Optional SoloLectura As Boolean = True)
        Dim Control As Object
        ' Each item's Content goes to the object overload. An exception on one item is swallowed,
        ' so the rest of the list is still processed.
        For Each c In ListaControles
            Control = c.Content
            Try
                EstableceSoloLectura(Control, SoloLectura)
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Método que manda un control a modo sólo lectura y en el caso de Combos o Botones desactiva esa funcionalidad que puede ser enmascarar un cambio
    ''' </summary>
    ''' <param name="Control"></param>
    ''' <param name="SoloLectura"></param>
    ''' <remarks></remarks>
    Public Shared Sub EstableceSoloLectura(Control As Object, SoloLectura As Boolean)
        'Controles, combos y botones pueden enmascarar un cambio y llevarnos a equívoco
        If Control.GetType IsNot GetType(Border) Then
            ' Border content is skipped entirely. A tsGridControl uses its own read-only handling.
            ' Any other content goes through the late-bound branch.
            If Control.GetType Is GetType(tsGridControl) Then
                CType(Control, tsGridControl).EstableceSoloLectura(SoloLectura)
            Else
                ' Late-bound property set. Content without an isreadonly member throws here, which
                ' the list overload catches.
                Control.isreadonly = (SoloLectura)
                ' These checks also use exact types, so a subclass gets IsReadOnly set but keeps
                ' its buttons enabled.
                If Control.GetType Is GetType(ComboBoxEdit) Then
                    Dim btns As ComboBoxEdit = Control
                    For Each b As ButtonInfoBase In btns.Buttons
                        b.IsEnabled = Not SoloLectura
                    Next
                End If
                If Control.GetType Is GetType(ButtonEdit) Then
                    Dim btns As ButtonEdit = Control
                    For Each b As ButtonInfoBase In btns.Buttons
                        b.IsEnabled = Not SoloLectura
                    Next
                End If
                If Control.GetType Is GetType(DateEdit) Then
                    Dim de As DateEdit = Control
                    ' Hides the DateEdit's default drop-down button, so no date can be picked
                    ' while it is read-only.
                    de.AllowDefaultButton = Not SoloLectura
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets read-only on ControlesTS and on every grid in Lineas. Unless PermitirGuardar is True,
    ''' it also disables the save, save-and-search and delete buttons. It never sets anything back
    ''' to editable, and with PermitirGuardar True the buttons keep whatever state they had.
    ''' </summary>
    Public Sub EstableceSoloLectura(Optional PermitirGuardar As Boolean = False)
        EstableceSoloLectura(ControlesTS)
        For Each g In Lineas
            g.EstableceSoloLectura(True)
        Next
        If Not PermitirGuardar Then
            ContenedorAplicacion.btGuardar.IsEnabled = False
            ContenedorAplicacion.btGuardarYBuscar.IsEnabled = False
            ContenedorAplicacion.btEliminar.IsEnabled = False
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Each time the control is unloaded while BloqueoActivo is set, the lock delegate is called
    ''' with this control and True. Unloaded can fire more than once if the control is removed
    ''' again.
    ''' </summary>
    Private Sub quataLio_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If BloqueoActivo IsNot Nothing Then
            _DelegadoBloqueo(Me, True)
        End If
    End Sub

#Region "Eliminar"
    ''' <summary>
    ''' Runs in one of two modes. When GridSeleccion exists, it deletes the selected rows. Otherwise
    ''' it deletes the single record in DataContext, but only when Estado is Lecturaok. In both
    ''' modes the flags read after AntesEliminar can cancel the delete or skip the confirmation.
    ''' </summary>
    Public Async Sub Eliminar(sender As Object, e As ItemClickEventArgs)
        Try
            Dim MensajesError As Hashtable = Nothing
            Dim SaltarDatosConfirmacion As Boolean = False
            Dim CancelarEliminacion As Boolean
            ' CancelarEliminacion starts False, MensajesError Nothing and SaltarDatosConfirmacion
            ' False. All three are read after this event is raised.
            RaiseEvent AntesEliminar(sender, e, CancelarEliminacion, MensajesError, SaltarDatosConfirmacion)
            ' Any critical error blocks deletion, except those whose id starts with "almacenar-"
            ' in any case. Those are the errors added from MensajesError at the end of this method, so
            ' they do not stop a later delete.
            If ErroresValidacion.Errores.Count > 0 AndAlso ErroresValidacion.Errores.Where(Function(ev) ev.Tipo = DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical And Not ev.id.ToLower.StartsWith("almacenar-")).Count > 0 Then
                CancelarEliminacion = True
            End If
            ' When the delete is cancelled, control falls to the Else branch, whose own Not
            ' CancelarEliminacion test then does nothing.
            If Not CancelarEliminacion And GridSeleccion IsNot Nothing Then
                ' A null selection makes the ?. test Nothing, which AndAlso treats as False. The
                ' multi-row path also requires the select button to be checked.
                If GridSeleccion.ElementosSeleccionados?.Any AndAlso _ContenedorAplicacion.btSeleccionar.IsChecked Then
                    ' SaltarDatosConfirmacion skips the prompt and also skips the deletes and the
                    ' save. Only the refresh below runs.
                    If SaltarDatosConfirmacion OrElse DXMessageBox.Show("¿Está seguro de querer eliminar los registros seleccionados?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        ' Clears "Almacenar-" errors left by an earlier attempt. Any new ones are
                        ' added again at the end of the method.
                        ErroresValidacion.LimpiarErrores("Almacenar-")
                        Try
                            If Not SaltarDatosConfirmacion Then
                                For Each ObjetoSeleccionado In GridSeleccion.ElementosSeleccionados
                                    Contexto.EliminaObjeto(ObjetoSeleccionado)
                                Next
                                ' All deletions are queued before a single save. The selection is
                                ' cleared only after the save succeeds.
                                Contexto.GuardarCambios()
                                GridSeleccion.UnselectAll()
                            End If
                            RefrescaUC(False, False)
                        Catch ex As Exception
                            If DelegadoErrorNoControlado IsNot Nothing Then
                                DelegadoErrorNoControlado.Invoke(Me, ex)
                            End If
                        End Try
                    End If
                Else
                    DXMessageBox.Show("Primero seleccione los registros a eliminar", "Atención")
                End If
            Else
                If Not CancelarEliminacion AndAlso Estado = EstadosAplicacion.Lecturaok Then
                    If SaltarDatosConfirmacion OrElse DXMessageBox.Show("¿Está seguro de querer eliminar el registro?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        If Not SaltarDatosConfirmacion Then
                            Contexto.EliminaObjeto(DataContext)
                            Contexto.GuardarCambios()
                        End If
                        RaiseEvent DespuesEliminar(sender)
                        ' Refreshes the other open applications through the document group's
                        ' parent, when the group exists.
                        If GrupoDocumentos IsNot Nothing Then Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, docpanel.Tag, Tipo_ucControlBusqueda)
                        ' ValidarControles stays False while the record is reset below, and is set
                        ' back to True at the end of this branch.
                        ValidarControles = False
                        ' With permission to create records, the control moves to a new record.
                        ' Without it, the docking panel is closed.
                        If PermisosConcedidos.Nuevos Then
                            'Obtenemos el CodigoA
                            Dim CodigoA As String = ""
                            Try
                                If DataContext.entitykey IsNot Nothing Then
                                    ' Takes the first entity key value. Any failure leaves CodigoA
                                    ' empty, so the pending-new state is not set.
                                    CodigoA = DataContext.entitykey.entitykeyvalues(0).key
                                End If
                            Catch
                                'No dejamos el código
                            End Try
                            If CodigoA <> "" Then
                                ' This interim state is what Estado holds while
                                ' EstableceDCPrincipal runs. Its return value then replaces it on
                                ' the next line.
                                Estado = EstadosAplicacion.LecturaOkPendienteNuevos
                            End If
                            Estado = EstableceDCPrincipal(False, True, False)
                            EstableceTitulo()
                            EstableceFocoPrimerControl()
                        Else
                            'Si existe el panel lo cerramos
                            If docpanel IsNot Nothing AndAlso Comun.dm IsNot Nothing Then
                                ' Removes the document's panel from the dock manager, which closes
                                ' the view for the deleted record.
                                Comun.dm.DockController.RemovePanel(docpanel)
                            End If
                        End If
                        ValidarControles = True
                    End If
                End If
            End If
            ' Runs even when the delete was cancelled. Each entry becomes a critical error on
            ' ContenedorAplicacion; for example, key "Stock" gives id "Almacenar-Stock". The check
            ' at the top of this method ignores that prefix, so these errors do not block the next
            ' delete.
            If MensajesError IsNot Nothing Then
                For Each ph In MensajesError
                    ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-" & ph.Key, ContenedorAplicacion, ph.Value, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                Next
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            ' The stack trace is included in the message shown to the user, after the exception is
            ' passed to the delegate.
            DXMessageBox.Show(ex.Message & " " & ex.StackTrace, "Error")
        End Try
    End Sub

#End Region

#Region "PRIVADO"

#End Region


End Class
