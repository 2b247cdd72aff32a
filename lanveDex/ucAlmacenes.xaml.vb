' Lists the current company's warehouses in grid gc and opens one of them, or a new one, in a
' ucAlmacen screen through AbrirAP. ObtieneBD must run before EstableceDCPrincipal and
' ObtienePermisos, because only ObtieneBD assigns the bd context that both of them read. Editing
' passes the selected row's idAlmacen, and creating passes Nothing.
Imports bdFactu
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports renveVik
Imports zalveVik

Public Class ucAlmacenes
    Inherits quataLio
    Private DatacontextEstablecido As Boolean

    Private bd As tscFactu

    Public Sub New()
        MyBase.New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()
        GridBusqueda = gc
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        ' ToList takes a snapshot of the rows at this moment, so warehouses saved later appear
        ' only after this method runs again.
        gc.ItemsSource = bd.almacenes.Where(Function(x) x.idEmpresa = Utilidades.EmpresaActual.idEmpresa).ToList

        Return EstadosAplicacion.IDLE

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Almacenes"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Almacenes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "almacenes"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Almacén"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As ItsContexto
        ' Each call creates a new context and replaces any earlier one held in bd.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos

        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.idUsuario)

    End Function

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' A current row of type almacenes is required, or the cast or the id read throws.
        Dim Elemento = DirectCast(gc.CurrentItem, almacenes)
        Dim id = Elemento.idAlmacen
        AbrirAP(New ucAlmacen(id), OtrosParametros)
    End Sub

    Private Sub ucAlmacenes_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado

        AbrirAP(New ucAlmacen(Nothing), OtrosParametros)

    End Sub
End Class
