' Extends the DevExpress WPF grid with a selection memory that survives filtering and grouping, an
' accent-insensitive search filter, read-only switching of columns, default filter popup modes by
' column type, and a few events and bindable properties. The selection state lives in a Hashtable
' keyed by list index. SelectionChanged writes the state of every reachable data row into it and
' rebuilds ElementosSeleccionados from it in ascending index order, while ApplyFilter and
' EndGrouping read it back to reselect rows. A Locker is held during filtering and grouping, so
' selection events raised while the grid rebuilds its rows are ignored instead of overwriting the
' stored states. Tracking runs only after OnInitialized sets ConSeleccion and wires the handlers;
' DeshabilitaSeleccionMultiple removes the handlers and clears the flag.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Globalization
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Data
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.Native
Imports renveVik.Extensiones

Public Class tsGridControl
    Inherits DevExpress.Xpf.Grid.GridControl


#Region "Control Multiselección"
    ''' <summary>
    ''' Control Multiselección: registros seleccionados del Grid
    ''' </summary>
    Public ElementosSeleccionados As DevExpress.Xpf.Core.ObservableCollectionCore(Of Object)

    Private NumeroColumnasAgrupadas As Integer
    ''' <summary>
    ''' Maps a list source index (Integer key) to whether that row is selected (Boolean). Rows
    ''' hidden by a filter keep their entry, because SelectionChanged only rewrites the rows it can
    ''' reach, so their state can be restored when they reappear.
    ''' </summary>
    Private selection As System.Collections.Hashtable
    ''' <summary>
    ''' Held while the grid regroups or refilters; MyGridControl_SelectionChanged returns at once
    ''' while it is locked, so transient selection changes never reach the stored states.
    ''' </summary>
    Private updateLocker As DevExpress.Xpf.Core.Locker
    ''' <summary>
    ''' Both constructors start this as False and OnInitialized sets it True, so no state is stored
    ''' before initialization.
    ''' </summary>
    Private ConSeleccion As Boolean

    ''' <summary>
    ''' Locks updateLocker for the whole regrouping; MyGridControl_EndGrouping must run afterwards
    ''' to unlock it, otherwise selection tracking stays off.
    ''' </summary>
    Friend Sub MyGridControl_StartGrouping(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Me.updateLocker.Lock()
    End Sub
    ''' <summary>
    ''' Counts the columns whose IsGrouped is set; with no grouped columns it returns 0.
    ''' </summary>
    Public Function ObtieneNumeroColumnasAgrupadas() As Integer

        Return Me.Columns.Where(Function(x) x.IsGrouped).Count

    End Function

    ''' <summary>
    ''' Reselects the stored rows once grouping ends, because regrouping changes row handles. The
    ''' selects run between BeginSelection and EndSelection so they apply as one batch, and the lock
    ''' is released only after that, so the reselection itself is not recorded.
    ''' </summary>
    Friend Sub MyGridControl_EndGrouping(ByVal sender As Object, ByVal e As RoutedEventArgs)

        MyBase.BeginSelection()
        Dim enumerator As System.Collections.IEnumerator

        Try
            enumerator = Me.OrderedSelection.GetEnumerator()
            Do While enumerator.MoveNext()

                Dim row As Integer = CInt(enumerator.Current)
                If CBool(Me.selection(row)) Then
                    ' Converts the stored list index back to the row handle that row has under the
                    ' new grouping.
                    MyBase.SelectItem(MyBase.GetRowHandleByListIndex(row))
                End If
            Loop
        Finally
            If TypeOf enumerator Is IDisposable Then
                TryCast(enumerator, IDisposable).Dispose()
            End If
        End Try
        MyBase.EndSelection()

        Me.updateLocker.Unlock()
    End Sub
    ''' <summary>
    ''' Keys of selection sorted ascending, so reselection and the rebuild of ElementosSeleccionados
    ''' follow data source order; keys 5, 2 and 9 come out as 2, 5, 9.
    ''' </summary>
    Private ReadOnly Property OrderedSelection As IEnumerable
        Get
            Return Me.selection.Keys.Cast(Of Integer).OrderBy(Function(x) x)
        End Get
    End Property
    ''' <summary>
    ''' Resets the stored states for a new data source: the base call runs first, then the table is
    ''' cleared and refilled with one False entry per item. A new source that is Nothing or not
    ''' IEnumerable leaves the table empty.
    ''' </summary>
    Protected Overrides Sub OnItemsSourceChanged(ByVal oldValue As Object, ByVal newValue As Object)


        MyBase.OnItemsSourceChanged(oldValue, newValue)
        Me.selection.Clear()

        Dim collection As IEnumerable = TryCast(newValue, IEnumerable)
        If collection Is Nothing Then
            Return
        End If
        Dim t As Integer = 0
        Dim enumerator As System.Collections.IEnumerator

        Try
            enumerator = collection.GetEnumerator()
            Do While enumerator.MoveNext()
                Dim row As Object = enumerator.Current
                Me.selection(Math.Max(System.Threading.Interlocked.Increment(t), t - 1)) = False
            Loop
        Finally
            If TypeOf enumerator Is IDisposable Then
                TryCast(enumerator, IDisposable).Dispose()
            End If
        End Try
    End Sub
    'Inicializaciones Control del Grupo Grid

    Public Property PopupFilterModeInicializado As Boolean


    ''' <summary>
    ''' Wires the selection, grouping and optional accent-insensitive filter handlers and turns
    ''' selection tracking on. Any exception is written to the debug output and swallowed, so a
    ''' failure part way leaves the later steps undone without stopping the grid.
    ''' </summary>
    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)
        Try
            AddHandler Me.SelectionChanged, AddressOf Me.MyGridControl_SelectionChanged
            ElementosSeleccionados = New DevExpress.Xpf.Core.ObservableCollectionCore(Of Object)
            AddHandler Me.EndGrouping, AddressOf Me.MyGridControl_EndGrouping
            AddHandler Me.StartGrouping, AddressOf Me.MyGridControl_StartGrouping

            ' The custom row filter is attached when either the grid's own option or the global
            ' Configuracion setting asks for accent-insensitive search.
            If Me.PropiedadesTSGC.BusquedaAcentosInsensitivo OrElse Configuracion.BusquedaAcentosInsensitivo Then
                AddHandler Me.CustomRowFilter, AddressOf MyGridControl_CustomRowFilter
            End If

            Me.ConSeleccion = True
            If Not Me.View Is Nothing Then
                'El menu de poder ocultar columnas habilitadas
                If Me.View.GetType Is GetType(DevExpress.Xpf.Grid.TableView) Then CType(Me.View, DevExpress.Xpf.Grid.TableView).AllowFixedColumnMenu = True
                'Modos de búsqueda si aplica
                If Configuracion.ModoBusquedaAND Then Me.View.SearchPanelParseMode = SearchPanelParseMode.And
                'Posición del panel de búsqueda
                CType(Me.View, GridViewBase).SearchPanelPosition = SearchPanelPosition.Left
            End If
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the default search match for each row while a search string exists. The search text
    ''' and each visible column's display text are lowercased and stripped of accents, the search is
    ''' split on spaces, and the row is shown if any token appears in any visible column. Searching
    ''' "jose garcia" shows a row whose name column displays "José", because the token "jose"
    ''' matches.
    ''' </summary>
    Private Sub MyGridControl_CustomRowFilter(sender As Object, e As RowFilterEventArgs)
        Dim myGrid = TryCast(sender, DevExpress.Xpf.Grid.GridControl)
        If myGrid.ItemsSource Is Nothing Then Exit Sub
        If Not myGrid Is Nothing Then
            Dim searchText As String = myGrid.View.SearchString.NothingAVacio
            ' With an empty search e.Handled stays False, so the grid applies its own filtering to
            ' the row.
            If searchText = "" Then Exit Sub
            Dim searchTokens As String() = RemoveDiacriticsCustom(searchText.ToLowerInvariant()).Split(" ")
            ' Starting hidden and marked handled means the grid takes only this handler's result,
            ' so the row stays hidden unless a token matches below.
            e.Visible = False
            e.Handled = True
            For Each column As GridColumn In myGrid.Columns
                ' Display text rather than the raw value is compared, so formatted numbers and
                ' dates match what the user sees; a Nothing display text becomes an empty string.
                Dim cellValue As String = RemoveDiacriticsCustom(If(column.ActualEditSettings.GetDisplayText(myGrid.GetCellValueByListIndex(e.ListSourceRowIndex, column.FieldName), True), "").ToLowerInvariant())
                If column.Visible Then
                    For Each token As String In searchTokens
                        If cellValue.Contains(token) Then
                            e.Visible = True
                            Exit For
                        End If
                    Next
                    ' Stops scanning columns at the first match, since one matching token is
                    ' enough.
                    If e.Visible Then Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Decomposes text into base letters plus combining marks (FormD), drops the NonSpacingMark
    ''' characters and recomposes (FormC), so "Ñandú" becomes "Nandu".
    ''' </summary>
    Private Shared Function RemoveDiacriticsCustom(text As String) As String
        Dim normalizedText As String = text.Normalize(NormalizationForm.FormD)
        Dim matching As IEnumerable(Of Char) = normalizedText.
              Where(Function(ch) (UnicodeCategory.NonSpacingMark <> CharUnicodeInfo.GetUnicodeCategory(ch)))
        Return String.Concat(matching).
            Normalize(NormalizationForm.FormC)
    End Function
    ''' <summary>
    ''' Desactiva la capacidad de multiselección de un Grid
    ''' </summary>
    Public Sub DeshabilitaSeleccionMultiple()
        RemoveHandler Me.SelectionChanged, AddressOf Me.MyGridControl_SelectionChanged
        RemoveHandler Me.EndGrouping, AddressOf Me.MyGridControl_EndGrouping
        RemoveHandler Me.StartGrouping, AddressOf Me.MyGridControl_StartGrouping
        ' With ConSeleccion False, ApplyFilter takes the plain base path and no longer reselects
        ' stored rows.
        Me.ConSeleccion = False
    End Sub


    ''' <summary>
    ''' Records the selection state of every data row the grid can reach, rebuilds
    ''' ElementosSeleccionados from the whole stored table, then raises SeleccionCambiada. Rows
    ''' removed by a filter are not reached, so their stored state is kept and, if selected, they
    ''' remain in ElementosSeleccionados. Exceptions are written to the debug output and swallowed.
    ''' </summary>
    Friend Sub MyGridControl_SelectionChanged(ByVal sender As Object, ByVal e As GridSelectionChangedEventArgs)
        Try
            If Not Me.ConSeleccion Then Exit Sub
            If Me.updateLocker.IsLocked = True Then Exit Sub
            ' Includes rows inside collapsed groups, which are not visible rows but still belong
            ' to the selection.
            Dim l = Me.GetDataRowHandles
            For i As Integer = 0 To l.Count - 1
                Dim t = l.Item(i)
                ' Stored by list index rather than row handle, because row handles change when
                ' rows are sorted, grouped or filtered.
                Me.selection(Me.GetListIndexByRowHandle(t)) = Me.View.IsRowSelected(t)
            Next
            ' BeginUpdate and EndUpdate around the clear and refill let listeners see one change
            ' instead of one per row.
            Me.ElementosSeleccionados.BeginUpdate()
            Me.ElementosSeleccionados.Clear()
            Dim enumerator As System.Collections.IEnumerator
            Try
                enumerator = Me.OrderedSelection.GetEnumerator()
                Do While enumerator.MoveNext()
                    Dim row As Integer = CInt(enumerator.Current)
                    If CBool(Me.selection(row)) Then
                        Me.ElementosSeleccionados.Add(Me.GetRowByListIndex(row))
                    End If
                Loop
            Finally
                If TypeOf enumerator Is IDisposable Then
                    TryCast(enumerator, IDisposable).Dispose()
                End If
            End Try
            Me.ElementosSeleccionados.EndUpdate()
            ' The cast expects the sender to be a tsGridControl; any other sender throws and lands
            ' in the Catch below.
            RaiseEvent SeleccionCambiada(CType(sender, tsGridControl), e)
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Only a TableView with the checkbox selector column goes through the locked reselect path;
    ''' every other case, and any grid with tracking off, calls the base filter directly.
    ''' </summary>
    Protected Overrides Sub ApplyFilter(checkFilterEnabled As Boolean, Optional skipIfFilterEquals As Boolean = False)
        If Me.ConSeleccion = True Then

            If TypeOf Me.View Is TableView AndAlso CType(Me.View, TableView).ShowCheckBoxSelectorColumn Then
                ' The filter runs inside the lock so the selection changes it causes do not
                ' overwrite stored states. The stored rows are then reselected. This path
                ' applies only when View is a TableView.
                Me.updateLocker.DoLockedAction(Sub()
                                                   MyBase.ApplyFilter(checkFilterEnabled, skipIfFilterEquals)

                                                   MyBase.BeginSelection()
                                                   Dim enumerator As System.Collections.IEnumerator
                                                   Try
                                                       enumerator = Me.OrderedSelection.GetEnumerator()
                                                       Do While enumerator.MoveNext()
                                                           Dim row As Integer = CInt(enumerator.Current)
                                                           If CBool(Me.selection(row)) Then
                                                               MyBase.SelectItem(MyBase.GetRowHandleByListIndex(row))
                                                           End If
                                                       Loop
                                                   Finally
                                                       If TypeOf enumerator Is IDisposable Then
                                                           TryCast(enumerator, IDisposable).Dispose()
                                                       End If
                                                   End Try
                                                   MyBase.EndSelection()
                                               End Sub)
            Else
                MyBase.ApplyFilter(checkFilterEnabled, skipIfFilterEquals)
            End If
        Else
            MyBase.ApplyFilter(checkFilterEnabled, skipIfFilterEquals)
        End If
    End Sub
    ''' <summary>
    ''' Returns the handles of all data rows reachable from the visible rows: visible data rows
    ''' directly, plus the data rows under each collapsed group. Expanded groups are skipped because
    ''' their children already appear as visible rows, so no row is listed twice.
    ''' </summary>
    Public Function GetDataRowHandles() As List(Of Integer)
        Dim result As New List(Of Integer)()

        For i As Integer = 0 To MyBase.VisibleRowCount - 1
            Dim rowHandle As Integer = MyBase.GetRowHandleByVisibleIndex(i)
            If MyBase.IsGroupRowHandle(rowHandle) Then
                If Not MyBase.IsGroupRowExpanded(rowHandle) Then
                    result.AddRange(Me.GetDataRowHandlesInGroup(rowHandle))
                End If
            Else
                result.Add(rowHandle)
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Walks a group's children depth first and descends into nested groups, so a collapsed group
    ''' with subgroups yields every data row below it.
    ''' </summary>
    Public Function GetDataRowHandlesInGroup(ByVal groupRowHandle As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)()

        For i As Integer = 0 To MyBase.GetChildRowCount(groupRowHandle) - 1
            Dim rowHandle As Integer = MyBase.GetChildRowHandle(groupRowHandle, i)
            If MyBase.IsGroupRowHandle(rowHandle) Then
                result.AddRange(Me.GetDataRowHandlesInGroup(rowHandle))
            Else
                result.Add(rowHandle)
            End If
        Next
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Returns the current ElementosSeleccionados instance; a new ItemsSource replaces that
    ''' collection, so a caller holding the old reference stops seeing updates.
    ''' </summary>
    Public ReadOnly Property MySelectedItems As IList
        Get
            Return ElementosSeleccionados
        End Get
    End Property

#Region "Tipos de Vistas"

    ' Constructores 
    Public Sub New(ByVal dcoe As IDataControlOriginationElement)
        MyBase.New(dcoe)

        ' Both constructors set the same initial state; ConSeleccion stays False until
        ' OnInitialized runs.
        Me.PropiedadesTS = New PropiedadesTS
        Me.PropiedadesTSGC = New PropiedadesTSGC

        Me.selection = New System.Collections.Hashtable
        Me.updateLocker = New DevExpress.Xpf.Core.Locker
        Me.ConSeleccion = False

    End Sub
    Public Sub New()

        Me.PropiedadesTS = New PropiedadesTS
        Me.PropiedadesTSGC = New PropiedadesTSGC

        Me.selection = New System.Collections.Hashtable
        Me.updateLocker = New DevExpress.Xpf.Core.Locker
        Me.ConSeleccion = False

    End Sub

    ''' <summary>
    ''' Looks the field up in the data provider's column list and returns Nothing when the provider
    ''' has no column under that field name.
    ''' </summary>
    Public Function GetColumnType(column As GridColumn) As Type
        Dim columnInfo = MyBase.DataProviderBase.Columns(column.FieldName)
        If columnInfo Is Nothing Then Return Nothing
        Return columnInfo.Type
    End Function
    ''' <summary>
    ''' Establece el FilterPopupMode según el tipo de los datos del Grid
    ''' </summary>
    ''' <param name="gr"></param>
    Public Shared Sub EstableceFilterPopupModePredeterminados(ByVal gr As tsGridControl)
        ' Runs once per grid: the flag is set only after a data source exists, so a call made
        ' while ItemsSource is Nothing can be repeated later.
        If gr.PopupFilterModeInicializado Then Exit Sub
        If gr.ItemsSource Is Nothing Then Exit Sub

        gr.PopupFilterModeInicializado = True

        For Each x As GridColumn In gr.Columns

            Dim tipo As Type = gr.GetColumnType(x)

            ' Text, integer and double columns get a checked list of values and date columns get
            ' the Excel-style popup; other types, and a Nothing type, keep their current mode.
            Select Case tipo
                Case GetType(String), GetType(System.Int32), GetType(Int32?), GetType(Double), GetType(Double?)
                    x.FilterPopupMode = FilterPopupMode.CheckedList
                Case GetType(Date), GetType(DateTime), GetType(Date?), GetType(DateTime?)
                    x.FilterPopupMode = FilterPopupMode.Excel
            End Select

        Next

    End Sub
    ''' <summary>
    ''' Applies the popup modes for the new source and gives ElementosSeleccionados a fresh, empty
    ''' collection, so items of the old source are no longer reported as selected.
    ''' </summary>
    Private Sub tsGridControl_ItemsSourceChanged(sender As Object, e As ItemsSourceChangedEventArgs) Handles Me.ItemsSourceChanged
        EstableceFilterPopupModePredeterminados(CType(sender, tsGridControl))
        Me.ElementosSeleccionados = New DevExpress.Xpf.Core.ObservableCollectionCore(Of Object)
    End Sub

    ''' <summary>
    ''' Maps the flag to the grid's SelectionMode: True gives MultipleRow, False gives None. The
    ''' select-all and clear keys in PreviewKeyDown also check this flag.
    ''' </summary>
    Public Property SeleccionMultiple As Boolean
        Get
            Return _SeleccionMultiple
        End Get
        Set(value As Boolean)
            _SeleccionMultiple = value
            If value = True Then
                Me.SelectionMode = DevExpress.Xpf.Grid.MultiSelectMode.MultipleRow
            Else
                Me.SelectionMode = MultiSelectMode.None
            End If
        End Set
    End Property
    Private Property _SeleccionMultiple As Boolean
    ''' <summary>
    ''' Numpad plus selects all rows and numpad minus clears the selection, both only while
    ''' SeleccionMultiple is set. Left Ctrl+N moves to the next row and focuses the first column;
    ''' that key is not marked handled, so it continues its normal routing.
    ''' </summary>
    Private Sub tsGridControl_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        Select Case e.Key
            Case Key.Add
                If _SeleccionMultiple Then
                    Me.SelectAll()
                    e.Handled = True
                End If
            Case Key.Subtract
                If Me._SeleccionMultiple Then
                    Me.UnselectAll()
                    e.Handled = True
                End If
            Case Key.N
                If e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
                    Me.View.MoveNextRow()
                    ' Columns.Item(0) requires the grid to have at least one column.
                    Me.CurrentColumn = Me.Columns.Item(0)
                End If

        End Select
    End Sub

