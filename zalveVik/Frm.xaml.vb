Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid

''' <summary>
''' Container of each application (quataLio): button bar, content panel, message panel
''' and animations. quataLio creates it in ConfiguraAplicacion and places it in its DocumentPanel.
''' </summary>
Public Class Frm

    Friend _Aplicacion As quataLio
    Private VentanaErrores As VentanaErr

    Public Sub New(Aplicacion As quataLio)
        InitializeComponent()
        _Aplicacion = Aplicacion
    End Sub

#Region "Botones"
    Public Sub btGuardar_ItemClick(sender As Object, e As ItemClickEventArgs)
        _Aplicacion.Guardar(sender, e)
    End Sub

    ''' <summary>
    ''' Guardar returns True when nothing was saved; the search opens only after saving.
    ''' </summary>
    Public Sub btGuardarYBuscar_ItemClick(sender As Object, e As ItemClickEventArgs)
        If Not _Aplicacion.Guardar(sender, e) Then _Aplicacion.LanzaGuardarYBuscarNuevoRegistro()
    End Sub

    Public Sub Nuevo(sender As Object, e As ItemClickEventArgs)
        _Aplicacion.LanzaBotonNuevoPulsado()
    End Sub

    Private Sub btEliminar_ItemClick(sender As Object, e As ItemClickEventArgs)
        _Aplicacion.Eliminar(sender, e)
    End Sub

    Public Sub btActualizar_ItemClick(sender As Object, e As ItemClickEventArgs)
        _Aplicacion.RefrescaUC()
    End Sub

    Public Sub btBuscar_ItemClick(sender As Object, e As ItemClickEventArgs)
        _Aplicacion.LanzaBuscarNuevoRegistro(False)
    End Sub

    ''' <summary>
    ''' With the box checked, the selection grid shows its multiple-selection column, and
    ''' Eliminar deletes the checked records.
    ''' </summary>
    Private Sub btSeleccionar_CheckedChanged(sender As Object, e As ItemClickEventArgs)
        Dim g = _Aplicacion.GridSeleccion
        If g Is Nothing Then Exit Sub
        Dim Marcado As Boolean = (btSeleccionar.IsChecked = True)
        g.SeleccionMultiple = Marcado
        Dim tv = TryCast(g.View, TableView)
        If tv IsNot Nothing Then tv.ShowCheckBoxSelectorColumn = Marcado
        If Not Marcado Then g.UnselectAll()
    End Sub

    Public Sub btImprimirPlantilla_ItemClick(sender As Object, e As ItemClickEventArgs)
        ImprimePlantilla(sender, e, False)
    End Sub

    Private Sub btPrevisualizaPlantilla_ItemClick(sender As Object, e As ItemClickEventArgs)
        ImprimePlantilla(sender, e, True)
    End Sub

    Private Sub ImprimePlantilla(sender As Object, e As ItemClickEventArgs, Previsualizar As Boolean)
        If bePlantilla.EditValue Is Nothing Then
            DXMessageBox.Show("Seleccione la plantilla a imprimir", "Atención")
        Else
            _Aplicacion.LanzaImprimirPlantilla(sender, e, bePlantilla.EditValue, Previsualizar)
        End If
    End Sub

    Private Sub btAcciones_ItemClick(sender As Object, e As ItemClickEventArgs)
        If beAcciones.EditValue Is Nothing Then
            DXMessageBox.Show("Seleccione la acción a ejecutar", "Atención")
        Else
            _Aplicacion.LanzaEjecutaAccion(sender, e, beAcciones.EditValue)
        End If
    End Sub

    ''' <summary>
    ''' Exports the selection grid (or the first grid) to Excel: only the checked records
    ''' when selection is active, otherwise the whole view.
    ''' </summary>
    Private Sub btExportar_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim g As tsGridControl = If(_Aplicacion.GridSeleccion, _Aplicacion.Lineas.FirstOrDefault)
            If g Is Nothing OrElse g.LanzaAntesExportar(g) Then Exit Sub
            Dim sfd As New Microsoft.Win32.SaveFileDialog With {.Filter = "Fichero Excel (*.xlsx)|*.xlsx", .DefaultExt = ".xlsx",
                .FileName = (g.NombreTablaBase & " Exportacion.xlsx").Trim}
            If sfd.ShowDialog Then
                If btSeleccionar.IsChecked = True AndAlso g.ElementosSeleccionados?.Count > 0 Then
                    Utilidades.Varias.IEnumerableAExcel(g.ElementosSeleccionados.AsEnumerable, sfd.FileName)
                Else
                    CType(g.View, TableView).ExportToXlsx(sfd.FileName)
                End If
                Process.Start(New ProcessStartInfo(sfd.FileName) With {.UseShellExecute = True})
            End If
        Catch ex As Exception
            _Aplicacion.DelegadoErrorNoControlado?.Invoke(_Aplicacion, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Help receives the full type name of the application, the same code as the layout.
    ''' </summary>
    Private Sub btAyuda_ItemClick(sender As Object, e As ItemClickEventArgs)
        _Aplicacion.DelegadoAyuda?.Invoke(_Aplicacion.GetType().ToString())
    End Sub
