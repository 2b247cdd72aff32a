' A WPF control for showing one bank statement and its bank movements, filling in the hooks of its
' base class quataLio. ObtieneBD opens the context held in bd, and EstableceDCPrincipal uses it
' either to build a new statement for the current user or to load the one whose id is in
' _idExtracto. The statement becomes the DataContext and its movements fill the grid. The title,
' the record id and the after-save handler all read the statement back from DataContext.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports renveVik
Imports zalveVik

Public Class ucExtractoBancario
    Inherits quataLio

    ''' <summary>
    ''' Only assigned in ObtieneBD, so that must run before EstableceDCPrincipal or ObtienePermisos
    ''' use it.
    ''' </summary>
    Dim bd As bdFactu.tscFactu
    ''' <summary>
    ''' Id to load; Nothing means a new statement.
    ''' </summary>
    Friend _idExtracto As Integer?

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim resultado As EstadosAplicacion
        Dim Extracto As bdFactu.db.extractosbancarios
        ' A new record is built when the state is Nuevo, no id is held, or FuerzaNuevo is set; for
        ' example, Modificar with id 5 loads statement 5.
        If Not (Estado <> EstadosAplicacion.Nuevo AndAlso _idExtracto.HasValue = True) Or FuerzaNuevo = True Then
            Extracto = New bdFactu.db.extractosbancarios
            DataContext = Extracto
            _idExtracto = Nothing
            ' First throws if the current user has no row in usuarios.
            Extracto.idUsuarioNavigation = bd.usuarios.First(Function(x) x.idUsuario = bdFactu.db.Utilidades.idUsuario)
            resultado = EstadosAplicacion.Nuevo
        Else
            Extracto = bd.extractosbancarios.First(Function(x) x.idExtracto = _idExtracto.Value)
            resultado = EstadosAplicacion.Modificar
        End If

        DataContext = Extracto
        gcMovimientos.ItemsSource = Extracto.movimientosbancarios

        Return resultado
    End Function

    Public Overrides Function ObtieneBD() As ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "extractosbancarios"
        End Get
    End Property
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Every unsaved statement shares the same id string.
            If Estado = EstadosAplicacion.Nuevo Then Return "ExtractoBancario.Nuevo"
            Dim Extracto As bdFactu.db.extractosbancarios = DataContext
            Return "ExtractoBancario." & Extracto.idExtracto.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Extracto Bancario"
        End Get
    End Property

    Sub New(Optional idExtracto As Integer? = Nothing)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _idExtracto = idExtracto
    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = EstadosAplicacion.Modificar Then
            Dim Extracto As bdFactu.db.extractosbancarios
            Extracto = DataContext
            docpanel.Caption = "Extracto Bancario " & Extracto.idExtracto.ToString
            docpanel.Tag = "Extracto Bancario." & Extracto.idExtracto.ToString
        Else
            docpanel.Caption = "Extracto Bancario Nuevo"
            docpanel.Tag = "Extracto Bancario.Nuevo"
        End If
    End Sub
    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions come from the AP.SUPERADMINISTRATIVOS key, but creating and modifying are
        ' then switched off.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.SUPERADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
        ObtienePermisos.Nuevos = False
        ObtienePermisos.Modificar = False
    End Function

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucExtractosBancarios)
    End Sub


    Private Sub ucExtractoBancario_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim Extracto As bdFactu.db.extractosbancarios
        Extracto = DataContext
        ' Keeping the saved id makes the next EstableceDCPrincipal reload this record instead of
        ' starting a new one.
        _idExtracto = Extracto.idExtracto
    End Sub
End Class