#End Region

#Region "Propiedades Extendidas"
    Public Property PropiedadesTS As PropiedadesTS
    Public Property PropiedadesTSGC As PropiedadesTSGC
#End Region

#Region "SoloLectura"
    ''' <summary>
    ''' Makes every column editable or not: columns without a CellTemplate use ReadOnly, templated
    ''' ones use AllowEditing. Button editors get their default and extra buttons disabled, and the
    ''' first context menu item, when there is one, is enabled only when editing is allowed.
    ''' </summary>
    Public Sub EstableceSoloLectura(Optional ByVal SoloLectura As Boolean = True)
        For Each xx As GridColumn In Me.Columns
            If xx.CellTemplate Is Nothing Then
                xx.ReadOnly = SoloLectura
            Else
                xx.AllowEditing = If(SoloLectura, DevExpress.Utils.DefaultBoolean.False, DevExpress.Utils.DefaultBoolean.True)
            End If

            Dim ex As Settings.ButtonEditSettings = TryCast(xx.EditSettings, Settings.ButtonEditSettings)
            If Not ex Is Nothing Then
                ex.AllowDefaultButton = Not SoloLectura
                For Each y As ButtonInfoBase In ex.Buttons
                    y.IsEnabled = Not SoloLectura
                Next
            End If
        Next

        If Not Me.ContextMenu Is Nothing AndAlso Me.ContextMenu.HasItems Then
            ' Items(0) is converted to MenuItem, so the first menu entry is expected to be a
            ' MenuItem.
            Dim PrimerElementoMenu As MenuItem = Me.ContextMenu.Items(0)
            PrimerElementoMenu.IsEnabled = Not SoloLectura
        End If


    End Sub
    ''' <summary>
    ''' Restores each column's own editability after EstableceSoloLectura. The type check is exact,
    ''' so only columns whose type is precisely tsGridColumn use their SoloLectura flag; other
    ''' columns without a CellTemplate become editable and other templated columns become
    ''' non-editable.
    ''' </summary>
    Public Sub ReEstableceValoresDefectoSoloLectura()
        For Each xx As GridColumn In Me.Columns
            If xx.CellTemplate Is Nothing Then

                If xx.GetType Is GetType(tsGridColumn) Then
                    ' The button editor's buttons then follow the ReadOnly value just restored.
                    CType(xx, tsGridColumn).ReadOnly = CType(xx, tsGridColumn).SoloLectura
                    Dim ex As Settings.ButtonEditSettings = TryCast(xx.EditSettings, Settings.ButtonEditSettings)
                    If Not ex Is Nothing Then
                        ex.AllowDefaultButton = Not xx.ReadOnly
                        For Each y As ButtonInfoBase In ex.Buttons
                            y.IsEnabled = Not xx.ReadOnly
                        Next
                    End If
                Else
                    xx.ReadOnly = False
                End If
            Else
                If xx.GetType Is GetType(tsGridColumn) Then
                    If CType(xx, tsGridColumn).SoloLectura Then
                        If xx.CellTemplate Is Nothing Then
                            xx.ReadOnly = True
                        Else
                            xx.AllowEditing = DevExpress.Utils.DefaultBoolean.False
                        End If
                        Dim ex As Settings.ButtonEditSettings = TryCast(xx.EditSettings, Settings.ButtonEditSettings)
                        If Not ex Is Nothing Then
                            ex.AllowDefaultButton = False
                            For Each y As ButtonInfoBase In ex.Buttons
                                y.IsEnabled = False
                            Next
                        End If
                    Else
                        xx.AllowEditing = DevExpress.Utils.DefaultBoolean.True
                        Dim ex As Settings.ButtonEditSettings = TryCast(xx.EditSettings, Settings.ButtonEditSettings)
                        If Not ex Is Nothing Then
                            ex.AllowDefaultButton = True
                            For Each y As ButtonInfoBase In ex.Buttons
                                y.IsEnabled = True
                            Next
                        End If
                    End If
                Else
                    If xx.CellTemplate Is Nothing Then
                        xx.ReadOnly = True
                    Else
                        xx.AllowEditing = DevExpress.Utils.DefaultBoolean.False
                    End If
                End If
            End If
        Next


    End Sub
#End Region

#Region "Properties"
    Public Property NombreTablaBase As String
#End Region

#Region "Eventos"
    Public Event AntesEliminar(ByVal gc As tsGridControl, ByRef Cancelar As Boolean)
    Public Event DespuesEliminar(ByVal gc As tsGridControl)
    Public Event EnterPulsado()
    Public Event SeleccionCambiada(ByVal gc As tsGridControl, ByVal e As GridSelectionChangedEventArgs)
    Public Event AntesExportar(ByVal gc As tsGridControl, ByRef Cancelar As Boolean)
#End Region

#Region "Comandos"

#Region "ComandoDelegado"

    Public Property ComandoDelegado As DelegateCommand(Of Object)

#End Region

#End Region

#Region "Interface"

    ''' <summary>
    ''' Raises AntesExportar with Cancelar passed by reference, so a handler can set it to True; the
    ''' value left after the handlers run is returned, and with no handlers it is False.
    ''' </summary>
    Friend Function LanzaAntesExportar(ByVal gc As tsGridControl) As Boolean
        Dim Cancelar As Boolean
        RaiseEvent AntesExportar(gc, Cancelar)
        Return Cancelar
    End Function

    ''' <summary>
    ''' Same pattern as LanzaAntesExportar: True means a handler asked to cancel the deletion.
    ''' </summary>
    Friend Function LanzaAntesEliminar(ByVal gc As tsGridControl) As Boolean
        Dim Cancelar As Boolean
        RaiseEvent AntesEliminar(gc, Cancelar)
        Return Cancelar
    End Function

    Friend Function LanzaDespuesEliminar(ByVal gc As tsGridControl) As Boolean
        RaiseEvent DespuesEliminar(gc)
    End Function
    Friend Function LanzaEnterPulsado() As Boolean
        RaiseEvent EnterPulsado()
    End Function

