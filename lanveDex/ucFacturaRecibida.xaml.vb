' Edits one received supplier invoice in a WPF user control. The invoice is loaded as a new
' record, as an existing record, or rebuilt read-only from change-log snapshots. The field ra
' holds the invoice and is also the DataContext, and bd is the context every query uses, so
' ObtieneBD must run before EstableceDCPrincipal, which in turn must set ra before
' EstableceDataContextSecundarios reads its lines. Grid and field events keep tax bases, VAT
' quotas, IRPF and totals current. Saving runs ap_AntesGuardar for validation and defaults, then
' ap_DespuesGuardar reloads the saved record; templates can be printed and files attached to each
' invoice.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports bdFactu.dbcontext
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports renveVik
Imports renveVik.Extensiones
Imports zalveVik

Public Class ucFacturaRecibida

    ''' <summary>
    ''' Context created in ObtieneBD; every lookup and load in this control queries it.
    ''' </summary>
    Private bd As bdFactu.tscFactu
    ''' <summary>
    ''' Nothing means a new invoice. It is set by the constructor, cleared when a new record is
    ''' forced, and set to the saved id after each save.
    ''' </summary>
    Friend _idFactura As Integer?
    ''' <summary>
    ''' Filled in EstableceDataContextSecundarios; the product combo, the picker dialog and the
    ''' price lookup all read it, so they need that method to have run.
    ''' </summary>
    Private lProductos As List(Of productos)
    ''' <summary>
    ''' VAT enumeration rows loaded at the start of EstableceDCPrincipal. ValorNumerico1 is the rate
    ''' copied onto detail lines, and the list is ordered by ValorNumerico2.
    ''' </summary>
    Private ivas As List(Of enumeraciones)
    ''' <summary>
    ''' When set, the control shows a change-log snapshot of the invoice instead of the live record.
    ''' </summary>
    Friend idLog As Integer?

    ''' <summary>
    ''' Invoice being shown. EstableceDCPrincipal assigns it and makes it the DataContext, so
    ''' handlers that read DataContext get this same object.
    ''' </summary>
    Private ra As facturasrecibidas

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucFacturasRecibidas)
    End Sub
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Try
            ' Products are sorted first; the next filter keeps only active products plus any
            ' retired product already used on a line, so existing lines still show their product.
            lProductos = (From x In bd.productos Order By x.Descripcion).ToList
            Dim idProductos() = (From x In ra.detallesfacturasrecibidas Select x.idProducto).ToArray
            lProductos = lProductos.Where(Function(x) x.FechaBaja Is Nothing OrElse idProductos.Contains(x.idProducto)).ToList
            cbProducto.ItemsSource = lProductos
            cbIva.ItemsSource = ivas
            ' Turns the document-type enum into description/value pairs and sorts them by
            ' description for the combo.
            cbTipoDocumento.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(documentosfacturasrecibidas.TipoDocumentoFacturaEnum)).OrderBy(Function(x) x.Descripcion)
            cbCategoria.ItemsSource = (From x In bd.enumeraciones Where x.idGrupoEnumeracionNavigation.Grupo = "CATFR" Order By x.Descripcion).ToList
            Dim lp = Comun.ObtienePlantillas(bd, {"GRUPLA.FACREC"}, False)
            ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = lp
            If lp.Count > 0 Then
                ' Preselects the first invoice template so printing has a default.
                ContenedorAplicacion.bePlantilla.EditValue = lp.First.idPlantilla
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Three paths: with idLog it rebuilds the invoice from log snapshots and returns Detalle; with
    ''' FuerzaNuevo or no id it creates a blank invoice and returns Nuevo; otherwise it loads the
    ''' invoice by id and returns Detalle.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim EstadoResultante As EstadosAplicacion
        ivas = (From x In bd.enumeraciones Where x.idGrupoEnumeracionNavigation.Grupo = "PIVA" Order By x.ValorNumerico2).ToList
        If idLog IsNot Nothing Then
            Try
                Dim lo = (From x In bd.logs Where x.idLog = idLog).First
                ' The log row holds the serialized invoice. Related data sits in other log rows
                ' whose idRelacionado is this log's id, each told apart by its Aplicacion text.
                ra = renveVik.Utilidades.DeserializarSinErrores(lo.Log, GetType(facturasrecibidas))
                If ra.idUsuario IsNot Nothing Then
                    ' The snapshot stores only the user id, so the user entity is reattached from
                    ' the database to display it.
                    ra.idUsuarioNavigation = (From x In bd.usuarios Where x.idUsuario = ra.idUsuario.Value).FirstOrDefault
                End If
                Dim loc = (From x In bd.logs Where x.idRelacionado = lo.idLog AndAlso x.Aplicacion = "DETALLESFACTURASRECIBIDAS").FirstOrDefault
                If loc IsNot Nothing Then
                    Dim a = renveVik.Utilidades.DeserializarSinErrores(loc.Log, GetType(List(Of detallesfacturasrecibidas)))
                    For Each d In a
                        ra.detallesfacturasrecibidas.Add(d)
                    Next
                End If
                loc = (From x In bd.logs Where x.idRelacionado = lo.idLog AndAlso x.Aplicacion = "MOVIMIENTOSCAJA_FR").FirstOrDefault
                If loc IsNot Nothing Then
                    Dim a = renveVik.Utilidades.DeserializarSinErrores(loc.Log, GetType(List(Of movimientoscaja)))
                    For Each d In a
                        ra.movimientoscaja.Add(d)
                    Next
                End If
                loc = (From x In bd.logs Where x.idRelacionado = lo.idLog AndAlso x.Aplicacion = "ENTIDADES").FirstOrDefault
                If loc IsNot Nothing Then
                    Dim p As entidades = renveVik.Utilidades.DeserializarSinErrores(loc.Log, GetType(entidades))
                    ra.idProveedorNavigation = p
                    Me.lgDatosProveedor.DataContext = ra.idProveedorNavigation
                End If
                loc = (From x In bd.logs Where x.idRelacionado = lo.idLog AndAlso x.Aplicacion = "FICHEROS").FirstOrDefault
                If loc IsNot Nothing Then
                    Dim f As ficheros = renveVik.Utilidades.DeserializarSinErrores(loc.Log, GetType(ficheros))
                    ra.idFicheroNavigation = f
                End If
                ' Any failure while rebuilding is rethrown with the log id in the message, keeping
                ' the original exception as inner exception.
                EstadoResultante = EstadosAplicacion.Detalle
            Catch ex As Exception
                Throw New Exception($"No ha sido posible mostrar el registro del cambio (id {idLog.Value.ToString()}).", ex)
            End Try
        Else
            If FuerzaNuevo OrElse _idFactura Is Nothing Then
                ra = New facturasrecibidas
                ra.FechaFactura = DateOnly.FromDateTime(Today)
                ' Clears the id so a forced new record is not reloaded as the old invoice on a
                ' later refresh.
                _idFactura = Nothing
                ra.FechaRegistro = DateOnly.FromDateTime(Today)
                EstadoResultante = EstadosAplicacion.Nuevo
                Me.lgDatosProveedor.DataContext = ra.idProveedorNavigation
            Else
                ra = (From x In bd.facturasrecibidas Where x.idFactura = _idFactura).First
                EstadoResultante = EstadosAplicacion.Detalle
                Me.lgDatosProveedor.DataContext = ra.idProveedorNavigation
            End If
        End If
        cbIva.ItemsSource = ivas
        ' ToList loads the company's cash boxes first, so the second filter, which checks this
        ' invoice's receipts in memory, runs on the client. Boxes that are retired but already
        ' used by a receipt stay selectable.
        Dim c = (From x In bd.cajas Where x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa).ToList.Where(Function(x) x.FechaBaja Is Nothing OrElse ra.movimientoscaja.Any(Function(y) y.idCaja = x.idCaja)).OrderBy(Function(x) x.Descripcion).ToList
        cbCaja.ItemsSource = c
        ' AndAlso binds tighter than OrElse, so this lists active suppliers plus the invoice's
        ' current supplier entity even if it is retired or no longer a supplier.
        cbRazonSocial.ItemsSource = (From x In bd.entidades Where x.EsProveedor AndAlso x.FechaBaja Is Nothing OrElse x.idEntidad = ra.idProveedor).ToList
        Me.gcDetalle.ItemsSource = ra.detallesfacturasrecibidas
        Me.gcRecibos.ItemsSource = ra.movimientoscaja
        Me.gcDocumentos.ItemsSource = ra.documentosfacturasrecibidas
        ' Change history of this invoice: log rows whose id equals idFactura under the
        ' FACTURASRECIBIDAS application.
        Me.gcLogs.ItemsSource = (From x In bd.logs Where x.id = ra.idFactura AndAlso x.Aplicacion = "FACTURASRECIBIDAS").ToList
        Me.DataContext = ra
        Return EstadoResultante
    End Function
    Public Overrides Function ObtieneBD() As ItsContexto
        ' Creates a new context on every call and keeps it in bd, replacing any previous one.
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, True, "FACTURASRECIBIDAS")
        Return bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "facturasrecibidas"
        End Get
    End Property

    ''' <summary>
    ''' Identifies the open record: the log id in log view, a fixed text for a new invoice, or the
    ''' invoice id read from DataContext otherwise.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If idLog IsNot Nothing Then
                Return "Gastos / Factura Proveedor R.C.:" & idLog.ToString
            Else
                If Estado = EstadosAplicacion.Nuevo Then
                    Return "Gastos / Factura Proveedor.Nuevo"
                Else
                    Dim f As facturasrecibidas = Me.DataContext
                    Return "Gastos / Factura Proveedor." & f.idFactura.ToString()
                End If
            End If

        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Gastos / Factura Proveedor"
        End Get
    End Property
    Sub New(Optional idFactura As Integer? = Nothing)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _idFactura = idFactura
    End Sub
    ''' <summary>
    ''' Caption and tag follow the same three cases as idRegistroAplicacionActual, using the invoice
    ''' number instead of the id.
    ''' </summary>
    Public Overrides Sub EstableceTitulo()
        If idLog IsNot Nothing Then
            Dim f As facturasrecibidas = Me.DataContext
            docpanel.Caption = "R.C. Gastos / Factura de Proveedor " & f.NumeroFactura
            docpanel.Tag = "R.C.  Gastos / Factura Recibida." & f.NumeroFactura
        Else
            If Estado = EstadosAplicacion.Detalle Then
                Dim f As facturasrecibidas = Me.DataContext
                docpanel.Caption = " Gastos / Factura de Proveedor " & f.NumeroFactura
                docpanel.Tag = " Gastos / Factura Recibida." & f.NumeroFactura
            Else
                docpanel.Caption = " Gastos / Factura de Proveedor Nueva"
                docpanel.Tag = " Gastos / FacturaRecibida.Nuevo"
            End If
        End If

    End Sub
    Public Overrides Function ObtienePermisos() As Permisos
        Dim p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
        ' Starts from the AP.ADMINISTRATIVOS permissions of the current user, then always turns
        ' off deletion for this screen.
        p.Eliminar = False
        Return p
    End Function

    Private Sub ap_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        ' Late-bound lookup of the editor's parent properties. When there are none, no
        ' field-specific check runs.
        Dim p As PropiedadesTS = sender.parent.propiedadests
        Try
            If Not p Is Nothing Then
                ' Removes the error from a previous validation of this field before checking it
                ' again, so a corrected value clears the message.
                ErroresValidacion.EliminaError("validando-" & p.NombreCampo)
                Dim ra As facturasrecibidas = Me.DataContext
                Select Case p.NombreCampo.ToLower
                    Case "idproveedor_nulable"
                        Dim idProveedor As Integer = CInt(e.Value)
                        ' Shows the chosen supplier's data as soon as the value validates, before
                        ' it is committed to the invoice.
                        Dim en = (From x In bd.entidades Where x.idEntidad = idProveedor).First
                        lgDatosProveedor.DataContext = en
                    Case Else


                End Select


            End If
        Catch ex As Exception
            ' Any exception becomes a critical error under the same per-field key, and the value
            ' is marked invalid.
            ev = New ErrorValidacion("validando-" & If(p Is Nothing, "", p.NombreCampo), sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try
    End Sub

    Private Sub ap_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' Copies the saved id so the refresh loads the stored invoice in detail mode instead of
        ' creating a new one.
        _idFactura = ra.idFactura
        RefrescaUC(False, False)
    End Sub
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim ra As facturasrecibidas = Me.DataContext
        Select Case Celda.Column.FieldName.ToLower
            ' Clicking a history row's idLog opens a second instance of this control in log mode
            ' for that snapshot.
            Case "idlog" ' Tiene que estar definido como hyperlink.
                Dim l As logs = gcLogs.CurrentItem
                Dim id As Integer = l.idLog
                Dim AP As New ucFacturaRecibida With {.idLog = l.idLog}
                FuncionesDinamicas.AbrirAP(AP, OtrosParametros)
            Case Else

        End Select

    End Sub
    Private Sub ap_EstadoCambiado(EstadoAnterior As EstadosAplicacion, EstadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosAplicacion.Detalle
                Dim ra As facturasrecibidas = Me.DataContext
        End Select
        If idLog IsNot Nothing Then
            EstableceSoloLectura(False) ' Forzamos que en modo log siempre sea solo lectura.
        End If
        ' Reapplies the state of the VAT quota editors after every state change.
        EstableceSoloLecturaCI()
    End Sub

    ''' <summary>
    ''' Busca un producto y lo asigna a la línea actual del detalle.
    ''' </summary>
    Private Sub BiBuscarProducto_Click(sender As Object, e As RoutedEventArgs)
        If tvDetalle.ActiveEditor Is Nothing Then
            ' If no cell editor is open, one is queued at Render priority so it opens after the
            ' current event has been handled.
            Dispatcher.BeginInvoke(New Action(Sub() tvDetalle.ShowEditor(False)), System.Windows.Threading.DispatcherPriority.Render)
        End If
        Dim dx As New dxwProductos(lProductos, False)
        If dx.ShowDialog Then
            If gcDetalle.CurrentItem Is Nothing Then
                ' With no focused line, a new row is added for the product to go into.
                tvDetalle.AddNewRow(False)
            End If
            Dim d As detallesfacturasrecibidas = gcDetalle.CurrentItem
            Dim producto = (From x In lProductos Where x.idProducto = dx.idProducto).First
            d.idProducto = producto.idProducto
            If tvDetalle.ActiveEditor IsNot Nothing Then
                ' Writes the product to both the row and the open editor so that PostEditor, which
                ' pushes the editor value back into the row, keeps the chosen product.
                tvDetalle.ActiveEditor.EditValue = producto.idProducto
            End If
            tvDetalle.PostEditor()
            tvDetalle.CloseEditor()
            gcDetalle.RefreshRow(tvDetalle.FocusedRowHandle) ' Sino, el botón solo no funciona.
        End If
    End Sub


    ''' <summary>
    ''' Gathers all errors first; if any exist they are returned and the save is cancelled,
    ''' otherwise child rows and derived fields are filled before saving.
    ''' </summary>
    Private Sub ap_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        ra.idUsuario = bdFactu.db.Utilidades.idUsuario
        Dim h As New Hashtable
        If ra.detallesfacturasrecibidas.Count = 0 Then
            h.Add("ALMACENAR-DETALLE_OBLIGATORIO", "Es obligatorio introducir al menos un artículo")
        End If
        ' Same invoice number for the same supplier under a different invoice id counts as a
        ' duplicate.
        If (From x In bd.facturasrecibidas Where x.NumeroFactura = ra.NumeroFactura AndAlso x.idProveedor = ra.idProveedor AndAlso x.idFactura <> ra.idFactura).Any Then
            h.Add("ALMACENAR-YA-EXISTE-OTRA-FACTURA", "Ya existe esta factura del mismo cliente registrada")
        End If
        If ra.TotalFactura = 0 Then
            h.Add("ALMACENAR-IMPORTE_0", "El total de la factura no puede ser 0")
        End If
        ' Compares magnitudes so negative invoices are checked too: a total of -100 with -120 paid
        ' fails because 120 > 100.
        If Math.Abs(ra.ImportePagado) > Math.Abs(ra.TotalFactura) Then
            h.Add("ALMACENAR-IMPORTE_PAGADO_SUPERIOR", "El importe pagado de los recibos no puede superar al total de la factura")
        End If
        If h.Count > 0 Then
            MensajesError = h
            Cancelar = True
        Else
            For Each m In ra.movimientoscaja
                ' Every receipt of this invoice is saved as RECIBO_PROVEEDOR, overwriting any other value.
                m.Tipo = TipoMovimientoEnum.RECIBO_PROVEEDOR
                If m.idUsuario Is Nothing Then
                    m.idUsuario = bdFactu.db.Utilidades.idUsuario
                End If
            Next
            For Each d In ra.documentosfacturasrecibidas
                If d.idUsuario Is Nothing Then
                    d.idUsuario = bdFactu.db.Utilidades.idUsuario
                End If
            Next
            ' A fully paid invoice takes the date of its latest receipt as payment date; any
            ' remaining balance clears the payment date.
            If ra.ImportePendiente = 0 Then
                ra.FechaPago = DateOnly.FromDateTime(ra.movimientoscaja.OrderByDescending(Function(x) x.Fecha).First.Fecha)
            Else
                ra.FechaPago = Nothing
            End If
            ' Without a second or third VAT rate, the matching base and quota are cleared so no
            ' stale amounts are stored.
            If ra.PorcentajeIVA2 Is Nothing Then
                ra.BaseImponible2 = Nothing
                ra.CuotaIVA2 = Nothing
            End If
            If ra.PorcentajeIVA3 Is Nothing Then
                ra.BaseImponible3 = Nothing
                ra.CuotaIVA3 = Nothing
            End If
        End If

    End Sub


    Private Sub tvDetalle_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvDetalle.CellValueChanged
        Try
            Dim dea As detallesfacturasrecibidas = e.Row
            Select Case e.Column.FieldName.ToLower
                Case "idproducto"
                    ' Choosing a product fills the price and default quantity; choosing a VAT type
                    ' copies that type's rate onto the line.
                    RellenaDatosProducto(dea)
                Case "idtipoiva"
                    Dim idTipo As Integer = CInt(e.Value)
                    dea.PorcentajeIVA = (From x In ivas Where x.idEnumeracion = idTipo).First.ValorNumerico1
            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub RellenaDatosProducto(dea As detallesfacturasrecibidas)


        Dim producto = (From x In lProductos Where x.idProducto = dea.idProducto).First
        ' Price is always replaced by the product cost; quantity is set to 1 only when still zero,
        ' so a quantity the user typed is kept.
        dea.Precio = producto.PrecioCosto
        If dea.Cantidad = 0 Then
            dea.Cantidad = 1
        End If
    End Sub

    ''' <summary>
    ''' Busca una entidad y la añade como proveedor.
    ''' </summary>
    Private Sub BiBuscarProveedor_Click(sender As Object, e As RoutedEventArgs)
        ' Runs only while the save button is enabled, so a read-only or log view cannot change the
        ' supplier.
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            Dim dx As New dxwEntidades(bd, False, True)

            If dx.ShowDialog Then
                Dim a As facturasrecibidas = Me.DataContext
                Dim r = (From x In bd.entidades Where x.idEntidad = dx.Entidad.idEntidad).First
                a.idProveedorNavigation = r
                ' Sets both the navigation and the id property, then points the supplier panel at
                ' the chosen entity.
                a.idProveedor_Nulable = r.idEntidad
                lgDatosProveedor.DataContext = r
            End If
        End If

    End Sub

    Private Sub ap_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer, Previsualizar As Boolean) Handles Me.ImprimirPlantilla
        Imprimir(idPlantilla, False, 1, Previsualizar)
    End Sub


    Private Sub Imprimir(idPlantilla As Integer, ImpresoraDefecto As Boolean, Copias As Integer, Previsualizar As Boolean)
        Dim idP = idPlantilla
        ' Reads the template file bytes and group code without tracking them in the context.
        Dim p = (From x In bd.plantillas.AsNoTracking Where x.idPlantilla = idP).Select(Function(x) New With {.Fichero = x.idFicheroNavigation.Fichero, .Tipo = x.idGrupoNavigation.Codigo}).FirstOrDefault
        Dim ListaFacturas As New List(Of facturasrecibidas)
        ' The printing routine takes a list, so the current invoice is wrapped as its only item.
        ListaFacturas.Add(ra)

        Informes.ImprimirPlantilla(bd, p.Fichero, ListaFacturas, ImpresoraDefecto, Copias)

    End Sub


    Private Sub tvDetalle_RowUpdated(sender As Object, e As DevExpress.Xpf.Grid.RowEventArgs) Handles tvDetalle.RowUpdated
        ' Any change to a line can change rates and bases, so the full calculation runs.
        CalculaTotales()

    End Sub
    Public Sub CalculaTotales()
        ' Up to three distinct VAT rates are collected from the lines in order of first
        ' appearance.
        Dim IVAs(2) As Double?

        Dim ra As facturasrecibidas = Me.DataContext
        For Each d In ra.detallesfacturasrecibidas.Where(Function(x) x.PorcentajeIVA IsNot Nothing).ToList
            Dim i As Integer = 0
            ' A rate goes to the first empty slot or the slot that already holds it. Lines at 21,
            ' 10, 21 and 4 give slots {21, 10, 4}; a fourth distinct rate reaches i = 3 and
            ' throws.
            Do While i <= 3
                If i = 3 Then
                    Throw New Exception("Demasiados tipos de iva en la misma factura.")
                End If
                If If(IVAs(i) Is Nothing, True, IVAs(i) = d.PorcentajeIVA) Then
                    IVAs(i) = d.PorcentajeIVA
                    Exit Do
                End If
                i += 1
            Loop
        Next
        ra.PorcentajeIVA1 = IVAs(0)
        ra.PorcentajeIVA2 = IVAs(1)
        ra.PorcentajeIVA3 = IVAs(2)
        'Base imponible:
        ra.BaseImponibleExenta = (From x In ra.detallesfacturasrecibidas Where x.PorcentajeIVA Is Nothing Select x.Importe).Sum
        ra.BaseImponible1 = Nothing
        ra.BaseImponible2 = Nothing
        ra.BaseImponible3 = Nothing
        If IVAs(0) IsNot Nothing Then
            ra.BaseImponible1 = Math.Round((From x In ra.detallesfacturasrecibidas Where x.PorcentajeIVA = IVAs(0) Select x.Importe).Sum, 2, MidpointRounding.AwayFromZero)
        End If
        If IVAs(1) IsNot Nothing Then
            ra.BaseImponible2 = Math.Round((From x In ra.detallesfacturasrecibidas Where x.PorcentajeIVA = IVAs(1) Select x.Importe).Sum, 2, MidpointRounding.AwayFromZero)
        End If
        If IVAs(2) IsNot Nothing Then
            ra.BaseImponible3 = Math.Round((From x In ra.detallesfacturasrecibidas Where x.PorcentajeIVA = IVAs(2) Select x.Importe).Sum, 2, MidpointRounding.AwayFromZero)
        End If
        ' The total base includes exempt lines. Bases are rounded to two decimals with midpoints
        ' away from zero, and the steps below depend on them in this order.
        ra.TotalBaseImponible = Math.Round((From x In ra.detallesfacturasrecibidas Select x.Importe).Sum, 2, MidpointRounding.AwayFromZero)

        ' IRPF and quotas are computed from the bases set above, then the totals from those
        ' results; changing this order would use stale values.
        CalculaIRPF(ra)
        CalculaCuotasIVA(ra)
        CalculaTotalesFinales(ra)
    End Sub
    Public Sub CalculaIRPF(F As facturasrecibidas)
        ' Example: a base of 1000 at 15 % gives an IRPF of 150.00.
        F.IRPF = Math.Round(F.TotalBaseImponible * F.PorcentajeIRPF / 100, 2, MidpointRounding.AwayFromZero)

    End Sub
    ''' <summary>
    ''' Recomputes each quota from its own base and rate, overwriting quotas typed by hand. A base
    ''' of 200 at 21 % gives 42.00.
    ''' </summary>
    Public Sub CalculaCuotasIVA(F As facturasrecibidas)

        F.CuotaIVA1 = Nothing
        F.CuotaIVA2 = Nothing
        F.CuotaIVA3 = Nothing
        If F.PorcentajeIVA1 IsNot Nothing Then
            F.CuotaIVA1 = Math.Round(F.BaseImponible1.Value * F.PorcentajeIVA1.Value / 100, 2, MidpointRounding.AwayFromZero)
        End If
        If F.PorcentajeIVA2 IsNot Nothing Then
            F.CuotaIVA2 = Math.Round(F.BaseImponible2.Value * F.PorcentajeIVA2.Value / 100, 2, MidpointRounding.AwayFromZero)
        End If
        If F.PorcentajeIVA3 IsNot Nothing Then
            F.CuotaIVA3 = Math.Round(F.BaseImponible3.Value * F.PorcentajeIVA3.Value / 100, 2, MidpointRounding.AwayFromZero)
        End If

    End Sub
    ''' <summary>
    ''' Total = base + VAT − IRPF: a base of 1000, VAT of 210 and IRPF of 150 give 1060. The paid
    ''' amount is the rounded sum of the receipts' ImporteNegativo.
    ''' </summary>
    Public Sub CalculaTotalesFinales(ra As facturasrecibidas)
        ra.TotalIVA = (If(ra.CuotaIVA1 Is Nothing, 0, ra.CuotaIVA1.Value) + If(ra.CuotaIVA2 Is Nothing, 0, ra.CuotaIVA2.Value) + If(ra.CuotaIVA3 Is Nothing, 0, ra.CuotaIVA3.Value))
        ra.TotalFactura = ra.TotalBaseImponible + ra.TotalIVA - ra.IRPF

        ra.ImportePagado = Math.Round((From x In ra.movimientoscaja Select x.ImporteNegativo).Sum, 2, MidpointRounding.AwayFromZero)
    End Sub

    Private Sub tvDetalle_ValidaFila(sender As Object, e As GridRowValidationEventArgs) Handles tvDetalle.ValidateRow
        Try
            Dim h As New Hashtable
            ' Breakpoint por si se cuela algún error.
            ErroresValidacion.LimpiarErrores("TSGC-" & gcDetalle.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")
            Dim EL As detallesfacturasrecibidas = e.Row
            ' A line with zero quantity is rejected; its errors are attached to the row through
            ' AgregaErroresTSGC.
            If EL.Cantidad = 0 Then
                h.Add("Cantidad0", "La Cantidad no puede ser 0")
            End If
            If h.Count > 0 Then
                AgregaErroresTSGC(gcDetalle, h, e)
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub gcDetalle_DespuesEliminar(gc As zalveVik.tsGridControl) Handles gcDetalle.DespuesEliminar
        ' Removing a line changes bases and totals, so everything is recalculated.
        CalculaTotales()
    End Sub

    Private Sub tvRecibos_ValidaFila(sender As Object, e As DevExpress.Xpf.Grid.GridRowValidationEventArgs) Handles tvRecibos.ValidateRow
        Try
            Dim h As New Hashtable
            ' Breakpoint por si se cuela algún error.
            ErroresValidacion.LimpiarErrores("TSGC-" & gcRecibos.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")
            Dim EL As movimientoscaja = e.Row
            ' Receipts need a nonzero amount; this uses the same row-error scheme as the detail
            ' grid.
            If EL.Importe = 0 Then
                h.Add("Importe0", "El Importe no puede ser 0")
            End If
            If h.Count > 0 Then
                AgregaErroresTSGC(gcRecibos, h, e)
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub gcRecibos_DespuesEliminar(gc As zalveVik.tsGridControl) Handles gcRecibos.DespuesEliminar
        CalculaTotales()
    End Sub

    Private Sub tvRecibos_RowUpdated(sender As Object, e As RowEventArgs) Handles tvRecibos.RowUpdated
        Dim ra As facturasrecibidas = Me.DataContext
        ' Receipts affect only the paid amount, so just the final totals are recomputed.
        CalculaTotalesFinales(ra)
    End Sub

    Private Sub tvRecibos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvRecibos.InitNewRow
        ' New receipts get the current time as both payment date and creation date.
        gcRecibos.SetCellValue(e.RowHandle, "Fecha", Now)
        gcRecibos.SetCellValue(e.RowHandle, "FechaCreacion", Now)
    End Sub

    Private Sub ucFacturaRecibida_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        Dim p As PropiedadesTS = sender.parent.propiedadests
        If Not p Is Nothing Then
            Dim ra As facturasrecibidas = Me.DataContext
            Select Case p.NombreCampo.ToLower
                ' A new IRPF percentage changes IRPF and the total. Quota or IRPF amounts typed by
                ' hand only refresh the totals, so those amounts stay until the next full
                ' calculation.
                Case "porcentajeirpf"
                    CalculaIRPF(ra)
                    CalculaTotalesFinales(ra)
                Case "cuotaiva1", "cuotaiva2", "cuotaiva3", "irpf"
                    CalculaTotalesFinales(ra)
                Case "idproveedor_nulable"
                    ' Left empty when the supplier is cleared and no entity matches.
                    ra.idProveedorNavigation = (From x In bd.entidades Where x.idEntidad = ra.idProveedor).FirstOrDefault
                Case Else

            End Select
        End If
    End Sub

    Private Sub tvDetalle_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDetalle.InitNewRow
        ' New lines default to the VAT type with the highest rate in ValorNumerico1.
        gcDetalle.SetCellValue(e.RowHandle, "idTipoIva", (From x In ivas Order By x.ValorNumerico1 Descending).First.idEnumeracion)
    End Sub

    Private Sub tvDetalle_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles tvDetalle.PreviewKeyDown
        ' F6 on the product column opens the product picker, just like the search button.
        If e.Key = Key.F6 Then
            Select Case gcDetalle.CurrentColumn.FieldName.ToLower
                Case "idproducto"
                    tvDetalle.ShowEditor(False)
                    BiBuscarProducto_Click(Nothing, Nothing)
            End Select
        End If
    End Sub

    Private Sub cbRazonSocial_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles cbRazonSocial.PreviewKeyDown
        If e.Key = Key.F6 Then
            BiBuscarProveedor_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub gcRecibos_AntesEliminar(gc As zalveVik.tsGridControl, ByRef Cancelar As Boolean) Handles gcRecibos.AntesEliminar
        Dim mc As movimientoscaja = gc.CurrentItem
        ' Receipts linked to a closing movement cannot be deleted.
        If mc.idMovimientoCierre IsNot Nothing Then
            DXMessageBox.Show("No se puede eliminar un pago ya que está cerrado")
            Cancelar = True
        End If
    End Sub

    Private Sub tvDocumentos_ValidateRow(sender As Object, e As DevExpress.Xpf.Grid.GridRowValidationEventArgs) Handles tvDocumentos.ValidateRow
        Dim EL As documentosfacturasrecibidas = gcDocumentos.CurrentItem
        ' Documents get the current user when they have none.
        If EL.idUsuario Is Nothing Then
            EL.idUsuario = bdFactu.db.Utilidades.idUsuario
        End If

    End Sub

    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try

            Dim d As documentosfacturasrecibidas = gcDocumentos.CurrentItem
            ' Opens the document only when its file record, file name and content are all present.
            If d IsNot Nothing AndAlso d.idFicheroNavigation IsNot Nothing AndAlso d.idFicheroNavigation.NombreFichero IsNot Nothing AndAlso d.idFicheroNavigation.Fichero IsNot Nothing Then
                ' The content is written to a file with its original name inside a random
                ' directory and opened through the system.
                Dim f As String = renveVik.Utilidades.ObtieneDirectorioAleatorio("lanveDex") & "\" & d.idFicheroNavigation.NombreFichero
                renveVik.Utilidades.ByteArrayAFichero(d.idFicheroNavigation.Fichero, f, True)
                Sistema.EjecutaFichero(f)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try

            If gcDocumentos.CurrentItem Is Nothing Then
                ' With no focused document row, a new one is added to receive the file.
                tvDocumentos.AddNewRow(False)
            End If
            Dim r As documentosfacturasrecibidas = gcDocumentos.CurrentItem
            Dim ofd As New Microsoft.Win32.OpenFileDialog
            If ofd.ShowDialog Then
                Dim fl As New System.IO.FileInfo(ofd.FileName)
                ' 52428800 bytes is 50 × 1024 × 1024, the 50 MB shown in the message.
                If fl.Length > 52428800 Then ' megas
                    DXMessageBox.Show("El fichero no puede ser mayor de 50 Mb", "Atención")
                Else
                    Dim b() As Byte = System.IO.File.ReadAllBytes(ofd.FileName)
                    Dim idEnumTipo As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.EXPENT").First.idEnumeracion
                    ' Reuses the row's existing file record when there is one, so picking again
                    ' replaces its content instead of adding another record.
                    If r.idFicheroNavigation Is Nothing Then
                        Dim NuevoFichero As New ficheros
                        r.idFicheroNavigation = NuevoFichero
                    End If
                    r.idFicheroNavigation.NombreFichero = System.IO.Path.GetFileName(ofd.FileName)
                    r.idFicheroNavigation.Fichero = b
                    r.idFicheroNavigation.Fecha = Now
                    ' The file description copies the document description, shortened to 80
                    ' characters with Acortar.
                    r.idFicheroNavigation.Descripcion = r.Descripcion.Acortar(80)
                    r.idFicheroNavigation.idTipo = idEnumTipo
                    r.Fecha = Now
                    Dim u = (From x In bd.usuarios Where x.idUsuario = bdFactu.db.Utilidades.idUsuario).First
                    r.idUsuario = bdFactu.db.Utilidades.idUsuario
                    r.idUsuarioNavigation = u
                    tvDocumentos.MoveNextCell()
                    gcDocumentos.RefreshRow(tvDocumentos.FocusedRowHandle) ' Sino, el botón solo no funciona.

                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub tvDocumentos_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.F6 Then
            If gcDocumentos.CurrentColumn.FieldName.ToLower = "ficheros.nombrefichero" Then
                Examinar(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub tvDocumentos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDocumentos.InitNewRow
        gcDocumentos.SetCellValue(e.RowHandle, "Fecha", Now)
    End Sub

    Private Sub teBI1_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teBI1.EditValueChanged
        ' Passes True only when base 1 exists and is nonzero, so the first quota editor's state
        ' follows its base; the two handlers below do the same for bases 2 and 3.
        EstableceSoloLectura(teCuotaIVA1, If(ra Is Nothing OrElse ra.BaseImponible1 Is Nothing, False, ra.BaseImponible1 <> 0))
    End Sub

    Private Sub teBI2_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teBI2.EditValueChanged
        EstableceSoloLectura(teCuotaIVA2, If(ra Is Nothing OrElse ra.BaseImponible2 Is Nothing, False, ra.BaseImponible2 <> 0))
    End Sub

    Private Sub teBI3_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teBI3.EditValueChanged
        EstableceSoloLectura(teCuotaIVA3, If(ra Is Nothing OrElse ra.BaseImponible3 Is Nothing, False, ra.BaseImponible3 <> 0))
    End Sub

    ''' <summary>
    ''' Applies the same rule to all three quota editors at once; called after each state change.
    ''' </summary>
    Private Sub EstableceSoloLecturaCI()
        EstableceSoloLectura(teCuotaIVA1, If(ra Is Nothing OrElse ra.BaseImponible1 Is Nothing, False, ra.BaseImponible1 <> 0))
        EstableceSoloLectura(teCuotaIVA2, If(ra Is Nothing OrElse ra.BaseImponible2 Is Nothing, False, ra.BaseImponible2 <> 0))
        EstableceSoloLectura(teCuotaIVA3, If(ra Is Nothing OrElse ra.BaseImponible3 Is Nothing, False, ra.BaseImponible3 <> 0))
    End Sub


End Class
