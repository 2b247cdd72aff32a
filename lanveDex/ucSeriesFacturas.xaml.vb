' Lists the current company's invoice series in a grid, ordered by idSerieFactura, and opens
' ucSerieFactura to create or edit one. ObtieneBD creates the context kept in bd, and both the
' query and the permission lookup read bd, so it must run before them. Changing the cbIncluirBajas
' checkbox re-runs the query to show or hide series that have a FechaBaja.
Imports renveVik
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports Permisos = renveVik.Permisos
Imports zalveVik
Imports DevExpress.Xpf.Editors.Settings
Imports bdFactu.dbcontext
Imports rennoNo8.Extensiones

Public Class ucSeriesFacturas
    Inherits quataLio
    ''' <summary>
    ''' Set only by ObtieneBD.
    ''' </summary>
    Dim bd As bdFactu.tscFactu
    Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()
        HabilitarRefresco = True
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        ' GetValueOrDefault turns an unset (Nothing) checkbox into False, so in that case only
        ' series without a FechaBaja are shown.
        If cbIncluirBajas.IsChecked.GetValueOrDefault() = True Then
            gcSeries.ItemsSource = (From x In bd.seriesfacturas Where x.idEmpresa = Utilidades.EmpresaActual.idEmpresa Order By x.idSerieFactura).ToList
        Else
            gcSeries.ItemsSource = (From x In bd.seriesfacturas Where x.idEmpresa = Utilidades.EmpresaActual.idEmpresa And x.FechaBaja Is Nothing Order By x.idSerieFactura).ToList
        End If

        Return EstadosAplicacion.Normal
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Series de Facturas"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String = "SeriesFacturas"

    Public Overrides ReadOnly Property NombreTablaBase As String = "seriesfacturas"

    Public Overrides ReadOnly Property DescripcionRegistro As String = "Serie de Factura"

    Public Overrides Function ObtieneBD() As ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.idUsuario)
    End Function

    Private Sub cbIncluirBajas_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        ' Calls with all defaults, rebuilding the grid's list from the database.
        EstableceDCPrincipal()
    End Sub

    Private Sub ucSeriesFacturas_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' Passes Nothing instead of an id.
        AbrirAP(New ucSerieFactura(Nothing), OtrosParametros)
    End Sub

    Private Sub ucSeriesFacturas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Relies on the grid having a current row; its idSerieFactura selects the series that
        ' ucSerieFactura opens.
        Dim sf As seriesfacturas = gcSeries.CurrentItem
        AbrirAP(New ucSerieFactura(sf.idSerieFactura), OtrosParametros)
    End Sub
End Class
