' Shows one issued invoice for viewing or editing. EstableceDCPrincipal picks the invoice held in
' ra from one of three sources, binds the combos and grids to it and to related queries, and sets
' ra as the DataContext last. The Friend fields idLog, _idFacturaCopia and _idFactura choose the
' source and must be set before loading. idLog wins over the other two. A pending copy is used
' once and then cleared. Every query goes through the shared context bd.
Imports bdFactu.db
Imports Microsoft.EntityFrameworkCore

Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio

    ''' <summary>
    ''' Shared context for every query in this control. Invoices loaded for editing are tracked by
    ''' it, so their changes are saved through it.
    ''' </summary>
    Dim bd As bdFactu.tscFactu
    ''' <summary>
    ''' Nothing means a new invoice. The new-invoice path also clears it, so a forced new invoice
    ''' replaces one being edited.
    ''' </summary>
    Friend _idFactura As Integer?
    Friend _idFacturaCopia As Integer?
    Dim lProductos As List(Of bdFactu.db.productos)
    Dim ivas As List(Of bdFactu.db.enumeraciones)
    Friend idLog As Integer?
    ''' <summary>
    ''' Invoice being shown, and the object bound as DataContext.
    ''' </summary>
    Dim ra As bdFactu.db.facturas
    Dim Refrescar As Boolean
    Dim Cargando As Boolean

    ''' <summary>
    ''' Loads the invoice shown: a change-log snapshot when idLog is set (read-only), a new invoice
    ''' (a copy of _idFacturaCopia's customer and lines when that is set), or the stored invoice
    ''' _idFactura. Then fills the editors' lists and the grids from it.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion
        Dim EstadoResultante As renveVik.EstadosAplicacion
        ' The percentage applied to a line is ValorNumerico1 (see tvDetalle_CellValueChanged).
        ivas = (From x In bd.enumeraciones Where x.idGrupoEnumeracionNavigation.Grupo = "PIVA" Order By x.ValorNumerico2).ToList
        If idLog IsNot Nothing Then
            Try
                ' First throws when the log entry is gone. The Catch below wraps that error, and
                ' any other in this branch, in a message carrying the log id.
                Dim lo = bd.logs.First(Function(x) x.idLog = idLog)
                ra = renveVik.Utilidades.DeserializarSinErrores(lo.Log, GetType(facturas))
                ' The detail lines are logged as a separate entry linked through idRelacionado.
                ' When there is none, the snapshot is shown without lines.
                Dim loc = bd.logs.FirstOrDefault(Function(x) x.idRelacionado = lo.idLog AndAlso x.Aplicacion = "DETALLESFACTURAS")
                If loc IsNot Nothing Then
                    For Each d As detallesfacturas In renveVik.Utilidades.DeserializarSinErrores(loc.Log, GetType(List(Of detallesfacturas)))
                        ra.detallesfacturas.Add(d)
                    Next
                End If
                ' The deserialized snapshot carries only the ids, so its customer and series are
                ' looked up again. FirstOrDefault leaves a navigation Nothing if that row no
                ' longer exists.
                ra.idClienteNavigation = bd.entidades.FirstOrDefault(Function(x) x.idEntidad = ra.idCliente)
                ra.idSerieFacturaNavigation = bd.seriesfacturas.FirstOrDefault(Function(x) x.idSerieFactura = ra.idSerieFactura)
                EstadoResultante = renveVik.EstadosAplicacion.Detalle
            Catch ex As Exception
                Throw New Exception($"No ha sido posible mostrar el registro del cambio (id {idLog.Value}).", ex)
            End Try
        ElseIf FuerzaNuevo OrElse _idFactura Is Nothing Then
            ' FechaFactura holds only today's date, while FechaEmision keeps the full current
            ' time.
            ra = New facturas With {.FechaFactura = DateOnly.FromDateTime(Today), .FechaEmision = Now}
            ' FuerzaNuevo skips any pending copy and gives a blank invoice. The copy id then stays
            ' set for a later load.
            If _idFacturaCopia IsNot Nothing AndAlso Not FuerzaNuevo Then
                ' Read untracked and only used as a source. First throws if the invoice to copy no
                ' longer exists.
                Dim o = bd.facturas.AsNoTracking.Include(Function(x) x.detallesfacturas).First(Function(x) x.idFactura = _idFacturaCopia)
                ra.idSerieFactura = o.idSerieFactura
                ra.idCliente = o.idCliente
                ra.RazonSocial = o.RazonSocial
                ra.DocumentoIdentidad = o.DocumentoIdentidad
                ra.Direccion = o.Direccion
                ra.CodigoPostal = o.CodigoPostal
                ra.CodigoMunicipio = o.CodigoMunicipio
                ra.PorcentajeIRPF = o.PorcentajeIRPF
                For Each d In o.detallesfacturas
                    ' Only these values are copied. The new lines keep default keys and no link to
                    ' the source invoice, so they are saved as new rows.
                    ra.detallesfacturas.Add(New detallesfacturas With {.idProducto = d.idProducto, .Cantidad = d.Cantidad, .Precio = d.Precio, .idTipoIVA = d.idTipoIVA, .PorcentajeIVA = d.PorcentajeIVA, .Observaciones = d.Observaciones, .EsVenta = d.EsVenta})
                Next
                ra.idClienteNavigation = bd.entidades.First(Function(x) x.idEntidad = o.idCliente)
                ra.idSerieFacturaNavigation = bd.seriesfacturas.First(Function(x) x.idSerieFactura = o.idSerieFactura)
                ' Cleared so that a later reload does not copy the lines a second time.
                _idFacturaCopia = Nothing
            End If
            _idFactura = Nothing
            EstadoResultante = renveVik.EstadosAplicacion.Nuevo
        Else
            ' Eager-loads every collection and navigation that the grids and combos below bind to.
            ' First throws if the id no longer exists.
            ra = bd.facturas.Include(Function(x) x.detallesfacturas).ThenInclude(Function(x) x.idProductoNavigation).
                Include(Function(x) x.movimientoscaja).Include(Function(x) x.documentosfacturas).ThenInclude(Function(x) x.idFicheroNavigation).
                Include(Function(x) x.registrosverifactu).Include(Function(x) x.InverseidFacturaRectificativaNavigation).
                Include(Function(x) x.idClienteNavigation).Include(Function(x) x.idSerieFacturaNavigation).Include(Function(x) x.CodigoMunicipioNavigation).
                First(Function(x) x.idFactura = _idFactura)
            EstadoResultante = renveVik.EstadosAplicacion.Editar
        End If
        cbIva.ItemsSource = ivas
        ' Retired series are left out, except the one the invoice already uses.
        cbSerie.ItemsSource = bd.seriesfacturas.Where(Function(x) x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa AndAlso (x.FechaBaja Is Nothing OrElse x.idSerieFactura = ra.idSerieFactura)).OrderBy(Function(x) x.Serie).ToList
        ' The invoice's own customer stays in the list even if retired or no longer a customer.
        cbRazonSocial.ItemsSource = bd.entidades.Where(Function(x) x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa AndAlso (x.EsCliente AndAlso x.FechaBaja Is Nothing OrElse x.idEntidad = ra.idCliente)).OrderBy(Function(x) x.RazonSocial).ToList
        gcDetalle.ItemsSource = ra.detallesfacturas
        gcRecibos.ItemsSource = ra.movimientoscaja
        gcDocumentos.ItemsSource = ra.documentosfacturas
        gcFrasRectificadas.ItemsSource = ra.InverseidFacturaRectificativaNavigation
        ' The requests sent for this invoice are those its Verifactu records got their answer in.
        Dim idPeticiones = ra.registrosverifactu.Where(Function(x) x.idRespuestaVerifactu.HasValue).Select(Function(x) x.idRespuestaVerifactu.Value).ToList
        gcVerifactu.ItemsSource = bd.vf_peticionesverifactureducidas.Where(Function(x) idPeticiones.Contains(x.idPeticion)).OrderBy(Function(x) x.FechaHoraPeticion).ToList
        ' Change-log entries of this invoice are matched by its id under the FACTURAS application.
        gcLogs.ItemsSource = bd.logs.Where(Function(x) x.id = ra.idFactura AndAlso x.Aplicacion = "FACTURAS").ToList
        ' Action 1 of ucFacturaEmitida_EjecutarAccion.
        Dim acc As New List(Of zalveVik.Accion) From {New zalveVik.Accion With {.idAccion = 1, .Descripcion = "ANULAR FACTURA"}}
        ContenedorAplicacion.cbAcciones.ItemsSource = acc
        ' Preselects the only action offered.
        ContenedorAplicacion.beAcciones.EditValue = acc.First.idAccion
        ' Set after all lists are filled, so the bindings see a complete invoice.
        DataContext = ra
        Return EstadoResultante
    End Function

    ''' <summary>
    ''' Runs once a new detail line is set up (queued by tvDetalle_InitNewRow): entry of the line
    ''' starts at its product.
    ''' </summary>
    Private Sub DespuesDuplicar()
        ' First throws if the detail grid has no idProducto column.
        gcDetalle.CurrentColumn = gcDetalle.Columns.First(Function(x) x.FieldName = "idProducto")
        tvDetalle.ShowEditor()
    End Sub

    ''' <summary>
    ''' A list combo selects its text on entry, so typing searches its list anew.
    ''' </summary>
    Private Sub DbCombo_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The cast assumes the handler is attached only to editors derived from TextEdit; any
        ' other sender throws.
        CType(sender, DevExpress.Xpf.Editors.TextEdit).SelectAll()
    End Sub
End Class
