Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports bdFactu
Imports zalveVik
Imports renveVik

''' <summary>
''' Edits a single user record: given an id it loads that user for editing, without one it starts a
''' new record. ObtieneBD creates the context held in bd, which the loading, lookup and permission
''' methods all read, so it has to run before them. Before saving, the password and repetition boxes
''' are checked and, when valid, the SHA1 of the prefixed password is stored on the record. After
''' saving, the record's id is kept so later loads fetch the saved user instead of a blank one.
''' </summary>
Public Class ucUsuario
    Inherits quataLio

    Private bd As tscFactu
    ''' <summary>
    ''' Nothing means a new user; set by the constructor and refreshed after each save.
    ''' </summary>
    Private _idUsuario As Integer?

    Public Sub New(Optional ByVal idUsuario As Integer? = Nothing)
        MyBase.New()

        _idUsuario = idUsuario

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Código de inicialización adicional que debe seguir a la llamada InitializeComponent().

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.NUEVO Then
                Return "Usuario.Nuevo"
            Else

                ' Outside the NUEVO state DataContext holds the loaded db.usuarios, so user 7
                ' gives "Usuario.7".
                Dim c = CType(DataContext, db.usuarios)
                Return $"Usuario.{c.idUsuario.ToString}"
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Usuario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "usuarios"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

        Dim datosgruposusuarios = bd.gruposusuarios.Select(Function(g) g).ToList
        leGrupo.ItemsSource = datosgruposusuarios

        ' Only enumerations whose group is named TEMAS are offered as themes.
        cbTema.ItemsSource = bd.enumeraciones.Where(Function(en) en.idGrupoEnumeracionNavigation.Grupo = "TEMAS").ToList

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Usuario"
    End Sub

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucUsuarios)
    End Sub

    Private Sub ucUsuario_AntesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar

        Dim c = CType(DataContext, db.usuarios)

        Dim contraseña = TryCast(pbeContraseña.EditValue, String)

        Dim mens As New Hashtable()

        If Estado = EstadosAplicacion.NUEVO Then
            ' The password is mandatory only for new users; a Nothing from TryCast also compares
            ' equal to "" in VB, so an unset box counts as empty.
            If contraseña = "" Then mens.Add("ALMACENAR-CONTRASEÑA_OBLIGATORIA", "La contraseña es obligatoria")
        End If

        Dim repeticion = TryCast(pbeRepeticion.EditValue, String)

        ' Entered when either box has text or an error is already recorded; editing with both
        ' boxes empty skips everything and keeps the stored hash.
        If contraseña <> "" OrElse repeticion <> "" OrElse mens.Count > 0 Then

            ' Uses the same key as the mandatory message, and ContainsKey avoids a duplicate-key
            ' exception from Hashtable.Add. Example: "abc" against "abd" adds the mismatch text,
            ' while a new user with both empty keeps only the mandatory text.
            If contraseña <> repeticion AndAlso Not mens.ContainsKey("ALMACENAR-CONTRASEÑA_OBLIGATORIA") Then mens.Add("ALMACENAR-CONTRASEÑA_OBLIGATORIA", "La contraseña no coincide con la repetición")

            If mens.Count > 0 Then
                MensajesError = mens
                Cancelar = True
            Else

                ' The hash input is the fixed prefix followed by the password, so comparing a
                ' typed password needs the same prefix.
                Dim sha1 = renveVik.crypt.SHA1($"GarsaNor.{contraseña}")
                c.SHA1Passwd = sha1

            End If

        End If

    End Sub

    Private Sub ucUsuario_DespuesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal OpcionGuardado As Integer) Handles Me.DespuesGuardar


        Dim c = CType(DataContext, db.usuarios)
        ' Keeps the id assigned on save so the next EstableceDCPrincipal reloads this user in
        ' EDICION rather than creating a new one.
        _idUsuario = c.idUsuario

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion

        Dim Usuario As db.usuarios
        Dim EstadoInicial = EstadosAplicacion.NUEVO
        ' FuerzaNuevo takes precedence over a stored id.
        If FuerzaNuevo OrElse Not _idUsuario.HasValue Then
            Usuario = New db.usuarios
        Else
            ' First throws if no user has this id.
            Usuario = bd.usuarios.Select(Function(p) p).First(Function(p) p.idUsuario = _idUsuario.Value)

            EstadoInicial = EstadosAplicacion.EDICION
        End If

        DataContext = Usuario
        Return EstadoInicial

    End Function

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto

        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos

        Return Comun.ObtienePermisos(bd, "AP.USUARIOS", db.Utilidades.idUsuario)

    End Function
End Class