#End Region

#Region "Diseño de rejillas"
    ''' <summary>
    ''' Layout of all the grids of the application, as DiseñoRejillas serialized to UTF-16 text.
    ''' A grid without an Id takes its name, or "tsRejilla-n" by its position.
    ''' </summary>
    Public Function ObtieneDiseñoActual() As Byte()
        Dim DR As New DiseñoRejillas
        Dim num = 0
        For Each g In _Aplicacion.Lineas
            num += 1
            If String.IsNullOrEmpty(g.PropiedadesTS.Id) Then g.PropiedadesTS.Id = If(g.Name <> "", g.Name, "tsRejilla-" & num.ToString)
            Dim ms As New IO.MemoryStream
            g.SaveLayoutToStream(ms)
            DR.Rejillas.Add(New DiseñoRejilla With {.Id = g.PropiedadesTS.Id, .Diseño = ms.ToArray})
        Next
        Return Text.Encoding.Unicode.GetBytes(renveVik.Utilidades.Serializar(DR))
    End Function

    Private Sub btGuardarDiseño_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim Descripcion As String = ""
            Dim TodosUsuarios As Boolean = False
            _Aplicacion.DelegadoDiseño.Invoke(_Aplicacion.Contexto, OperacionDiseñoEnum.Guardar, _Aplicacion.GetType().ToString(), Descripcion, TodosUsuarios, ObtieneDiseñoActual())
            IniciaAnimacion("Diseño guardado", Colors.Black)
        Catch ex As Exception
            _Aplicacion.DelegadoErrorNoControlado?.Invoke(_Aplicacion, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the layout the grids had before the saved one was applied.
    ''' </summary>
    Private Sub btDiseñoOriginal_ItemClick(sender As Object, e As ItemClickEventArgs)
        If _Aplicacion.DiseñoOriginal Is Nothing Then Exit Sub
        Dim DR As DiseñoRejillas = renveVik.Utilidades.Deserializar(Text.Encoding.Unicode.GetString(_Aplicacion.DiseñoOriginal), GetType(DiseñoRejillas))
        For Each g In _Aplicacion.Lineas
            Dim ldr = DR.Rejillas.FirstOrDefault(Function(o) o.Id = g.PropiedadesTS.Id)
            If ldr IsNot Nothing Then g.RestoreLayoutFromStream(New IO.MemoryStream(ldr.Diseño))
        Next
    End Sub
#End Region

#Region "Animaciones"
    ''' <summary>
    ''' Shows a notice that appears and fades away. In red, with pending errors, it also opens the
    ''' errors window next to the application.
    ''' </summary>
    Public Sub IniciaAnimacion(Texto As String, Color As Color)
        tbAnimacion.Text = Texto
        tbAnimacion.Foreground = New SolidColorBrush(Color)
        CType(FindResource("sbAnimacion"), Storyboard).Begin(Me)
        If Color = Colors.Red AndAlso _Aplicacion.ErroresValidacion IsNot Nothing AndAlso _Aplicacion.ErroresValidacion.Count > 0 AndAlso Window.GetWindow(Me) IsNot Nothing Then
            If VentanaErrores Is Nothing Then
                VentanaErrores = New VentanaErr With {.propietario = Me}
                VentanaErrores.Show()
            End If
            VentanaErrores.MostrarYOcultarVentana()
        End If
    End Sub

    ''' <summary>
    ''' Notice that blinks endlessly (superuser mode).
    ''' </summary>
    Public Sub IniciaAnimacionBlink(Texto As String, Color As Color)
        tbAnimacionBlink.Text = Texto
        tbAnimacionBlink.Foreground = New SolidColorBrush(Color)
        CType(FindResource("sbAnimacionBlink"), Storyboard).Begin(Me, True)
    End Sub

    Private Sub Frm_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If VentanaErrores IsNot Nothing Then VentanaErrores.Close()
        VentanaErrores = Nothing
    End Sub
#End Region

End Class
