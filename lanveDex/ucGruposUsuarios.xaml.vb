Imports bdFactu
Imports renveVik
Imports DevExpress.Xpf.Grid

''' <summary>
''' List of the user groups: opens a group in ucGrupoUsuarios, or a new one.
''' </summary>
Public Class ucGruposUsuarios
    Inherits zalveVik.quataLio

    ''' <summary>
    ''' Assigned by ObtieneBD; EstableceDCPrincipal and ObtienePermisos read it, so ObtieneBD has to
    ''' run first.
    ''' </summary>
    Private bd As tscFactu

    Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Every group is reloaded on each call, whatever the flags, sorted by description; the
        ' state returned is always Ninguno.
        gc.ItemsSource = bd.gruposusuarios.OrderBy(Function(x) x.Descripcion).ToList
        Return EstadosAplicacion.Ninguno
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Grupos de Usuarios"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "GruposUsuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "gruposusuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Grupos de Usuarios"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As ItsContexto
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos
        ' Access to this list is taken from the AP.ADMINISTRADORES permission of the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRADORES", db.Utilidades.idUsuario)
    End Function

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The group editor opens with the idGrupo of the grid's current row.
        FuncionesDinamicas.AbrirAP(New ucGrupoUsuarios(CType(gc.CurrentItem, db.gruposusuarios).idGrupo), OtrosParametros)
    End Sub

    Private Sub ucGruposUsuarios_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' A new group opens the same editor with Nothing as its id.
        FuncionesDinamicas.AbrirAP(New ucGrupoUsuarios(Nothing), OtrosParametros)
    End Sub
End Class
