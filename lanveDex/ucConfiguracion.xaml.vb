' Configuration screen that shows the default mail account of the current company and two
' configuration entries read by code. ObtieneBD opens a context and keeps it in bd, and
' EstableceDCPrincipal and ObtienePermisos read through that field, so ObtieneBD has to run before
' either of them. Permissions come from the administrative group, with creating, exporting,
' deleting and printing switched off.
Imports bdFactu.db
Imports bdFactu.dbcontext
Imports DevExpress.Xpf.Core

Public Class ucConfiguracion
    Inherits zalveVik.quataLio

    ''' <summary>
    ''' Holds the context set by ObtieneBD, and stays Nothing until that call.
    ''' </summary>
    Dim bd As bdFactu.tscFactu

    'sobreescribir los métodos Funciones que necesita cada módulo
    Public Overrides Sub Cargado()
        Dim uc As New lanveDex.ucConfiguracion
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion
        ' First throws InvalidOperationException when no row has the code, so each of these codes
        ' must exist in enumeraciones.
        Dim emailpivadefecto As enumeraciones = bd.enumeraciones.First(Function(X) X.Codigo = "PIVA.DEFECTO")
        Dim emailasesoria As enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.EMAILASESORIA")
        Dim emailcopiaoculta As enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.EMAILCOPIAOCULTA")
        ' The account is chosen by both its code and the current company, so each company needs
        ' its own "DEFECTO" row.
        Dim account As cuentascorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "DEFECTO" AndAlso x.idEmpresa = Utilidades.EmpresaActual.idEmpresa)
        liEmailAsesoria.DataContext = emailasesoria
        liEmailCopiaOculta.DataContext = emailcopiaoculta
        ' The account becomes the control's context, while the two list items bound above show
        ' their own entries instead.
        MyBase.DataContext = account
        Return renveVik.EstadosAplicacion.OK
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        MyBase.docpanel.Caption = "Configuración"
        MyBase.docpanel.Tag = "Configuración"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Configuracion"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "enumeraciones"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Configuración"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        ' Each call replaces bd with a new context, and later reads and permission checks go
        ' through that one.
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos
        Dim permisos As renveVik.Permisos
        permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.idUsuario)
        ' The base rights are kept for every other action, and only these four are forced off.
        permisos.Nuevos = False
        permisos.Exportar = False
        permisos.Eliminar = False
        permisos.Impresion = False
        Return permisos
    End Function

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Private Sub ucConfiguracion_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
    End Sub
End Class
