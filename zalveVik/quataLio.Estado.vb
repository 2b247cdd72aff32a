' Manages the application state of a record-editing user control and the locks, toolbar, read-only
' settings and data contexts that depend on it. Setting Estado first runs CambiarEstado, which
' reconfigures the container's status text, buttons, layout items and grid lines; only then is
' _Estado stored, EstadoCambiado raised, a lock taken through _DelegadoBloqueo and
' CompruebaBloqueo run. RefrescaUC reloads the main or secondary data contexts according to the
' current state, using DCPrincipal, which reports errors and rethrows them. The remaining members
' open a new search control in a tab, record grid row validation errors, show or hide the print
' and action bars, forward function-key events and refresh other open applications from
' docpanel.Tag.
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Pdf.Native
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports zalveVik.Comun

Partial Public MustInherit Class quataLio
    Inherits UserControl

    Public Event ImprimirPlantilla As ImprimirPlantillaEventHandler
    ''' <summary>
    ''' LanzaTeclaFuncionPulsada lets other code raise this event, since an event can only be raised
    ''' from inside its own class.
    ''' </summary>
    Public Event TeclaFuncionPulsada As TeclaFuncionPulsadaEventHandler
    Public Event BotonNuevoPulsado As BotonNuevoPulsadoEventHandler

    Friend Property DelegadoAyuda As Ayuda
    Friend Property DelegadoDiseño As Diseño
    ''' <summary>
    ''' Lock returned by _DelegadoBloqueo when the control enters EN_MODIFICACION; while it is
    ''' Nothing, CompruebaBloqueo does nothing.
    ''' </summary>
    Public Property BloqueoActivo As tsBloqueo

    Public Property Estado() As renveVik.EstadosAplicacion
        Get
            Return _Estado
        End Get
        Set(value As renveVik.EstadosAplicacion)

            Dim EstadoAnterior As renveVik.EstadosAplicacion = _Estado

            ' When a lock is held and the control leaves EN_MODIFICACION for any state but
            ' EN_AÑADIR, the lock delegate is called with True before the change. This also runs
            ' when EN_MODIFICACION is set again, even though CambiarEstado then returns False and
            ' nothing below it runs.
            If EstadoAnterior = renveVik.EstadosAplicacion.EN_MODIFICACION And Not value = renveVik.EstadosAplicacion.EN_AÑADIR Then
                If Not BloqueoActivo Is Nothing Then
                    _DelegadoBloqueo.Invoke(Me, True)
                End If
            End If

            ' CambiarEstado returns False for an unchanged state, in design mode or after an
            ' exception; in those cases _Estado keeps its old value and no event is raised.
            If Me.CambiarEstado(EstadoAnterior, value) Then

                _Estado = value
                ' _Estado is stored before the event is raised, so handlers that read Estado see
                ' the new value.
                RaiseEvent EstadoCambiado(EstadoAnterior, _Estado)

                ' A new lock is requested with False only after handlers have run, and
                ' CompruebaBloqueo below then checks it.
                If value = renveVik.EstadosAplicacion.EN_MODIFICACION And Not _DelegadoBloqueo Is Nothing Then BloqueoActivo = _DelegadoBloqueo.Invoke(Me, False)

                CompruebaBloqueo()

                ' The tag keeps the current record id, which RefrescaAplicaciones later passes to
                ' Comun.RefrescaAplicaciones.
                If Not docpanel Is Nothing Then docpanel.Tag = idRegistroAplicacionActual

            End If

        End Set
    End Property

    ''' <summary>
    ''' Warns only when every condition holds: a lock is held, other locks exist, the lock type is
    ''' not SIN_BLOQUEO and Guardar is enabled. CON_AVISOS only warns; any other type also calls
    ''' EstableceSoloLectura(False) before the message.
    ''' </summary>
    Private Sub CompruebaBloqueo()

        If Not BloqueoActivo Is Nothing Then
            If BloqueoActivo.ExistenOtrosBloqueos() Then
                If Not BloqueoActivo.Tipobloqueo = tsBloqueo.TipoBloqueoEnum.SIN_BLOQUEO Then
                    If ContenedorAplicacion.btGuardar.IsEnabled Then
                        ' The splash screen is closed before the modal message box is shown.
                        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                        If BloqueoActivo.Tipobloqueo = tsBloqueo.TipoBloqueoEnum.CON_AVISOS Then
                            DXMessageBox.Show("El registro está abierto otros usuarios, por lo que si almacena, puede darse problemas de concurrencia.", "Atención")
                        Else
                            EstableceSoloLectura(False)
                            DXMessageBox.Show("El registro está abierto por otros usuarios, por lo que no podrá modificarlo.", "Atención")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True after reconfiguring the container whenever the state differs or FuerzaCambio is
    ''' set. States outside the three handled cases also return True but leave the toolbar
    ''' untouched; for example, Inicio to Inactivo changes nothing on screen.
    ''' </summary>
    Public Function CambiarEstado(EstadoAnterior As renveVik.EstadosAplicacion, EstadoNuevo As renveVik.EstadosAplicacion, Optional FuerzaCambio As Boolean = False) As Boolean

        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            Try
                ' Refreshes that keep the same state must pass FuerzaCambio, as RefrescaUC does;
                ' otherwise the result is False.
                If (Not (EstadoAnterior = EstadoNuevo)) Or FuerzaCambio Then

                    CambiarEstado = True

                    With _ContenedorAplicacion

                        Select Case EstadoNuevo
                            Case renveVik.EstadosAplicacion.EN_MODIFICACION, renveVik.EstadosAplicacion.EN_EDICION

                                If EstadoNuevo = renveVik.EstadosAplicacion.EN_MODIFICACION Then
                                    .siEstado.Content = "Operación Actual: Modificando " & Me.DescripcionRegistro
                                Else
                                    .siEstado.Content = "Operación Actual: Mostrando " & Me.DescripcionRegistro
                                End If

                                ' This value is overwritten four lines below, so the Nuevos
                                ' permission or super-user mode decides the button's final state.
                                .btNuevo.IsEnabled = False
                                .btGuardar.IsEnabled = PermisosConcedidos.Modificar OrElse ModoSuperUsuario
                                .btGuardarYBuscar.IsEnabled = PermisosConcedidos.Modificar OrElse ModoSuperUsuario
                                .btEliminar.IsEnabled = PermisosConcedidos.Eliminar OrElse ModoSuperUsuario
                                .btNuevo.IsEnabled = PermisosConcedidos.Nuevos OrElse ModoSuperUsuario
                                .btActualizar.IsEnabled = True

                                Dim Control As Object
                                For Each tsc As tsLayoutItem In Me.ControlesTS
                                    Control = tsc.Content
                                    Try
                                        ' Layout items become read-only when NoModificable or
                                        ' ModificableEnNuevos, whatever ModoSuperUsuario is. An
                                        ' exception on one item is swallowed so the remaining
                                        ' items are still processed.
                                        Me.EstableceSoloLectura(Control, tsc.PropiedadesTS.Modificable = TiposModificacion.NoModificable OrElse tsc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos)
                                    Catch ex As Exception

                                    End Try

                                Next

                                For Each tsgcbd As tsGridControl In Me.Lineas

                                    ' A grid is locked unless the user is in super-user mode or it
                                    ' is Modificable or ModificableEnExistentes. For example, a
                                    ' ModificableEnNuevos grid for a non-super user gives Bloquea
                                    ' True: the grid becomes read-only and its delete item is
                                    ' disabled.
                                    Dim Bloquea As Boolean = Not ModoSuperUsuario AndAlso Not tsgcbd.PropiedadesTS.Modificable = TiposModificacion.Modificable AndAlso Not tsgcbd.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes
                                    If Bloquea Then
                                        tsgcbd.EstableceSoloLectura(True)
                                    Else
                                        tsgcbd.ReEstableceValoresDefectoSoloLectura()
                                    End If

                                    If Not tsgcbd.ContextMenu Is Nothing Then
                                        ' Looks for the context-menu item tagged "MI_ELIMINA"; if
                                        ' one exists, its enabled state follows the grid's lock.
                                        Dim Lista = tsgcbd.ContextMenu.Items.Cast(Of Object).Select(Function(m) DirectCast(m, MenuItem)).Where(Function(m) m.Tag = "MI_ELIMINA")
                                        If Lista.Count > 0 Then
                                            Dim MI_ElminaLinea As MenuItem = Lista.First
                                            MI_ElminaLinea.IsEnabled = Not Bloquea
                                        End If
                                    End If

                                Next


                            Case renveVik.EstadosAplicacion.EN_AÑADIR

                                .siEstado.Content = "Operacion Actual: Añadiendo " & Me.DescripcionRegistro

                                ' In EN_AÑADIR, Nuevo depends on the Nuevos permission alone,
                                ' Guardar is always enabled and Eliminar is always disabled.
                                .btNuevo.IsEnabled = PermisosConcedidos.Nuevos
                                .btGuardar.IsEnabled = True
                                .btGuardarYBuscar.IsEnabled = True
                                .btEliminar.IsEnabled = False
                                .btActualizar.IsEnabled = True

                                For Each tsc As tsLayoutItem In Me.ControlesTS
                                    Try
                                        Dim Control As Object = tsc.Content
                                        ' Here super-user mode overrides the rule: otherwise,
                                        ' NoModificable and ModificableEnExistentes items become
                                        ' read-only.
                                        Me.EstableceSoloLectura(Control, Not ModoSuperUsuario AndAlso (tsc.PropiedadesTS.Modificable = TiposModificacion.NoModificable OrElse tsc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes))

                                    Catch ex As Exception

                                    End Try
                                Next

                                For Each tsgcbd As tsGridControl In Me.Lineas

                                    ' In EN_AÑADIR, grids are locked unless they are Modificable
                                    ' or ModificableEnNuevos or the user is in super-user mode.
                                    Dim Bloquea As Boolean = Not ModoSuperUsuario AndAlso Not tsgcbd.PropiedadesTS.Modificable = TiposModificacion.Modificable AndAlso Not tsgcbd.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos
                                    If Bloquea Then
                                        tsgcbd.EstableceSoloLectura(True)
                                    Else
                                        tsgcbd.ReEstableceValoresDefectoSoloLectura()
                                    End If

                                    If Not tsgcbd.ContextMenu Is Nothing Then
                                        Dim Lista = tsgcbd.ContextMenu.Items.Cast(Of Object).Select(Function(m) DirectCast(m, MenuItem)).Where(Function(m) m.Tag = "MI_ELIMINA")
                                        If Lista.Count > 0 Then
                                            Dim MI_ElminaLinea As MenuItem = Lista.First
                                            MI_ElminaLinea.IsEnabled = Not Bloquea
                                        End If
                                    End If


                                Next

                        End Select

                    End With

                    CambiarEstado = True

                Else

                    CambiarEstado = False

                End If

            Catch ex As Exception
                ' The error is shown and False is returned, so the Estado setter keeps the
                ' previous state.
                MsgBox(ex.Message, vbApplicationModal, "en cambiarestado")
                CambiarEstado = False
            End Try
        Else

            CambiarEstado = False

        End If

    End Function

    ''' <summary>
    ''' In EN_AÑADIR only the secondary contexts are reloaded. In EN_EDICION, and in the list
    ''' states Inicio and Inactivo, only the main one is reloaded.
    ''' </summary>
    Public Sub RefrescaUC(Optional ForzarCambioEstado As Boolean = False, Optional Background As Boolean = False)

        Try
            Select Case Me.Estado
                Case renveVik.EstadosAplicacion.EN_MODIFICACION

                    ' A new context from ObtieneBD replaces the old one before the main data
                    ' context is reloaded with Refrescar set.
                    Contexto = ObtieneBD()
                    DCPrincipal(Background, False, True)
                    ' When forced or a lock is held, the same state is reapplied with FuerzaCambio
                    ' so the toolbar and read-only settings are rebuilt. A new lock is then
                    ' requested and checked.
                    If ForzarCambioEstado OrElse Not Me.BloqueoActivo Is Nothing Then
                        CambiarEstado(renveVik.EstadosAplicacion.EN_MODIFICACION, renveVik.EstadosAplicacion.EN_MODIFICACION, True)

                        If _DelegadoBloqueo IsNot Nothing Then Me.BloqueoActivo = _DelegadoBloqueo.Invoke(Me, False)
                        CompruebaBloqueo()
                        If ForzarCambioEstado Then
                            ' EstadoCambiado is raised with identical old and new states only when
                            ' the caller forces it.
                            RaiseEvent EstadoCambiado(renveVik.EstadosAplicacion.EN_MODIFICACION, renveVik.EstadosAplicacion.EN_MODIFICACION)
                        End If
                    End If
                    Me.EstableceDataContextSecundarios(Background)

                Case renveVik.EstadosAplicacion.EN_AÑADIR
                    Me.EstableceDataContextSecundarios(Background)

                Case renveVik.EstadosAplicacion.EN_EDICION, renveVik.EstadosAplicacion.Inicio, renveVik.EstadosAplicacion.Inactivo
                    Contexto = ObtieneBD()
                    DCPrincipal(Background, False, True)

            End Select
        Catch ex As Exception
            If Not Me.DelegadoErrorNoControlado Is Nothing Then
                Me.DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' The refresh request flag is cleared in Finally, so it is reset even after an error.
            Me.RefrescoSolicitado = False
        End Try
    End Sub

    ''' <summary>
    ''' Errors are reported to DelegadoErrorNoControlado and rethrown wrapped with the same message.
    ''' When called from RefrescaUC, its Catch then calls the delegate a second time, for the
    ''' wrapper.
    ''' </summary>
    Friend Function DCPrincipal(Optional BackGround As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion

        Try
            Return EstableceDCPrincipal(BackGround, FuerzaNuevo, Refrescar)
        Catch ex As Exception
            If Not Me.DelegadoErrorNoControlado Is Nothing Then
                Me.DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            Throw New Exception(ex.Message, ex)
        End Try

    End Function

    Public ReadOnly Property ContenedorAplicacion() As Frm
        Get
            Return _ContenedorAplicacion
        End Get
    End Property

    Public Property ModoSuperUsuario As Boolean

    ''' <summary>
    ''' Error keys take the form "TSGC-&lt;NumeroObjeto&gt;:&lt;RowHandle&gt;:&lt;key&gt;"; for
    ''' example, object 3, row 5 and key "Precio" give "TSGC-3:5:Precio". The row's prefix is
    ''' cleared first, one error is added per hashtable entry, and the row error text joins all
    ''' messages with line breaks; an empty hashtable leaves an empty text.
    ''' </summary>
    Public Sub AgregaErroresTSGC(tsgc As tsGridControl, MensajesError As Hashtable, e As GridRowValidationEventArgs)

        With ErroresValidacion

            .LimpiarErrores("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString)

            Dim ds As String = ""
            For Each m In MensajesError

                .AgregaError(New ErrorValidacion("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":" & m.Key, tsgc, m.Value, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), e)
                ds = ds & m.Value & vbCrLf
            Next

            e.SetError(ds)
        End With

    End Sub

    Friend Sub LanzaBuscarNuevoRegistro(CerrarPanel As Boolean)

        ' Tipo_ucControlBusqueda must be a quataLio type that has a parameterless
        ' constructor. Otherwise CreateInstance or the implicit conversion throws.
        Dim ucBusqueda As quataLio = Activator.CreateInstance(Tipo_ucControlBusqueda)
        ' The new control opens in the same document group and receives the same delegates and
        ' OtrosParametros.
        ucBusqueda.AbreAplicacionEnPestaña(GrupoDocumentos, DelegadoAyuda, DelegadoDiseño, DelegadoErrorNoControlado, OtrosParametros, Nothing)

        If CerrarPanel Then
            ' The current panel is removed only after the new search tab has been opened.
            Comun.dm.DockController.RemovePanel(docpanel)
        End If

    End Sub

    Friend Sub LanzaGuardarYBuscarNuevoRegistro()

        ' Opens the same search control as LanzaBuscarNuevoRegistro but never closes the current
        ' panel.
        Dim ucBusqueda As quataLio = Activator.CreateInstance(Tipo_ucControlBusqueda)
        ucBusqueda.AbreAplicacionEnPestaña(GrupoDocumentos, DelegadoAyuda, DelegadoDiseño, DelegadoErrorNoControlado, OtrosParametros, Nothing)

    End Sub

    Private Sub EstableceDCSecundarios(Optional BackGround As Boolean = False)

        Try
            ' The container is disabled while the secondary contexts load and is re-enabled in
            ' Finally, even after an error.
            _ContenedorAplicacion.IsEnabled = False

            EstableceDataContextSecundarios(BackGround)
            ' The template bar and print button are shown only when the template list is non-empty
            ' and the Impresion permission is granted.
            _ContenedorAplicacion.bePlantilla.IsVisible = Not (_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource.Count = 0 OrElse Not PermisosConcedidos.Impresion)
            _ContenedorAplicacion.btImprimirPlantilla.IsVisible = Not (_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource.Count = 0 OrElse Not PermisosConcedidos.Impresion)

            ' The actions bar and button are shown only when the actions list has items.
            _ContenedorAplicacion.beAcciones.IsVisible = Not (_ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbAcciones.ItemsSource.Count = 0)
            _ContenedorAplicacion.btAcciones.IsVisible = Not (_ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbAcciones.ItemsSource.Count = 0)

        Catch ex As Exception
            If Not Me.DelegadoErrorNoControlado Is Nothing Then
                Me.DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            _ContenedorAplicacion.IsEnabled = True
        End Try
    End Sub

    Friend Sub LanzaTeclaFuncionPulsada(sender As Object, e As KeyEventArgs)
        RaiseEvent TeclaFuncionPulsada(sender, e)
    End Sub

    ''' <summary>
    ''' Each time this handler fires, the other open applications are refreshed.
    ''' </summary>
    Private Sub Contexto_GuardandoCambios(sender As Object, e As EventArgs)

        RefrescaAplicaciones()

    End Sub

    Public Sub RefrescaAplicaciones()

        If Not Me.GrupoDocumentos Is Nothing Then
            ' Skipped when there is no document group; otherwise passes its parent, the record id
            ' held in docpanel.Tag and the search control type.
            Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, docpanel.Tag, Tipo_ucControlBusqueda)
        End If

    End Sub

End Class
