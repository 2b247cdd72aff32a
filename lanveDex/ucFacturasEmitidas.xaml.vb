Imports bdFactu
Imports bdFactu.db
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports System.Linq.Dynamic.Core
Imports zalveVik

''' <summary>
''' List of the issued invoices of the current company: search by dates and text, open an invoice or
''' its customer. With SoloErrores it lists only the invoices whose last Verifactu record was
''' rejected or accepted with errors and has no correction yet (the alert of dxwInicio).
''' </summary>
Public Class ucFacturasEmitidas
    Inherits quataLio
    ''' <summary>
    ''' Nothing until ObtieneBD assigns it; ObtienePermisos and ObtieneFacturas both read it, so
    ''' ObtieneBD must run before either of them.
    ''' </summary>
    Private bd As bdFactu.tscFactu

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Me.New() runs InitializeComponent first, so the check box exists when it is set; Cargado,
    ''' EstableceTitulo and ObtieneFacturasAsync later read it to choose the error-only mode.
    ''' </summary>
    Public Sub New(SoloErrores As Boolean)
        Me.New()
        cbSoloErrores.IsChecked = SoloErrores
    End Sub

    Public Overrides Sub Cargado()
        Me.ContenedorAplicacion.btGuardar.IsVisible = False
        Me.ContenedorAplicacion.siEstado.IsVisible = False
        Dim hoy As Date = Date.Today
        ' The error list is not limited by date; the normal list starts on 1 January.
        If cbSoloErrores.IsChecked <> True Then teFechaInicio.EditValue = New Date(hoy.Year, 1, 1)
        ' Both lists end today; in the error list the start date is not set here, so only the end
        ' bound limits it.
        teFechaFin.EditValue = hoy
        GridSeleccion = gc
        Me.HabilitarRefresco = True
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion
        ' Rows are queried only on a background load or a refresh; any other call leaves the grid
        ' as it is, and the result is always Ninguno. Because ObtieneFacturasAsync is an Async
        ' Sub, this returns before a background search ends.
        If Background OrElse Refrescar Then
            ObtieneFacturasAsync(Background)
        End If
        Return renveVik.EstadosAplicacion.Ninguno
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = If(cbSoloErrores.IsChecked = True, "Facturas de Clientes con errores Verifactu", "Facturas de Clientes")
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "FacturasEmitidas"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "facturas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Facturas de Clientes"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos
        Dim p As renveVik.Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
        ' Deletion is switched off here whatever the group's permissions grant.
        p.Eliminar = False
        Return p
    End Function

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAP(New ucFacturaEmitida(Nothing, Nothing), OtrosParametros)
    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim fra As facturas = gc.CurrentItem
        ' With no current row nothing opens.
        If fra Is Nothing Then Exit Sub
        ' Only a click on the customer-name column opens the customer; any other cell, or a call
        ' with no cell, opens the invoice itself.
        If Celda IsNot Nothing AndAlso Celda.Column.FieldName.ToLower = "idclientenavigation.razonsocial" Then
            FuncionesDinamicas.AbrirAP(New ucEntidad(fra.idCliente), OtrosParametros)
        Else
            FuncionesDinamicas.AbrirAP(New ucFacturaEmitida(fra.idFactura, Nothing), OtrosParametros)
        End If
    End Sub

    ''' <summary>
    ''' Filters by company through the invoice's series, then by date with both bounds inclusive,
    ''' and skips a bound that is Nothing. Example: start 1 January and end today keep invoices
    ''' dated on either of those days. Results come newest first, with ties broken by invoice number
    ''' in descending order.
    ''' </summary>
    Public Function ObtieneFacturas(TextoBusqueda As String, FechaInicio As DateOnly?, FechaFin As DateOnly?, SoloErrores As Boolean) As List(Of facturas)
        Dim q As IQueryable(Of facturas) = bd.facturas.Include(Function(x) x.idClienteNavigation).Include(Function(x) x.registrosverifactu).Include(Function(x) x.movimientoscaja).
            Where(Function(x) x.idSerieFacturaNavigation.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa)
        If FechaInicio IsNot Nothing Then q = q.Where(Function(x) x.FechaFactura >= FechaInicio.Value)
        If FechaFin IsNot Nothing Then q = q.Where(Function(x) x.FechaFactura <= FechaFin.Value)
        ' Same rule as the alert of dxwInicio: a record ACEPTADO_CON_ERRORES or INCORRECTO that nothing corrects.
        If SoloErrores Then q = q.Where(Function(x) x.registrosverifactu.Any(Function(r) (r.Estado = registrosverifactu.EstadoEnum.ACEPTADO_CON_ERRORES OrElse r.Estado = registrosverifactu.EstadoEnum.INCORRECTO) AndAlso r.idRegistroCorreccion Is Nothing))
        ' An empty text adds no filter; idFactura is passed as the exact-match field and the other
        ' three as searched fields, with "and" as the joining argument.
        If TextoBusqueda <> "" Then
            Dim CamposExactos() As String = {"idFactura"}
            Dim CamposBusqueda() As String = {"idClienteNavigation.RazonSocial", "DocumentoIdentidad", "NumeroFactura"}
            q = q.Where(zalveVik.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, CamposExactos, CamposBusqueda, Nothing, Nothing, "and"))
        End If
        Return q.OrderByDescending(Function(x) x.FechaFactura).ThenByDescending(Function(x) x.NumeroFactura).ToList
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneFacturasAsync(False)
    End Sub

    ''' <summary>
    ''' Every control value is read here on the UI thread before any Task.Run, because WPF controls
    ''' cannot be read from a worker thread. A background load disables the container and queries on
    ''' the thread pool. A normal search shows the splash and queries on the UI thread.
    ''' </summary>
    Public Async Sub ObtieneFacturasAsync(Background As Boolean)
        Try
            Dim lis As List(Of facturas) = Nothing
            Dim TextoBusqueda As String = If(teBusqueda.EditValue Is Nothing, "", teBusqueda.EditValue.ToString)
            Dim FechaInicio As DateOnly?
            Dim FechaFin As DateOnly?
            ' Only the date part is kept; any time of day in the editor is dropped.
            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = DateOnly.FromDateTime(CDate(teFechaInicio.EditValue))
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = DateOnly.FromDateTime(CDate(teFechaFin.EditValue))
            Dim SoloErrores As Boolean = cbSoloErrores.IsChecked = True
            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() lis = ObtieneFacturas(TextoBusqueda, FechaInicio, FechaFin, SoloErrores))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Facturas Emitidas ...")
                lis = ObtieneFacturas(TextoBusqueda, FechaInicio, FechaFin, SoloErrores)
            End If
            ' After the Await, execution returns to the UI thread, so the grid can be assigned
            ' here.
            gc.ItemsSource = lis
            Me.DataContext = lis
        Catch ex As Exception
            ' The splash is closed before the message so the message box is not left behind it.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Re-enabled in every case, including searches that never disabled it.
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
