' Shows one cash box (a cajas row) and lists its cash movements in a grid, filtered by a date
' range and by whether closed movements are included. EstableceDCPrincipal either builds a new box
' for the current company or loads the one whose id is kept in _idCaja, sets it as DataContext and
' then fills the grid. Every query goes through the bd context, which only ObtieneBD assigns. The
' filter controls re-run the movement query when they change, and clicking grid cells opens the
' related forms. The single action closes the box and refreshes, and saving stores the box id for
' later loads.
Imports System.Windows
Imports bdFactu
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports Microsoft.EntityFrameworkCore
Imports renveVik
Imports zalveVik

Public Class ucCaja
    Inherits quataLio

    ''' <summary>
    ''' Context used by every query here; it is replaced each time ObtieneBD runs.
    ''' </summary>
    Dim bd As tscFactu
    ''' <summary>
    ''' Nothing means the form works on a new, unsaved box.
    ''' </summary>
    Friend _idCaja As Integer?
    Public Overrides Function EstableceDCPrincipal(
        Optional ByVal Background As Boolean = False,
        Optional ByVal FuerzaNuevo As Boolean = False,
        Optional ByVal Refrescar As Boolean = False
    ) As EstadosAplicacion
        Dim rval As EstadosAplicacion
        Dim md As cajas
        ' By De Morgan this is FuerzaNuevo, or the state is already Nuevo, or there is no id; any
        ' of these yields a blank box.
        If FuerzaNuevo OrElse Not (Estado <> EstadosAplicacion.Nuevo AndAlso _idCaja IsNot Nothing) Then
            md = New cajas
            md.idEmpresa = BdFactu.db.Utilidades.EmpresaActual.idEmpresa
            Me.DataContext = md
            _idCaja = Nothing
            rval = EstadosAplicacion.Nuevo
        Else
            ' First throws if no box has this id.
            md = bd.cajas.Where(Function(x) x.idCaja = _idCaja).First
            rval = EstadosAplicacion.Edicion
        End If
        Me.DataContext = md

        ' Must run after DataContext is set, because the movement query reads the box id from it.
        ObtieneMovimientos()

        'Acciones
        Dim lm = New List(Of Accion)
        ' Id 1 is the only action and is the one ucCaja_EjecutarAccion acts on.
        lm.Add(New Accion With {.idAccion = 1, .Descripcion = "CERRAR CAJA"})
        Me.ContenedorAplicacion.cbAcciones.ItemsSource = lm
        Me.ContenedorAplicacion.beAcciones.EditValue = lm.First.idAccion

        Return rval
    End Function

    Private Sub ObtieneMovimientos()

        If Me.DataContext IsNot Nothing Then

            Dim md As cajas = Me.DataContext
            ' The query is composed lazily; each filter below adds a condition and nothing runs
            ' until ToList.
            Dim l = bd.movimientoscaja.
                Include(Function(x) x.idMovimientoCierreNavigation).
                Where(Function(x) x.idCaja = md.idCaja)
            Dim FInicial As Date? = Me.teFechaInicial.EditValue
            Dim FFinal As Date? = Me.teFechaFinal.EditValue
            If Not Me.cbIncluirCerrados.IsChecked Then
                ' With the box unchecked, movements already tied to a closing movement are left
                ' out.
                l = l.Where(Function(x) x.idMovimientoCierre Is Nothing)
            End If
            If FInicial IsNot Nothing Then
                l = l.Where(Function(x) x.Fecha >= FInicial)
            End If
            If FFinal IsNot Nothing Then
                ' Makes the end date inclusive: a final day D becomes Fecha < D+1 at midnight, so
                ' movements at any time on D still match.
                FFinal = FFinal.Value.AddDays(1)
                l = l.Where(Function(x) x.Fecha < FFinal)
            End If
            ' The client and supplier navigations are loaded here so the grid can show them from
            ' the materialised list.
            Me.gcMovimientos.ItemsSource = l.Include(Function(x) x.idFacturaNavigation.idClienteNavigation).
                Include(Function(x) x.idFacturaRecibidaNavigation.idProveedorNavigation).
                OrderBy(Function(x) x.Fecha).ToList
        Else
            Me.gcMovimientos.ItemsSource = Nothing

        End If

    End Sub
    ''' <summary>
    ''' Gestiona la obtención del contexto heredado
    ''' </summary>
    Public Overrides Function ObtieneBD() As ItsContexto
        ' Each call creates a fresh context and overwrites bd.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "cajas"
        End Get
    End Property

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then
                Return "Caja.Nuevo"
            Else
                ' Outside Nuevo state the DataContext is expected to be a cajas with an id.
                Return "Caja." & CType(DataContext, cajas).idCaja.ToString
            End If
        End Get
    End Property
    ''' <summary>
    ''' Descripción de una entidad
    ''' </summary>
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Caja"
        End Get
    End Property

    Public Sub New(
        Optional ByVal idCaja As Integer? = Nothing
        )
        InitializeComponent()
        Me._idCaja = idCaja
    End Sub
    ''' <summary>
    ''' Método heredado para estableces DataContext secundarios
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
        ' Fills the type combo from the TipoCajaEnum values.
        Me.cbTipo.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(db.cajas.TipoCajaEnum))
    End Sub
    Public Overrides Sub EstableceTitulo()
        If Estado = EstadosAplicacion.Edicion Then
            With (CType(Me.DataContext, cajas))
                Me.docpanel.Caption = "Caja " & .Descripcion
                Me.docpanel.Tag = "Caja." & .idCaja.ToString
            End With
        Else
            Me.docpanel.Caption = "Caja Nuevo"
            Me.docpanel.Tag = "Caja.Nuevo"
        End If
    End Sub
    ''' <summary>
    ''' Recupera permisos del usuario sobre el AP
    ''' </summary>
    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions come from the shared "AP.ADMINISTRATIVOS" key, not from a cash-box-specific
        ' key.
        Return Comun.ObtienePermisos(bd, "AP." & "ADMINISTRATIVOS", BdFactu.db.Utilidades.idUsuario)
    End Function

    ''' <summary>
    '''establece el control de búsqueda
    ''' </summary>
    Public Overrides Sub Cargado()
        ' Sets the search control type to ucCajas.
        Me.Tipo_ucControlBusqueda = GetType(ucCajas)
    End Sub

    Private Sub TeFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)
        ObtieneMovimientos()
    End Sub

    Private Sub CbIncluirCerrados_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)
        ' Turning the closed filter on or off fills any empty date with defaults (the last 30 days
        ' up to today), so the query is always bounded by a date range.
        If Not CType(Me.teFechaInicial.EditValue, Date?).HasValue Then
            Me.teFechaInicial.EditValue = Now.AddDays(-30).Date
        End If
        If Not CType(Me.teFechaFinal.EditValue, Date?).HasValue Then
            Me.teFechaFinal.EditValue = Now.Date
        End If
        ObtieneMovimientos()
    End Sub

    Private Sub TeFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)
        ObtieneMovimientos()
    End Sub

    Private Sub ucCaja_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The row under the cell drives which form opens. Field names are lower-cased, so the
        ' cases below match regardless of case.
        Dim md As movimientoscaja = Me.gcMovimientos.CurrentItem

        With Celda
            Select Case .Column.FieldName.ToLower
                Case "idmovimiento"
                    FuncionesDinamicas.AbrirAP(New ucMovimientoCaja(md.idMovimiento), Me.OtrosParametros)
                Case "referenciadocumento"
                    ' Movement types other than Venta and CompraGasto open nothing.
                    Select Case md.Tipo
                        Case TipoMovimientoEnum.Venta
                            FuncionesDinamicas.AbrirAP(New ucFacturaEmitida(md.idFactura), Me.OtrosParametros)
                        Case TipoMovimientoEnum.CompraGasto
                            FuncionesDinamicas.AbrirAP(New ucFacturaRecibida(md.idFacturaRecibida), Me.OtrosParametros)
                    End Select
                Case "razonsocial"
                    FuncionesDinamicas.AbrirAP(New ucEntidad(md.idEntidad), Me.OtrosParametros)
            End Select
        End With
    End Sub

    Private Sub ucCaja_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Dim md As cajas = Me.DataContext
        ' Any action other than 1 is ignored.
        If idAccion <> 1 Then
            Exit Sub
        End If

        If DXMessageBox.Show("¿Está seguro de querer cerrar la caja " & md.Descripcion & "?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
            ' The text returned by CierraCaja is shown to the user, and RefrescaUC then reloads
            ' the form so movements closed by the action appear updated.
            DXMessageBox.Show(ListadosYProcesos.CierraCaja(md.idCaja, True), "Cierre de Caja " & md.Descripcion)
            Me.RefrescaUC(False, False)
        End If

    End Sub

    Private Sub ucCaja_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim md As cajas = Me.DataContext
        ' Keeps the id assigned on save, so a later EstableceDCPrincipal outside Nuevo state
        ' reloads this box instead of building a blank one.
        Me._idCaja = md.idCaja
    End Sub
End Class
