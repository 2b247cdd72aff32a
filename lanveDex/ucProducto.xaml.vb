' Backs a product detail view that shows a product in one of three modes: a past snapshot from the
' change log, a blank new product, or a stored product loaded by id. EstableceDCPrincipal picks
' the mode, sets the DataContext and fills the per-warehouse stock grid. The other overrides build
' the title, the record key and the lookup lists from that same product. The context in bd comes
' from ObtieneBD, and ra holds the shown product, so later calls depend on EstableceDCPrincipal
' having run first.
Imports bdFactu
Imports renveVik
Imports zalveVik
Imports DevExpress.Xpf.Grid
Imports System.Windows.Input

Public Class ucProducto
    Inherits quataLio
    Dim bd As bdFactu.tscFactu
    Friend _idproducto As Integer?
    Friend idLog As Integer?
    Dim ra As db.productos
    ''' <summary>
    ''' This flag is declared here but never read or assigned in the class.
    ''' </summary>
    Dim RecalcularStocks As Boolean

    ''' <summary>
    ''' Chooses a mode in this order: log snapshot, then new record, then stored record. The second
    ''' test is true when Estado is Nuevo, when no id is set, or when FuerzaNuevo is passed. For
    ''' example, with Estado SoloLectura, _idproducto 5 and FuerzaNuevo False, product 5 is loaded
    ''' read-only.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim Resultado As EstadosAplicacion
        If idLog.HasValue Then
            Try
                Dim lg As db.logs = bd.logs.First(Function(x) x.idLog = idLog)
                ' The logged product is rebuilt from its serialized text, so the user navigation
                ' properties come back empty and are looked up again.
                ra = CType(renveVik.Utilidades.DeserializarSinErrores(lg.Log, GetType(db.productos)), db.productos)
                If ra.idUsuarioCreador.HasValue Then ra.idUsuarioCreadorNavigation = bd.usuarios.FirstOrDefault(Function(x) x.idUsuario = ra.idUsuarioCreador.Value)
                If ra.idUsuarioModificador.HasValue Then ra.idUsuarioModificadorNavigation = bd.usuarios.FirstOrDefault(Function(x) x.idUsuario = ra.idUsuarioModificador.Value)
                ' Price lines are stored in a separate log entry whose idRelacionado points at
                ' this one and whose Aplicacion is "ARTICULOS". Their articulos are appended to
                ' the snapshot.
                If bd.logs.Any(Function(x) x.idRelacionado = lg.idLog AndAlso x.Aplicacion = "ARTICULOS") Then
                    Dim llog As db.logs = bd.logs.First(Function(x) x.idRelacionado = lg.idLog AndAlso x.Aplicacion = "ARTICULOS")
                    Dim ListaPrecios As Object = renveVik.Utilidades.DeserializarSinErrores(llog.Log, GetType(List(Of db.articulos)))
                    For Each item In ListaPrecios
                        ra.articulos.Add(CType(item, db.articulos))
                    Next
                End If

                Resultado = EstadosAplicacion.SoloLectura
            Catch ex As Exception
                ' Any failure while rebuilding the snapshot is wrapped with the log id so the
                ' message names the change record.
                Throw New Exception("No ha sido posible mostrar el registro del cambio (id " & idLog.Value.ToString & ").", ex)
            End Try
        ElseIf Not (Estado <> EstadosAplicacion.Nuevo AndAlso _idproducto IsNot Nothing) OrElse FuerzaNuevo Then
            ra = New db.productos
            ra.FacturarComoVentaPorDefecto = False

            DataContext = ra
            _idproducto = Nothing
            Resultado = EstadosAplicacion.Nuevo
        Else
            ra = bd.productos.First(Function(x) x.idProducto = _idproducto.Value)
            Resultado = EstadosAplicacion.SoloLectura
        End If
        ' Only products of type Producto get a stock grid. For other types the grid is cleared.
        If ra.Tipo = db.productos.TipoProductoEnum.Producto Then
            gcStocksAlmacenes.ItemsSource = ObtieneISAlmacenes()
        Else
            gcStocksAlmacenes.ItemsSource = Nothing
        End If
        DataContext = ra

        ' The action list is built only while the combo has no source, so reloads don't replace
        ' it. Action 1 is the one F10 triggers.
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim rc As New List(Of Accion)

            rc.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADE DESGLOSE DE PRODUCTOS (F10)"})
            ContenedorAplicacion.cbAcciones.ItemsSource = rc
            ContenedorAplicacion.beAcciones.EditValue = rc.First.idAccion
        End If

        Return Resultado
    End Function

    Private Sub ucProducto_TeclaFuncionPulsada(sender As Object, e As KeyEventArgs) Handles Me.TeclaFuncionPulsada
        Select Case e.Key
            Case Key.F12
            Case Key.F11
            Case Key.System
                ' WPF reports F10 as Key.System with the real key in SystemKey, so it is matched
                ' here rather than at the outer level.
                Select Case e.SystemKey
                    Case Key.F10
                        ValidaControlObjetoActual()
                        ucProducto_EjecutarAccion(Nothing, Nothing, 1)
                        e.Handled = True
                End Select
        End Select
    End Sub


    ''' <summary>
    ''' Returns one stock row per active warehouse, meaning those with no FechaBaja. Missing rows
    ''' are created with 0 units and added both to bd.stocks and to the list. For example, with
    ''' three active warehouses and stock in one, two zero rows are added and three rows come back,
    ''' sorted by warehouse description.
    ''' </summary>
    Private Function ObtieneISAlmacenes() As List(Of db.stocks)

        Dim ListaStock As List(Of db.stocks) = bd.stocks.Where(Function(x) x.idProducto = ra.idProducto).ToList
        Dim ListaAlmacenes As List(Of db.almacenes) = bd.almacenes.ToList
        For Each almacen In ListaAlmacenes.Where(Function(x) x.FechaBaja.HasValue = False)
            If Not ListaStock.Any(Function(x) x.idAlmacen = almacen.idAlmacen) Then
                Dim stok = New db.stocks With {
                    .idProductoNavigation = ra,
                    .idAlmacenNavigation = almacen,
                    .Unidades = 0
                    }
                bd.stocks.Add(stok)
                ListaStock.Add(stok)
            End If
        Next

        Return ListaStock.OrderBy(Function(x) x.idAlmacenNavigation.Descripcion).ToList

    End Function

