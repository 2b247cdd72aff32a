' Sets up keyboard shortcuts and Enter navigation for the control, and hosts it in a docking tab.
' AbreAplicacionEnPestaña first calls ConfiguraAplicacion. That step builds the Frm container,
' loads context and permissions, collects the TS controls, sorts ObjetosSeleccionables by
' TabIndex, restores saved grid layouts and attaches uc_Loaded and uc_PreviewKeyDown. Only after
' that is the Frm placed in a DocumentPanel tagged with idRegistroAplicacionActual. ActivaPestaña
' finds such a tab by its Tag and brings it forward. The shared Comun.dm docking manager is taken
' lazily from the first document group used, and it serves both tab activation and F8.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Imports renveVik
Imports renveVik.Utilidades

Imports DevExpress.Mvvm.UI
Imports DevExpress.Mvvm.Xpf
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.FilteringEditor
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Layout.Core
Imports DevExpress.Xpf.LayoutControl

Partial Public MustInherit Class quataLio
    Inherits UserControl

#Region "Variables"

#Region "Eventos"
#End Region

#End Region

    ''' <summary>
    ''' Handles the tunnelling preview event, so shortcuts are seen before the focused editor acts
    ''' on them. F1–F5 and F7 act only when the main bar and the matching button are visible and
    ''' enabled, so a hidden or disabled command cannot be reached from the keyboard. The conditions
    ''' use And, so all parts are evaluated.
    ''' </summary>
    Private Sub uc_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.Key
            Case Key.F1
                If (ContenedorAplicacion.BarraPrincipal.Visible = True And ContenedorAplicacion.btGuardarYBuscar.IsVisible = True And ContenedorAplicacion.btGuardarYBuscar.IsEnabled = True) Then ContenedorAplicacion.btGuardarYBuscar_ItemClick(Nothing, Nothing)
            Case Key.F2
                If (ContenedorAplicacion.BarraPrincipal.Visible = True And ContenedorAplicacion.btGuardar.IsVisible = True And ContenedorAplicacion.btGuardar.IsEnabled = True) Then ContenedorAplicacion.btGuardar_ItemClick(Nothing, Nothing)
            Case Key.F3
                If (ContenedorAplicacion.BarraPrincipal.Visible = True And ContenedorAplicacion.btBuscar.IsVisible = True And ContenedorAplicacion.btBuscar.IsEnabled = True) Then ContenedorAplicacion.btBuscar_ItemClick(Nothing, Nothing)
            Case Key.F4
                If (ContenedorAplicacion.BarraPrincipal.Visible = True And ContenedorAplicacion.btNuevo.IsVisible = True And ContenedorAplicacion.btNuevo.IsEnabled = True) Then ContenedorAplicacion.Nuevo(Nothing, Nothing)
            Case Key.F5
                If (ContenedorAplicacion.BarraPrincipal.Visible = True And ContenedorAplicacion.btActualizar.IsVisible = True And ContenedorAplicacion.btActualizar.IsEnabled = True) Then ContenedorAplicacion.btActualizar_ItemClick(Nothing, Nothing)
            Case Key.F7
                If (ContenedorAplicacion.BarraPrincipal.Visible = True And ContenedorAplicacion.btImprimirPlantilla.IsVisible = True And ContenedorAplicacion.btImprimirPlantilla.IsEnabled = True) Then ContenedorAplicacion.btImprimirPlantilla_ItemClick(Nothing, Nothing)
            Case Key.F8
                ' F8 removes this control's tab from the shared docking manager, with no
                ' visibility or permission check.
                Comun.dm.DockController.RemovePanel(docpanel)
            Case Key.Pause
                ' Shift+Pause asks the configured delegate whether to enter super user mode. Once
                ' ModoSuperUsuario is True the combination does nothing more, and with no delegate
                ' the mode stays off. A successful switch shows a red blink and calls RefrescaUC.
                If Keyboard.Modifiers = ModifierKeys.Shift And Not ModoSuperUsuario Then
                    If Not Configuracion.FuncionModoSuperUsuario Is Nothing Then
                        ModoSuperUsuario = Configuracion.FuncionModoSuperUsuario(Me)
                        If ModoSuperUsuario Then
                            ContenedorAplicacion.IniciaAnimacionBlink("Modo Super Usuario", Colors.Red)
                            RefrescaUC(True, False)
                        End If
                    End If
                End If
            Case Else
                ' Any other key in a focused element whose type name contains .richedit. is left
                ' entirely to that editor, Enter and Ctrl+B included. A failure reading the
                ' focused element's type is ignored and handling continues.
                Try
                    If Not Keyboard.FocusedElement Is Nothing Then
                        If Keyboard.FocusedElement.GetType.ToString.ToLower.Contains(".richedit.") Then Exit Sub
                    End If
                Catch ex As Exception

                End Try

                ' Enter moves focus only when no default button is set. Outside grids plain Enter
                ' navigates. In a tsGridControl only Ctrl+Enter leaves the grid, while plain Enter
                ' goes to the cell navigation further down.
                If e.Key = Key.Enter AndAlso Not TieneBotonDefecto Then
                    If Not ObjetoActual Is Nothing AndAlso (ObjetoActual.GetType IsNot GetType(tsGridControl) OrElse Keyboard.Modifiers = ModifierKeys.Control) Then
                        Dim ProcesarDespues = True

                        Dim NumeroActual As Integer
                        If ObjetoActual.GetType Is GetType(tsGridControl) Then
                            NumeroActual = TryCast(ObjetoActual, tsGridControl).PropiedadesTS.NumeroObjeto
                        Else
                            ' For editors the TS properties come from the parent, and their
                            ' CapturarEnter decides whether Enter is used for navigation at all.
                            ' Grids always navigate here.
                            Dim PT As PropiedadesTS = ObjetoActual.parent.PropiedadesTs
                            NumeroActual = PT.NumeroObjeto
                            ProcesarDespues = PT.CapturarEnter
                        End If

                        Dim Cerrado As Boolean
                        ' When a combo or lookup popup is open, Enter only confirms the choice.
                        ' Navigation happens only when the popup is already closed.
                        Select Case ObjetoActual.GetType
                            Case GetType(DevExpress.Xpf.Editors.ComboBoxEdit)
                                Cerrado = Not TryCast(ObjetoActual, DevExpress.Xpf.Editors.ComboBoxEdit).IsPopupOpen
                            Case GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                                Cerrado = Not TryCast(ObjetoActual, DevExpress.Xpf.Grid.LookUp.LookUpEdit).IsPopupOpen
                            Case Else
                                Cerrado = True
                        End Select

                        If Cerrado And ProcesarDespues Then
                            Dim ObjetoSiguiente

                            ' The current control is found by its NumeroObjeto in the
                            ' TabIndex-ordered list. First raises an error if no entry matches.
                            Dim ObjetoActualSeleccionable As ObjetoSeleccionable = ObjetosSeleccionables.Where(Function(os) os.PropiedadesTS.NumeroObjeto = NumeroActual).First
                            Dim indexOS As Integer = ObjetosSeleccionables.IndexOf(ObjetoActualSeleccionable)

                            ' Walks forward with wrap-around to the next entry flagged
                            ' UsualCorreccion, skipping the others. Example: with four entries,
                            ' current at index 3 and only index 1 flagged, the index goes to 0 and
                            ' then to 1. If the current entry is the only flagged one, the loop
                            ' returns to it after a full cycle.
                            Do
                                If indexOS = ObjetosSeleccionables.Count - 1 Then
                                    indexOS = 0
                                Else
                                    indexOS += 1
                                End If
                            Loop Until ObjetosSeleccionables(indexOS).PropiedadesTS.UsualCorreccion

                            ObjetoSiguiente = ObjetosSeleccionables(indexOS).Objeto

                            ' Climbs the parent chain and selects every visible, unselected
                            ' DXTabItem on the way. This makes a target on a hidden tab page
                            ' visible before it is focused.
                            Dim contenedor = ObjetoSiguiente.parent
                            While contenedor IsNot Nothing
                                If contenedor.GetType Is GetType(DevExpress.Xpf.Core.DXTabItem) Then
                                    Dim pestaña As DXTabItem = contenedor
                                    If Not pestaña.IsSelected And pestaña.Visibility = Visibility.Visible Then
                                        pestaña.IsSelected = True
                                    End If
                                    contenedor = contenedor.Parent
                                Else
                                    contenedor = contenedor.PARENT
                                End If
                            End While

                            ' Inside this branch ProcesarDespues is already True, so the key is
                            ' always marked handled and does not reach the editor.
                            e.Handled = ProcesarDespues

                            ' Focus is deferred to ContextIdle so the tab switches made above can
                            ' finish layout first. A control on a page that was just selected may
                            ' not accept focus at once.
                            Dispatcher.BeginInvoke(New Action(Sub() ObjetoSiguiente.Focus()), System.Windows.Threading.DispatcherPriority.ContextIdle)
                        End If

                    Else
                        ' Plain Enter in a grid: the grid raises its Enter notification and then
                        ' moves on to the next cell whose column has TabStop set. This happens
                        ' only when the current column is not a tsGridColumn or does not capture
                        ' Enter itself, and the grid captures Enter. Errors in this block are
                        ' swallowed.
                        Try
                            If ObjetoActual.GetType Is GetType(tsGridControl) Then
                                Dim GridActual As tsGridControl = ObjetoActual
                                Dim cd As tsGridColumn = TryCast(GridActual.CurrentColumn, tsGridColumn)
                                If cd Is Nothing OrElse cd.CapturarEnter = False Then
                                    If GridActual.PropiedadesTS.CapturarEnter Then
                                        GridActual.LanzaEnterPulsado()
                                        Dim c As String
                                        Dim V As String
                                        ' If MoveNextCell leaves the column unchanged, the last
                                        ' column was reached, so the row advances and the first
                                        ' column is taken. Example: with columns A, B, C and focus
                                        ' in C, the next row's A is chosen. If A has no TabStop,
                                        ' the loop moves on to B.
                                        Do
                                            c = GridActual.CurrentColumn.FieldName
                                            GridActual.View.MoveNextCell()
                                            V = GridActual.CurrentColumn.FieldName

                                            If c = V Then
                                                GridActual.View.MoveNextRow()
                                                GridActual.CurrentColumn = GridActual.Columns.First
                                            End If

                                        Loop Until TryCast(ObjetoActual, tsGridControl).CurrentColumn.TabStop


                                        e.Handled = True
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If

                Else
                    ' Ctrl+Insert or Ctrl+A in a grid first commits the pending edit. It then
                    ' jumps to the new item row and places the caret in the first column.
                    If (Not ObjetoActual Is Nothing) AndAlso Keyboard.Modifiers = ModifierKeys.Control Then
                        If (e.Key = Key.Insert OrElse e.Key = Key.A) And ObjetoActual.GetType Is GetType(tsGridControl) Then
                            Dim grid As tsGridControl = TryCast(ObjetoActual, tsGridControl)
                            grid.View.CommitEditing()
                            grid.View.FocusedRowHandle = DataControlBase.NewItemRowHandle
                            grid.CurrentColumn = grid.Columns(0)
                        End If
                    End If
                End If

                ' Ctrl+B is tested with a bit mask, so it also fires when Shift or Alt are held
                ' with Control. It is checked on every path that did not exit earlier, Enter
                ' included. The search grid's search box is preferred over the selection grid's.
                ' Without a TableView or a search control nothing happens.
                If (Keyboard.Modifiers And ModifierKeys.Control) <> 0 AndAlso e.Key = Key.B Then
                    If GridSeleccion IsNot Nothing OrElse GridBusqueda IsNot Nothing Then
                        If GridBusqueda IsNot Nothing Then
                            Dim ttv As TableView = TryCast(GridBusqueda.View, TableView)
                            If ttv IsNot Nothing Then
                                If ttv.SearchControl IsNot Nothing Then
                                    ttv.SearchControl.Focus()
                                End If
                            End If
                        Else
                            Dim gTv As TableView = TryCast(GridSeleccion.View, TableView)
                            If gTv IsNot Nothing Then
                                If gTv.SearchControl IsNot Nothing Then
                                    gTv.SearchControl.Focus()
                                End If
                            End If
                        End If

                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Looks for a tab whose Tag equals idPestaña by Object.Equals, activates the first match and
    ''' returns whether one was found. The shared docking manager is taken from this group only
    ''' while it is still Nothing. The Where query is lazy, so it is evaluated again for each Count
    ''' and each index.
    ''' </summary>
    Public Shared Function ActivaPestaña(Dg As DevExpress.Xpf.Docking.DocumentGroup, idPestaña As String) As Boolean
        If Comun.dm Is Nothing Then Comun.dm = LayoutItemsHelper.GetDockLayoutManager(Dg)
        Dim items = Dg.Items.Where(Function(p) Equals(p.Tag, idPestaña))
        If items.Count > 0 Then
            Comun.dm.Activate(items(0))
        End If
        Return items.Count > 0
    End Function

    ''' <summary>
    ''' Opens this control in a new tab of DocumentGroup, or activates the existing tab tagged with
    ''' idRegistroAplicacionActual. Configuration always runs first. A startup error state stops
    ''' here without a tab, and a Nothing group is detected only after configuration. Exceptions go
    ''' to the error delegate when one is set, then to a message box, and are not rethrown.
    ''' </summary>
    Public Sub AbreAplicacionEnPestaña(ByVal DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup,
                                       Optional ByVal FuncionAyuda As Ayuda = Nothing,
                                       Optional ByVal FuncionDiseño As Diseño = Nothing,
                                       Optional ByVal FuncionErrorNoControlado As ErrorNoControlado = Nothing,
                                       Optional ByVal OtrosParametros As String = "",
                                       Optional FuncionBloqueo As DelegadoBloqueo = Nothing)
        Try

            ConfiguraAplicacion(FuncionAyuda, FuncionDiseño, FuncionErrorNoControlado, OtrosParametros, FuncionBloqueo, False)
            If Estado = EstadosAplicacion.Modal_Error_Inicio Then Exit Sub

            If DocumentGroup Is Nothing Then
                Dim StackTrace As String = Environment.StackTrace
                Throw New Exception($"DocumentGroup es nothing. Pila de llamadas: {StackTrace}")
            End If

            GrupoDocumentos = DocumentGroup
            If Comun.dm Is Nothing Then Comun.dm = LayoutItemsHelper.GetDockLayoutManager(GrupoDocumentos)
            ' The Tag comparison is late-bound because Tag is Object. AndAlso keeps a Nothing Tag
            ' out of the comparison.
            Dim items = GrupoDocumentos.Items.Where(Function(p) CType(p.Tag IsNot Nothing AndAlso p.Tag = idRegistroAplicacionActual, Boolean))

            If items.Count = 0 Then
                docpanel = New DocumentPanel
                docpanel.Content = _ContenedorAplicacion
                ' ImmediatelyRemove takes the panel out of the layout when the user closes it,
                ' rather than keeping it hidden.
                docpanel.ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove
                If Configuracion.MostrarBotonCerrarEnPestaña Then
                    GrupoDocumentos.ClosePageButtonShowMode = DevExpress.Xpf.Docking.ClosePageButtonShowMode.InAllTabPageHeaders
                End If

                GrupoDocumentos.Items.Add(docpanel)
                Comun.dm.Activate(docpanel)

                EstableceTitulo()
                docpanel.Tag = idRegistroAplicacionActual

                ' ValidarControles is switched on at Background priority. It therefore turns on
                ' only after the dispatcher has processed the higher-priority work queued while
                ' the tab was opening.
                Dispatcher.BeginInvoke(New Action(Sub() ValidarControles = True), System.Windows.Threading.DispatcherPriority.Background)
            Else
                Comun.dm.Activate(items(0))
            End If

        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Carga los controles en el contenedor
    ''' </summary>
    ''' <param name="FuncionAyuda"></param>
    ''' <param name="FuncionDiseño"></param>
    ''' <param name="OtrosParametros"></param>
    Private Sub ConfiguraAplicacion(Optional ByVal FuncionAyuda As Ayuda = Nothing, Optional ByVal FuncionDiseño As Diseño = Nothing, Optional ByVal FuncionErrorNoControlado As ErrorNoControlado = Nothing, Optional ByVal OtrosParametros As String = "", Optional FuncionBloqueo As DelegadoBloqueo = Nothing, Optional ByVal ModoVentana As Boolean = False)

        Try

            ' A splash screen covers the whole load, and one already shown by a caller is reused.
            ' It is closed on both the success and the failure path.
            If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Cargando ...")


            _DelegadoBloqueo = FuncionBloqueo
            Me.OtrosParametros = OtrosParametros

            ' OtrosParametros is assigned before its event is raised, and the Frm is created
            ' before ContenedorAplicacionEstablecido is raised, so handlers can read the new
            ' values.
            RaiseEvent OtrosParametrosEstablecido()
            _ContenedorAplicacion = New Frm(Me)
            RaiseEvent ContenedorAplicacionEstablecido()

            'Establece la funcion de ayuda
            DelegadoAyuda = FuncionAyuda
            If DelegadoAyuda Is Nothing Then _ContenedorAplicacion.btAyuda.IsVisible = False

            DelegadoDiseño = FuncionDiseño
            DelegadoErrorNoControlado = FuncionErrorNoControlado

            'Obtiene el contexto y los permisos
            Contexto = ObtieneBD()
            PermisosConcedidos = ObtienePermisos()
            ' Without the Consultar permission loading stops with an exception. The outer handler
            ' rethrows it after closing the splash screen.
            If PermisosConcedidos.Consultar = False Then
                Throw New Exception("Permiso de acceso a " & DescripcionRegistro & " Denegado")
            End If

            Dim ControlContenedor As DependencyObject = Content
            ' Walks the content tree from depth 0, filling ControlesTS, ObjetosContenedores and
            ' Lineas. The grids in Lineas get their filter modes and layout restore below.
            ObtieneControlesTS(ControlContenedor, ControlesTS, ObjetosContenedores, Lineas, 0)

            _ContenedorAplicacion.contenido.Children.Add(Me)
            ErroresValidacion = New ErroresValidacion(_ContenedorAplicacion.lpMensajes)
            ' ErroresValidacion needs lpMensajes of the new Frm. DCPrincipal sets Estado, and the
            ' rest runs only when that state is not a startup error.
            Estado = DCPrincipal(False, False, False)

            If Estado <> EstadosAplicacion.Modal_Error_Inicio Then

                EstableceDCSecundarios(False)

                For Each g In Lineas
                    tsGridControl.EstableceFilterPopupModePredeterminados(g)
                Next

                ' Sorting by TabIndex fixes the order used by Enter navigation and by
                ' EstableceFocoPrimerControl.
                ObjetosSeleccionables = ObjetosSeleccionables.OrderBy(Function(os) os.TabIndex).Select(Function(os) os).ToList()

                ' The Loaded and key handlers are attached only when configuration reaches this
                ' point, so a control in a startup error state gets no shortcuts.
                AddHandler Loaded, AddressOf uc_Loaded
                AddHandler PreviewKeyDown, AddressOf uc_PreviewKeyDown

                If DelegadoDiseño IsNot Nothing AndAlso Lineas.Count > 0 Then
                    Try
                        Dim DiseñoGuardado As Byte() = Nothing
                        ' The current layout is kept in DiseñoOriginal before any saved one is
                        ' applied over it.
                        DiseñoOriginal = _ContenedorAplicacion.ObtieneDiseñoActual
                        ' The saved design is looked up by the full type name of this control and
                        ' comes back as bytes, or Nothing when there is none.
                        DiseñoGuardado = DelegadoDiseño(Contexto, OperacionDiseñoEnum.Consulta, Me.GetType().ToString(), "", True, Nothing)
                        If DiseñoGuardado IsNot Nothing Then
                            Dim DR As New DiseñoRejillas
                            ' The bytes are decoded as UTF-16 text and deserialized into a
                            ' DiseñoRejillas, which holds layouts matched to grids by Id.
                            DR = deserializar(Encoding.Unicode.GetString(DiseñoGuardado), DR.GetType)
                            Dim num = 0
                            For Each g In Lineas
                                num += 1
                                ' Unnamed grids are named from their 1-based position in Lineas,
                                ' so the third grid becomes tsRejilla-3.
                                If g.Name = "" Then g.Name = "tsRejilla-" & num.ToString
                                Try
                                    ' A grid with no saved layout keeps its current one. A failure
                                    ' restoring one grid is reported, and the loop goes on with
                                    ' the next grid.
                                    If DR.Rejillas.Any(Function(p) p.Id = g.PropiedadesTS.Id) Then
                                        Dim ldr As DiseñoRejilla = DR.Rejillas.Where(Function(o) o.Id = g.PropiedadesTS.Id).First
                                        g.RestoreLayoutFromStream(New MemoryStream(ldr.Diseño))
                                    End If
                                Catch ex As Exception
                                    If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                                End Try
                            Next

                        End If

                    Catch ex As Exception
                        If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                    End Try
                Else
                    ' Without a design delegate, or with no grids, the design menu is hidden.
                    ContenedorAplicacion.MenuDiseño.IsVisible = False
                End If

                ' In the Inicio and Inactivo states there is nothing to save. Delete is also
                ' hidden unless a selection grid exists before Cargado; lists set theirs in
                ' Cargado, so they show no Delete.
                If Estado = EstadosAplicacion.Inicio OrElse Estado = EstadosAplicacion.Inactivo Then
                    ContenedorAplicacion.btGuardar.IsVisible = False
                    ContenedorAplicacion.btGuardarYBuscar.IsVisible = False
                    If GridSeleccion Is Nothing Then
                        _ContenedorAplicacion.btEliminar.IsVisible = False
                    End If
                    HabilitarRefresco = False
                Else
                    HabilitarRefresco = True
                End If

                ' Cargado runs after the toolbar defaults above and before the checks below. This
                ' lets state set in Cargado, such as the selection grid, decide the remaining
                ' buttons.
                Cargado()

                If GridSeleccion Is Nothing Then ContenedorAplicacion.btSeleccionar.IsVisible = False

                ' Search buttons are hidden when no search control type is set or when the control
                ' runs as a window.
                If Tipo_ucControlBusqueda Is Nothing OrElse ModoVentana Then
                    ContenedorAplicacion.btGuardarYBuscar.IsVisible = False
                    ContenedorAplicacion.btBuscar.IsVisible = False
                End If

                If Not Configuracion.MostrarPrevisualizar Then ContenedorAplicacion.btPrevisualizaPlantilla.IsVisible = False

                ' Without export permission the export button stays visible but disabled.
                If Not PermisosConcedidos.Exportar Then ContenedorAplicacion.btExportar.IsEnabled = False

            End If

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ' The error is rethrown with the same message and the original exception as inner
            ' exception, after the splash screen has been closed.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' First focus is set on Loaded, once the control is in the visual tree.
    ''' </summary>
    Private Sub uc_Loaded(sender As Object, e As RoutedEventArgs)
        EstableceFocoPrimerControl()
    End Sub

    ''' <summary>
    ''' Focuses the first entry in TabIndex order, and does nothing for an empty list. For a grid,
    ''' only its search box is focused, and only when that box is visible; otherwise the grid gets
    ''' no focus here. Other objects are focused through a late-bound Focus call.
    ''' </summary>
    Friend Sub EstableceFocoPrimerControl()
        If ObjetosSeleccionables.Count > 0 Then
            Dim objeto = ObjetosSeleccionables(0).Objeto
            If objeto.GetType Is GetType(tsGridControl) Then
                Dim ttv As TableView = TryCast(objeto.View, TableView)
                If ttv IsNot Nothing Then
                    If ttv.SearchControl IsNot Nothing AndAlso ttv.SearchControl.Visibility = Visibility.Visible Then
                        ttv.SearchControl.Focus()
                    End If
                End If
            Else
                objeto.focus()
            End If
        End If
    End Sub

End Class