#End Region

#Region "Propiedades de XAML"
    ''' <summary>
    ''' Shows the group panel of the view. Like TieneTotales, it is kept and applied to the
    ''' view on loading, because XAML sets it before the grid has its view.
    ''' </summary>
    Public Property TienePanelAgrupacion As Boolean?
    ''' <summary>
    ''' Shows the totals row of the view.
    ''' </summary>
    Public Property TieneTotales As Boolean?

    ''' <summary>
    ''' Applies the XAML-set group panel and totals flags once the view exists; an unset flag keeps
    ''' the view's own value, and views other than TableView are left unchanged.
    ''' </summary>
    Private Sub tsGridControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim tv = TryCast(View, TableView)
        If tv Is Nothing Then Exit Sub
        If TienePanelAgrupacion.HasValue Then tv.ShowGroupPanel = TienePanelAgrupacion.Value
        If TieneTotales.HasValue Then tv.ShowTotalSummary = TieneTotales.Value
    End Sub

    ''' <summary>
    ''' Attached flag of a paged view (the table view does not page: it stays as data).
    ''' </summary>
    Public Shared ReadOnly TienePaginadorProperty As DependencyProperty = DependencyProperty.RegisterAttached("TienePaginador", GetType(Boolean), GetType(tsGridControl))
    ''' <summary>
    ''' Reads the attached flag from any element; a Boolean registered without metadata defaults to
    ''' False.
    ''' </summary>
    Public Shared Function GetTienePaginador(d As DependencyObject) As Boolean
        Return d.GetValue(TienePaginadorProperty)
    End Function
    Public Shared Sub SetTienePaginador(d As DependencyObject, value As Boolean)
        d.SetValue(TienePaginadorProperty, value)
    End Sub

    ''' <summary>
    ''' Text of the search panel, bindable.
    ''' </summary>
    Public Shared ReadOnly BusquedaTextoProperty As DependencyProperty = DependencyProperty.Register("BusquedaTexto", GetType(String), GetType(tsGridControl),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) If CType(d, tsGridControl).View IsNot Nothing Then CType(d, tsGridControl).View.SearchString = e.NewValue))
    ''' <summary>
    ''' Setting this, directly or through a binding, copies the text into View.SearchString when the
    ''' grid has a view; bindings are two-way by default, so XAML needs no explicit Mode.
    ''' </summary>
    Public Property BusquedaTexto As String
        Get
            Return GetValue(BusquedaTextoProperty)
        End Get
        Set(value As String)
            SetValue(BusquedaTextoProperty, value)
        End Set
    End Property

#End Region

#Region "Implementaciones Sobrescribibles"

#End Region

End Class
