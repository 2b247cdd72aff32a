' Edits one user group record as a screen of the shared base control. The constructor stores an
' optional group id, and EstableceDCPrincipal uses it to either start a blank group or load the
' stored one from the context returned by ObtieneBD. It then binds the group and fills the users
' grid. After each save, the stored id is updated from the saved record. EstableceDCPrincipal and
' ObtienePermisos use bd, which only ObtieneBD assigns.
Imports System.Windows.Controls
Imports bdFactu
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports renveVik
Imports zalveVik

Partial Public Class ucGrupoUsuarios
    Inherits quataLio
    Private bd As tscFactu '' atentos a que si cambian la bd cambiarla en los reportes

    ''' <summary>
    ''' Null means a new, unsaved group.
    ''' </summary>
    Private _idGrupo As Integer?

    Public Sub New(idGrupo As Integer?)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        _idGrupo = idGrupo
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' The edit case reads idGrupo from DataContext, so DataContext must already hold a
            ' gruposusuarios, giving for example "GrupoUsuario.7".
            If Me.Estado = EstadosAplicacion.Nuevo Then
                Return "GrupoUsuario.Nuevo"
            Else
                Return "GrupoUsuario." & CType(Me.DataContext, db.gruposusuarios).idGrupo.ToString
            End If

        End Get
    End Property


    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Grupo Usuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "gruposusuarios"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Grupo Usuarios"
    End Sub

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucGruposUsuarios)
    End Sub


    Private Sub ucGrupoUsuarios_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim nuevo As db.gruposusuarios = CType(Me.DataContext, db.gruposusuarios)
        ' Keeps the saved id so a later non-forced load takes the edit path.
        _idGrupo = nuevo.idGrupo
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        Dim Ob As db.gruposusuarios
        Dim EstadoAplicacion As renveVik.EstadosAplicacion

        ' FuerzaNuevo clears the stored id, so later loads also start new until a save sets it
        ' again.
        If FuerzaNuevo OrElse Not _idGrupo.HasValue Then
            Ob = New db.gruposusuarios
            Me.DataContext = Ob
            _idGrupo = New Integer?
            EstadoAplicacion = EstadosAplicacion.Nuevo
        Else
            ' First throws if no group has this id.
            Ob = bd.gruposusuarios.First(Function(x) x.idGrupo = _idGrupo.Value)
            EstadoAplicacion = EstadosAplicacion.Edicion
        End If

        ' ToList gives the grid a snapshot, so later changes to Ob.usuarios appear only after the
        ' next load.
        gcusuarios.ItemsSource = Ob.usuarios.ToList

        Me.DataContext = Ob

        Return EstadoAplicacion
    End Function

    Public Overrides Function ObtieneBD() As ItsContexto
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRADORES", db.Utilidades.idUsuario)
    End Function


End Class
