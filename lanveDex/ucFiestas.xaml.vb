' Shows every fiestas row in the grid gcFiestas, newest date first, and opens the ucFiesta editor
' from it. Linking a row opens the editor on that row's id, and the new button opens a blank
' editor. ObtieneBD stores the context in bd, which EstableceDCPrincipal and ObtienePermisos both
' read.
Imports System.Windows.Controls
Imports bdFactu
Imports bdFactu.db.Utilidades
Imports zalveVik
Imports DevExpress.Xpf.Bars
Imports zalveVik.renveVikGlobales
Imports renveVik

Imports DevExpress.Xpf.Grid
Public Class ucFiestas
    Inherits zalveVik.quataLio


    Private bd As tscFactu

    Public Overrides Sub Cargado()

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' ToList loads the rows once, so the grid shows a snapshot until this method runs again;
        ' Ninguno is returned because no single record is being edited.
        gcFiestas.ItemsSource = (From Fiesta In bd.fiestas Order By Fiesta.Fecha Descending).ToList

        Return EstadosAplicacion.Ninguno
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Fiestas"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Fiestas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "fiestas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Fiestas"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As ItsContexto
        bd = tscFactu.NuevoContexto("", True, False, False, "")

        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)

    End Function

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' CurrentItem is the grid's focused row, cast to db.fiestas, and its id selects the record
        ' the editor loads.
        Dim idFiesta As Integer = CType(gcFiestas.CurrentItem, db.fiestas).idFiesta

        FuncionesDinamicas.AbrirAP(New ucFiesta(idFiesta), OtrosParametros)

    End Sub

    Private Sub ucFiestas_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' Without an id, ucFiesta starts a new row dated today.
        FuncionesDinamicas.AbrirAP(New ucFiesta, OtrosParametros)
    End Sub


End Class
