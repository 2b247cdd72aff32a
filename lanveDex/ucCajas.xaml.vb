' Lists the current company's cash boxes in a grid and opens a detail view for the selected one or
' for a new one. ObtieneBD creates the context kept in bd, which EstableceDCPrincipal and
' ObtienePermisos then read, so it must run before them.
Imports bdFactu
Imports DevExpress.Xpf.Grid
Imports zalveVik

Public Class ucCajas
    Inherits quataLio

    Private DatacontextEstablecido As Boolean

    Private bd As tscFactu

    Sub New()

        Me.InitializeComponent()

    End Sub

    Public Overrides Sub Cargado()

        ' Hands the grid to the base class as its search grid.
        GridBusqueda = gc

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion


        ' Keeps only the current company's boxes, sorted by description; ToList runs the query
        ' once, so the grid holds a list rather than a live query.
        gc.ItemsSource = (From x In Me.bd.cajas Where x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa Order By x.Descripcion).ToList
        Return renveVik.EstadosAplicacion.Consultando

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()

        docpanel.Caption = "Cajas"


    End Sub
    ' Declaraciones
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Cajas"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "cajas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Caja"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        ' Stored in the field so the other methods share this context.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos

        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
    End Function

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar

        ' Takes the record from the grid's current row, not from Celda.
        Dim selectedRecord As bdFactu.db.cajas = Me.gc.CurrentItem
        Dim id = selectedRecord.idCaja
        FuncionesDinamicas.AbrirAP(New ucCaja(id), Me.OtrosParametros)

    End Sub
    Private Sub ucCajas_BotonNuevoPulsado() Handles MyBase.BotonNuevoPulsado

        ' Passes Nothing as the id, whereas the edit path passes the selected idCaja.
        FuncionesDinamicas.AbrirAP(New ucCaja(Nothing), Me.OtrosParametros)

    End Sub

End Class