#Region "Proiedades Particulares FINALES"

    ''' <summary>
    ''' bd is assigned only here, and the queries in the other methods read it.
    ''' </summary>
    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "productos"
        End Get
    End Property

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If idLog.HasValue Then
                ' A log view's key uses the log id instead of the product id.
                Return "Producto. R.C.:" & idLog.ToString
            ElseIf Estado = EstadosAplicacion.Nuevo Then
                Return "Producto.Nuevo"
            Else
                Return "Producto." & CType(DataContext, db.productos).idProducto.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Producto"
        End Get
    End Property

#End Region

    Public Sub New(Optional idProducto As Integer? = Nothing)
        InitializeComponent()
        _idproducto = idProducto
    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        Try
            ' ListaProveedores is computed but not used afterwards.
            Dim ListaProveedores As Integer() = ra.articulos.Where(Function(x) x.idProveedor.HasValue).Select(Function(x) x.idProveedor.Value).ToArray
            cbTipo.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(db.productos.TipoProductoEnum)).ToList
        Catch ex As Exception
            ' Rethrows with the same message and keeps the original as the inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    Public Overrides Sub EstableceTitulo()
        If idLog.HasValue Then
            Dim Producto As db.productos = CType(DataContext, db.productos)
            ' A snapshot is titled by product id and gets no Tag. A stored record's Tag is
            ' "producto." followed by its id.
            docpanel.Caption = "R.C. Producto " & Producto.idProducto
        ElseIf Estado = EstadosAplicacion.SoloLectura Then
            docpanel.Caption = "Producto " & ra.Descripcion
            docpanel.Tag = "producto." & ra.idProducto.ToString
        Else
            docpanel.Caption = "Producto Nuevo"
            docpanel.Tag = "producto.Nuevo"
        End If
    End Sub
    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
    End Function
    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucProductos)
    End Sub

    Private Sub ucProducto_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The column name is compared in lower case. The "almacen" cells belong to stock rows, and
        ' the "entidad" cells belong to delivery-note detail rows.
        Select Case Celda.Column.FieldName.ToLower
            Case "almacen"
                FuncionesDinamicas.AbrirAP(New ucAlmacen(CType(Celda.Row, db.stocks).idAlmacen), OtrosParametros)
            Case "entidad"
                Dim det As db.detallesalbaranes = CType(Celda.Row, db.detallesalbaranes)
                ' No view opens when the delivery note has no entity.
                If det.idAlbaranNavigation.idEntidad IsNot Nothing Then FuncionesDinamicas.AbrirAP(New ucEntidad(det.idAlbaranNavigation.idEntidad.Value), OtrosParametros)

        End Select
    End Sub

    Private Sub ucProducto_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
    End Sub
    Private Sub ucProducto_EstadoCambiado(EstadoAnterior As EstadosAplicacion, EstadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado

        ' While a log snapshot is shown, EstableceSoloLectura(False) is called on every state
        ' change.
        If idLog IsNot Nothing Then
            EstableceSoloLectura(False)
        End If
    End Sub

    Private Sub ucProducto_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

    End Sub
    Private Sub ucProducto_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        ' Before each save, the record is stamped with the current company's id.
        ra.idEmpresa = db.Utilidades.EmpresaActual.idEmpresa
    End Sub

End Class
