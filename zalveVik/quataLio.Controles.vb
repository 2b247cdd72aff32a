' Walks the control tree of a quataLio user control to find its data-entry editors and prepare
' them for editing. The scan starts from a given parent and recurses through visual children and
' through the items of tab controls, layout groups, dock managers, tab items and panels. Each
' editor inside a tsLayoutItem is numbered, styled and added to ObjetosSeleccionables. It also
' gets the handlers _CampoActualizado, _ValidarControl and _ObtieneFoco. Text-like editors also
' get a maximum length from Contexto, so Contexto and NombreTablaBase should be set before the
' scan runs. Grids are handed to ObtieneControlestsgc, which shares the same running editor
' counter.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports renveVik
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.Docking

Partial Public MustInherit Class quataLio
    Inherits UserControl
    ''' <summary>
    ''' Recursive scan: each call inspects the children of parent, handles the ones it recognises
    ''' and calls itself for containers. NumeroObjetos is ByRef so one counter runs through the
    ''' whole recursion and through ObtieneControlestsgc, numbering editors 1, 2, 3… in traversal
    ''' order. Type checks compare exact runtime types, so a subclass of any listed type falls
    ''' through to the generic walk at the end.
    ''' </summary>
    Private Sub ObtieneControlesTS(ByVal parent As DependencyObject, ListaControles As List(Of tsLayoutItem), ObjetosContenedores As List(Of Object), Lineas As List(Of tsGridControl), ByRef NumeroObjetos As Integer)
        ' Skipped in the designer, so no handlers are attached and Contexto is never queried at
        ' design time.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) = True Then Return
        Try
            ' Visual children are the default source. Tab controls and layout groups are counted
            ' by their Items collection instead, because their items are what get walked.
            Dim Elementos As Integer = VisualTreeHelper.GetChildrenCount(parent)
            If parent.GetType Is GetType(DXTabControl) Then Elementos = CType(parent, DXTabControl).Items.Count
            If parent.GetType Is GetType(LayoutGroup) Then Elementos = CType(parent, LayoutGroup).Items.Count
            ' An empty tab control or layout group has nothing to inspect. Without this return,
            ' the loop below would try to read Items(0) and fail.
            If Elementos = 0 AndAlso (parent.GetType Is GetType(DXTabControl) OrElse parent.GetType Is GetType(LayoutGroup)) Then Return
            ' The loop runs at least once. When Elementos is 0 it runs with i = 0, and the element
            ' itself is inspected in place of a child.
            For i = 0 To Math.Max(0, Elementos - 1)
                Dim child As Object
                If parent.GetType Is GetType(DXTabControl) Then
                    child = CType(parent, DXTabControl).Items(i)
                Else
                    If parent.GetType Is GetType(LayoutGroup) Then
                        child = CType(parent, LayoutGroup).Items(i)
                    Else
                        ' With no visual children, the parent is treated as its own single child.
                        ' This lets a tsLayoutItem passed in directly, for example as a tab or
                        ' panel content, still be registered.
                        If Elementos = 0 Then
                            child = parent
                        Else
                            child = VisualTreeHelper.GetChild(parent, i)
                        End If
                    End If
                End If
                ' child is typed Object, so members such as content and propiedadests are resolved
                ' at run time. A missing member throws and lands in the Catch below.
                If child.GetType Is GetType(tsLayoutItem) Then
                    ' Layout items without content have no editor to register and are not added to
                    ' ListaControles.
                    If child.content Is Nothing Then Continue For
                    ListaControles.Add(child)
                    ' Required fields get a semi-bold label. FontWeight is inherited, so the
                    ' editor's previous weight is read first and written back after the item
                    ' changes. Only the label ends up bold.
                    If CType(child, tsLayoutItem).PropiedadesTS.Obligatorio Then
                        Dim bold = child.content.FontWeight
                        CType(child, tsLayoutItem).FontWeight = FontWeights.SemiBold
                        child.content.FontWeight = bold
                    End If
                    ' Exact content types are matched. Because of that, a ButtonEdit or DateEdit
                    ' never reaches the TextEdit case, even though both derive from it.
                    Select Case child.content.GetType
                        Case GetType(CheckEdit)
                            Dim e As CheckEdit = child.content
                            ' The counter is bumped before it is stored. If it came in as 4, this
                            ' editor gets 5 and the caller sees 5 afterwards.
                            NumeroObjetos = NumeroObjetos + 1
                            child.propiedadests.NumeroObjeto = NumeroObjetos
                            Dim nuevoObjetoSeleccionable = New ObjetoSeleccionable(e, e.TabIndex, child.PropiedadesTS)
                            ObjetosSeleccionables.Add(nuevoObjetoSeleccionable)
                            ' The EditValue binding path becomes the field name that later code
                            ' uses for this editor. CheckEdit takes the path without checking
                            ' Contexto.
                            Dim y = e.GetBindingExpression(BaseEdit.EditValueProperty)
                            If Not y Is Nothing Then
                                child.propiedadests.NombreCampo = y.ParentBinding.Path.Path
                            End If
                            ' _CampoActualizado, _ValidarControl and _ObtieneFoco are attached to
                            ' each editor type, though ComboBoxEdit attaches them only under extra
                            ' conditions.
                            AddHandler e.SourceUpdated, AddressOf Me._CampoActualizado
                            AddHandler e.Validate, AddressOf Me._ValidarControl
                            AddHandler e.GotFocus, AddressOf Me._ObtieneFoco
                            e.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                        Case GetType(ButtonEdit)
                            Dim e As ButtonEdit = child.content
                            ' A missing tsStylebe resource makes FindResource throw. Here the
                            ' error is swallowed and the editor keeps its current style.
                            Try
                                e.Style = FindResource("tsStylebe")
                            Catch ex As Exception
                            End Try
                            e.ValidateOnTextInput = False
                            NumeroObjetos = NumeroObjetos + 1
                            child.propiedadests.NumeroObjeto = NumeroObjetos
                            Dim nuevoObjetoSeleccionable = New ObjetoSeleccionable(e, e.TabIndex, child.PropiedadesTS)
                            ObjetosSeleccionables.Add(nuevoObjetoSeleccionable)
                            Dim y = e.GetBindingExpression(BaseEdit.EditValueProperty)
                            ' The length lookup needs both a binding and a Contexto. Without
                            ' either one, NombreCampo stays unset here and is filled from the
                            ' control name further down.
                            If Not y Is Nothing And Me.Contexto IsNot Nothing Then
                                child.propiedadests.NombreCampo = y.ParentBinding.Path.Path
                                Dim longitud As Integer
                                ' The table name comes from NombreTablaBase unless the editor has
                                ' its own DataContext, whose ToString text is then used as the
                                ' table name.
                                If e.DataContext Is Nothing Then
                                    longitud = Contexto.ObtieneLongitudCampo(NombreTablaBase, y.ParentBinding.Path.Path)
                                Else
                                    longitud = Contexto.ObtieneLongitudCampo(e.DataContext.ToString, y.ParentBinding.Path.Path)
                                End If
                                ' Only a positive length is applied. A result of 0 or less leaves
                                ' MaxLength at its current value.
                                If longitud > 0 Then e.MaxLength = longitud
                            End If
                            AddHandler e.SourceUpdated, AddressOf Me._CampoActualizado
                            AddHandler e.Validate, AddressOf Me._ValidarControl
                            AddHandler e.GotFocus, AddressOf Me._ObtieneFoco
                            e.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                        Case GetType(PasswordBoxEdit)
                            Dim e As PasswordBoxEdit = child.content
                            Try
                                e.Style = FindResource("tsStyle")
                            Catch ex As Exception
                            End Try
                            e.ValidateOnTextInput = False
                            NumeroObjetos = NumeroObjetos + 1
                            child.propiedadests.NumeroObjeto = NumeroObjetos
                            Dim nuevoObjetoSeleccionable = New ObjetoSeleccionable(e, e.TabIndex, child.PropiedadesTS)
                            ObjetosSeleccionables.Add(nuevoObjetoSeleccionable)

                            Dim y = e.GetBindingExpression(BaseEdit.EditValueProperty)
                            If Not y Is Nothing And Me.Contexto IsNot Nothing Then
                                child.propiedadests.NombreCampo = y.ParentBinding.Path.Path
                                Dim longitud As Integer
                                If e.DataContext Is Nothing Then
                                    longitud = Contexto.ObtieneLongitudCampo(NombreTablaBase, y.ParentBinding.Path.Path)
                                Else
                                    longitud = Contexto.ObtieneLongitudCampo(e.DataContext.ToString, y.ParentBinding.Path.Path)
                                End If
                                If longitud > 0 Then e.MaxLength = longitud
                            End If
                            AddHandler e.SourceUpdated, AddressOf Me._CampoActualizado
                            AddHandler e.Validate, AddressOf Me._ValidarControl
                            AddHandler e.GotFocus, AddressOf Me._ObtieneFoco
                            e.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                        Case GetType(TextEdit)
                            Dim e As TextEdit = child.content
                            ' Unlike the ButtonEdit and PasswordBoxEdit cases, this FindResource
                            ' is not guarded. A missing tsStyle resource ends this call's loop
                            ' through the Catch.
                            e.Style = FindResource("tsStyle")
                            e.ValidateOnTextInput = False
                            ' Upper or lower casing is taken from the layout item's PropiedadesTS.
                            e.CharacterCasing = CType(child, tsLayoutItem).PropiedadesTS.MayusculasMinusculas
                            NumeroObjetos = NumeroObjetos + 1
                            child.propiedadests.NumeroObjeto = NumeroObjetos
                            Dim nuevoObjetoSeleccionable = New ObjetoSeleccionable(e, e.TabIndex, child.PropiedadesTS)
                            ObjetosSeleccionables.Add(nuevoObjetoSeleccionable)
                            Dim y = e.GetBindingExpression(BaseEdit.EditValueProperty)
                            If Not y Is Nothing And Me.Contexto IsNot Nothing Then
                                child.propiedadests.NombreCampo = y.ParentBinding.Path.Path
                                Dim longitud As Integer
                                If e.DataContext Is Nothing Then
                                    longitud = Contexto.ObtieneLongitudCampo(NombreTablaBase, y.ParentBinding.Path.Path)
                                Else
                                    longitud = Contexto.ObtieneLongitudCampo(e.DataContext.ToString, y.ParentBinding.Path.Path)
                                End If
                                If longitud > 0 Then e.MaxLength = longitud
                            End If
                            AddHandler e.SourceUpdated, AddressOf Me._CampoActualizado
                            AddHandler e.Validate, AddressOf Me._ValidarControl
                            AddHandler e.GotFocus, AddressOf Me._ObtieneFoco
                            e.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                        ' Date editors get no length lookup. They only record their binding path.
                        Case GetType(DateEdit)
                            Dim e As DateEdit = child.content
                            e.Style = FindResource("tsStyle")
                            e.ValidateOnTextInput = False

                            NumeroObjetos = NumeroObjetos + 1
                            child.propiedadests.NumeroObjeto = NumeroObjetos
                            Dim nuevoObjetoSeleccionable = New ObjetoSeleccionable(e, e.TabIndex, child.PropiedadesTS)
                            ObjetosSeleccionables.Add(nuevoObjetoSeleccionable)
                            Dim y = e.GetBindingExpression(BaseEdit.EditValueProperty)
                            If Not y Is Nothing Then
                                child.propiedadests.NombreCampo = y.ParentBinding.Path.Path
                            End If
                            AddHandler e.SourceUpdated, AddressOf Me._CampoActualizado
                            AddHandler e.Validate, AddressOf Me._ValidarControl
                            AddHandler e.GotFocus, AddressOf Me._ObtieneFoco
                            e.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                        Case GetType(ComboBoxEdit)
                            Dim e As ComboBoxEdit = child.content
                            e.Style = FindResource("tsStylecbe")
                            e.ValidateOnTextInput = False
                            NumeroObjetos = NumeroObjetos + 1
                            child.propiedadests.NumeroObjeto = NumeroObjetos
                            Dim nuevoObjetoSeleccionable = New ObjetoSeleccionable(e, e.TabIndex, child.PropiedadesTS)
                            ObjetosSeleccionables.Add(nuevoObjetoSeleccionable)
                            Dim y = e.GetBindingExpression(BaseEdit.EditValueProperty)
                            If Not y Is Nothing And Me.Contexto IsNot Nothing Then
                                child.propiedadests.NombreCampo = y.ParentBinding.Path.Path
                                Dim longitud As Integer
                                If e.DataContext Is Nothing Then
                                    longitud = Contexto.ObtieneLongitudCampo(NombreTablaBase, y.ParentBinding.Path.Path)
                                Else
                                    longitud = Contexto.ObtieneLongitudCampo(e.DataContext.ToString, y.ParentBinding.Path.Path)
                                End If
                                If longitud > 0 Then e.MaxLength = longitud
                                ' Combo boxes get the handlers and validation behaviour only when
                                ' a binding path was resolved with Contexto present. An unbound
                                ' combo is still numbered and selectable but does not raise these
                                ' events.
                                If child.propiedadests.NombreCampo Is Nothing = False Then
                                    AddHandler e.SourceUpdated, AddressOf Me._CampoActualizado
                                    AddHandler e.Validate, AddressOf Me._ValidarControl
                                    AddHandler e.GotFocus, AddressOf Me._ObtieneFoco
                                    e.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                End If
                            End If
                        Case GetType(LookUpEdit)
                            Dim e As LookUpEdit = child.content
                            e.ValidateOnTextInput = False
                            e.Style = FindResource("tsStyle")
                            NumeroObjetos = NumeroObjetos + 1
                            child.propiedadests.NumeroObjeto = NumeroObjetos
                            Dim nuevoObjetoSeleccionable = New ObjetoSeleccionable(e, e.TabIndex, child.PropiedadesTS)
                            ObjetosSeleccionables.Add(nuevoObjetoSeleccionable)
                            Dim y = e.GetBindingExpression(BaseEdit.EditValueProperty)
                            If Not y Is Nothing AndAlso Me.Contexto IsNot Nothing Then
                                child.propiedadests.NombreCampo = y.ParentBinding.Path.Path
                                ' Lookup editors always measure the field against NombreTablaBase
                                ' and ignore their own DataContext.
                                Dim longitud As Integer = Contexto.ObtieneLongitudCampo(NombreTablaBase, y.ParentBinding.Path.Path)
                                If longitud > 0 Then e.MaxLength = longitud
                            End If
                            AddHandler e.SourceUpdated, AddressOf Me._CampoActualizado
                            AddHandler e.Validate, AddressOf Me._ValidarControl
                            AddHandler e.GotFocus, AddressOf Me._ObtieneFoco
                            e.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                    End Select
                    ' Any registered item still without a field name falls back to its content
                    ' control's Name. That covers unbound editors and content types that matched
                    ' no case.
                    If CType(child, tsLayoutItem).PropiedadesTS.NombreCampo = "" Then CType(child, tsLayoutItem).PropiedadesTS.NombreCampo = child.Content.Name
                Else
                    If child.GetType = GetType(tsGridControl) Then
                        Dim GridTS As tsGridControl = CType(child, tsGridControl)
                        ' The grid goes to ObtieneControlestsgc with the shared counter. Its
                        ' visual children are not walked by this method.
                        ObtieneControlestsgc(GridTS, NumeroObjetos)
                        If GridTS.DetailDescriptor IsNot Nothing Then
                            ' Detail grids nested under the main grid are passed to
                            ' ObtieneControlestsgc as well, but only when the detail's DataControl
                            ' is exactly a tsGridControl.
                            For Each detail In GridTS.DetailDescriptor.DataControlDetailDescriptors
                                Dim ContainerDetailDescriptor = TryCast(detail.Content, DataControlDetailDescriptor)
                                If ContainerDetailDescriptor IsNot Nothing AndAlso ContainerDetailDescriptor.DataControl.GetType Is GetType(tsGridControl) Then
                                    Dim GridSecundario As tsGridControl = ContainerDetailDescriptor.DataControl
                                    ObtieneControlestsgc(GridSecundario, NumeroObjetos)
                                End If
                            Next
                        End If
                    Else
                        If child.GetType = GetType(DockLayoutManager) Then
                            Dim DockLayout As DockLayoutManager = child
                            ' The dock manager's root is cast to LayoutGroup, so the next call
                            ' counts it by its Items.
                            Dim LayoutGroupInside = CType(DockLayout.LayoutRoot, LayoutGroup)
                            ObtieneControlesTS(LayoutGroupInside, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                        Else
                            If child.GetType = GetType(DXTabControl) Then
                                ' Tab controls are recorded as containers on the instance field,
                                ' then walked through their Items.
                                Me.ObjetosContenedores.Add(child)
                                ObtieneControlesTS(child, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                            Else
                                If child.GetType = GetType(DXTabItem) Then
                                    Dim a As DevExpress.Xpf.Core.DXTabItem = CType(child, DXTabItem)
                                    ' Only visible tab items with content are walked. Editors on
                                    ' hidden tabs are not numbered or hooked up.
                                    If a.Content IsNot Nothing AndAlso a.Visibility = Visibility.Visible Then
                                        ObtieneControlesTS(child.content, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                                    End If
                                Else
                                    If child.GetType Is GetType(LayoutPanel) Then
                                        Dim a As LayoutPanel = CType(child, LayoutPanel)
                                        If a.Content IsNot Nothing AndAlso a.Visibility = Visibility.Visible Then
                                            ObtieneControlesTS(child.content, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                                        End If
                                    Else
                                        If child.GetType = GetType(System.Windows.Controls.Button) Then
                                            Dim kBoton As System.Windows.Controls.Button = child
                                            ' Finding a default button anywhere in the tree sets
                                            ' TieneBotonDefecto. Non-default buttons are ignored
                                            ' and not walked.
                                            If kBoton.IsDefault Then TieneBotonDefecto = True
                                        Else
                                            ' Both LayoutControl and Docking layout groups are
                                            ' recorded as containers before the generic descent
                                            ' below.
                                            If child.GetType = GetType(DevExpress.Xpf.LayoutControl.LayoutGroup) OrElse child.GetType = GetType(LayoutGroup) Then
                                                Me.ObjetosContenedores.Add(child)
                                            End If
                                            ' The guard stops endless recursion. When Elementos is
                                            ' 0, child is the parent itself, and descending again
                                            ' would pass the same object forever.
                                            If Elementos > 0 Then ObtieneControlesTS(child, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' The splash screen is closed first so the error box is not hidden behind it. Each
            ' recursive call has its own Try, so an error ends only that call's loop, and the
            ' caller continues with its next child.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message & " " & ex.StackTrace, " en obtienecontrolests")
        End Try
    End Sub

End Class
