Imports zalveVik
Imports renveVik
Imports bdFactu
Imports DevExpress.Xpf.Grid

''' <summary>
''' Lists all users in a grid and opens ucUsuario from it: following a row's link opens that user
''' for editing, and the new button opens an empty form. ObtieneBD must run before
''' EstableceDCPrincipal, which reads bd to fill both the DataContext and the grid with one shared
''' list and reports the SELECCION state.
''' </summary>
Public Class ucUsuarios
    Inherits quataLio

    Private bd As tscFactu

    Public Sub New()
        MyBase.New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Código de inicialización adicional que debe seguir a la llamada InitializeComponent().

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Usuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Usuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "usuarios"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Usuarios"
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    Private Sub uc_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' The user is taken from the grid's current row, not from the Celda argument.
        Dim idUsuario = CType(gc.CurrentItem, db.usuarios).idUsuario

        FuncionesDinamicas.AbrirAP(New ucUsuario(idUsuario), OtrosParametros)
    End Sub

    Private Sub ucUsuarios_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado

        ' With no id the opened form starts in the NUEVO state.
        FuncionesDinamicas.AbrirAP(New ucUsuario(), OtrosParametros)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion

        ' Loaded once with ToList; changes saved elsewhere appear only after this runs again.
        Dim usuarios = bd.usuarios.Select(Function(u) u).ToList
        DataContext = usuarios
        gc.ItemsSource = usuarios
        Return EstadosAplicacion.SELECCION

    End Function

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto

        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos

        ' Same permission key as ucUsuario, so both screens are governed by one access rule.
        Return Comun.ObtienePermisos(bd, "AP.USUARIOS", db.Utilidades.idUsuario)

    End Function
End Class
