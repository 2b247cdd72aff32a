' Lists the current company's productos in a grid, filtered by the search box and the
' cbIncluirBajas checkbox, and opens ucProducto for a new row or for the selected one. ObtieneBD
' creates the tscFactu context kept in bd, and both the query and the permission lookup read that
' field, so it has to run first. EstableceDCPrincipal and the search button start
' ObtieneproductosAsync. It reads the controls on the UI thread, then calls Obtieneproductos
' either on a worker task or directly under a splash screen. The resulting list becomes both the
' grid's ItemsSource and the DataContext.
Imports System.Linq.Dynamic.Core
Imports System.Windows
Imports bdFactu.db
Imports bdFactu.dbcontext

Public Class ucProductos
    Inherits zalveVik.quataLio

    Private bd As bdFactu.tscFactu
    ''' <summary>
    ''' Field names passed to GeneraExpresionBusqueda, split into numeric and alphabetic groups, so
    ''' the search text can be matched against these columns.
    ''' </summary>
    Private _CamposBusquedaNumericos() As String = {"idProducto"}
    Private _CamposBusquedaAlfabeticos() As String = {"Descripcion", "Codigo"}

    Sub New()

        ' Llamada necesaria al diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Overrides Sub Cargado()
        GridSeleccion = gc
        HabilitarRefresco = True
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion

        ' With neither flag set nothing is loaded. Because ObtieneproductosAsync is an Async Sub,
        ' Normal is returned before the load finishes.
        If Refrescar OrElse Background Then
            ObtieneproductosAsync(Me.bd, Background)
        End If

        Return renveVik.EstadosAplicacion.Normal

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Productos"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Productos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "productos"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Productos"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        ' Stores the new context in the field bd, which Obtieneproductos and ObtienePermisos both
        ' read.
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.idUsuario)
    End Function

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' Passes Nothing where ap_Enlazar passes the selected row's idProducto.
        FuncionesDinamicas.AbrirAP(New ucProducto(Nothing), OtrosParametros)
    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim Registro As productos = gc.CurrentItem
        FuncionesDinamicas.AbrirAP(New ucProducto(Registro.idProducto), OtrosParametros)
    End Sub

    Private Sub ap_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar


    End Sub

    Public Function Obtieneproductos(TextoBusqueda As String, IncluirBajas As Boolean) As List(Of productos)
        Dim l As List(Of productos)
        Dim qInicial As IQueryable(Of productos)
        Dim q As IQueryable(Of productos)

        ' The query always starts from rows of Utilidades.EmpresaActual, whatever the search text.
        qInicial = bd.productos.Where(Function(x) x.idEmpresa = Utilidades.EmpresaActual.idEmpresa)
        ' When bajas are excluded, only rows whose FechaBaja is Nothing remain.
        If Not IncluirBajas Then
            qInicial = qInicial.Where(Function(x) x.FechaBaja Is Nothing).OrderBy(Function(x) x.Descripcion)
        End If
        q = qInicial

        ' Up to four attempts are made; after the fourth exception it is passed on to the
        ' caller, which shows the error.
        Dim i As Integer = 0
        Do
            Try
                If TextoBusqueda.Trim <> "" Then
                    If TextoBusqueda <> "" Then
                        Dim Expresion As String
                        Expresion = zalveVik.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                        ' The string is parsed by System.Linq.Dynamic.Core as a predicate. A retry
                        ' after this line adds the same condition again, which leaves the result
                        ' unchanged.
                        q = q.Where(Expresion)
                    End If
                End If

                ' ToList runs the query, so database errors surface here and go through the retry
                ' count.
                l = q.OrderBy(Function(x) x.Descripcion).ToList
            Catch ex As Exception
                i += 1
                If i > 3 Then
                    Throw
                End If
                Continue Do
            End Try
            Exit Do
        Loop

        Return l

    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneproductosAsync(Me.bd, False)
    End Sub

    Private Sub ucProductos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teBusqueda.SelectAll()
    End Sub

    Public Async Sub ObtieneproductosAsync(bd As bdFactu.tscFactu, Background As Boolean)

        Dim l As List(Of productos) = New List(Of productos)
        ' The control values are read here on the UI thread, because the worker task started below
        ' must not touch WPF controls.
        Dim TextoBusqueda As String = rennoNo8.Extensiones.ObjetExtensions.ObjetoNothingAVacio(teBusqueda.EditValue)
        Dim IncluirBajas As Boolean? = cbIncluirBajas.IsChecked


        Try
            If Background Then
                ' The container is disabled only in background mode. The Finally block re-enables
                ' it on every path.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   l = Me.Obtieneproductos(TextoBusqueda, IncluirBajas)
                               End Sub)
            Else
                ' Without Background the query runs synchronously on the UI thread. A splash
                ' screen is shown only if one isn't already open.
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of zalveVik.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando productos ...")
                l = Me.Obtieneproductos(TextoBusqueda, IncluirBajas)
            End If

            ' After the Await the code resumes on the UI thread, so the grid can be assigned
            ' directly.
            gc.ItemsSource = l
            Me.DataContext = l

        Catch ex As Exception
            ' The splash is closed before the error box is shown. Finally closes it on the success
            ' path.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try
    End Sub


End Class
