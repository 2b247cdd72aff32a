' Lets the user reconcile bank movements: pick active bank cajas and an optional date span, load
' their movimientoscaja rows into the grid, tick the ones found on the statement and save. The
' shared bd context is created in ObtieneBD and read by every query here. Searching fills the grid
' and, when supervised rows are shown, preselects those already stamped. Before saving, each row's
' selection decides whether its FechaSupervision is set or cleared. Clicking linked cells opens
' the related invoice, entity or movement screen.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports renveVik
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports bdFactu
Imports System.Windows
Imports zalveVik
Imports rennoNo8
Imports rennoNo8.Extensiones
Imports System.Linq.Dynamic.Core
Imports Microsoft.EntityFrameworkCore

Public Class ucConciliacionBancariaant
    Inherits quataLio

    ''' <summary>
    ''' Set only by ObtieneBD; the combo load, permission check, grid query and save all read it, so
    ''' it must exist before they run.
    ''' </summary>
    Dim bd As bdFactu.tscFactu


    Public Sub New()

        'This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Overrides Sub Cargado()
        ' The standard save button is shown and relabelled as the reconcile action.
        ContenedorAplicacion.btGuardar.IsVisible = True

        ContenedorAplicacion.btGuardar.Hint = "Conciliar movimientos seleccionados"

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion


        ' Only cajas of the current company without FechaBaja and with Tipo BANCO are offered.
        Dim ds = From x In bd.cajas Where x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa AndAlso x.FechaBaja.HasValue = False AndAlso x.Tipo = cajas.TipoCajaEnum.BANCO Order By x.Descripcion
        ' Materialised with ToList, so the combo holds a fixed list rather than a live query on
        ' bd.
        cbCajas.ItemsSource = ds.ToList


        Return EstadosAplicacion.EnEdicion

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()

        docpanel.Caption = "Conciliación Bancaria"

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ConciliacionBancaria"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "movimientoscaja"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Conciliación Bancaria"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As ItsContexto

        bd = tscFactu.NuevoContexto("", True, False, False, "")

        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As Permisos

        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)

    End Function


    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar


        'Aquí implementamos las funciones relativas al enlace entre este documento y otros

        Dim rw As movimientoscaja = gc.CurrentItem

        ' Field names are compared in lower case, so the Case labels must stay lower case.
        Select Case Celda.Column.FieldName.ToLower

            Case "referenciadocumento"
                ' A movement points to either an issued invoice (idFactura) or a received one
                ' (idFacturaRecibida); the Else branch takes the received one.
                If rw.idFactura.HasValue Then
                    AbrirAP(New ucFacturaEmitida(rw.idFactura.Value), OtrosParametros)
                Else
                    Dim ide = rw.idFacturaRecibida.Value
                    AbrirAP(New ucFacturaRecibida(ide), OtrosParametros)
                End If
            Case "razonsocial"
                Dim ide As Integer
                ' The entity is the issued invoice's client or the received invoice's supplier,
                ' read through navigations loaded by the Include calls in ObtieneMovimientosCaja.
                If rw.idFactura.HasValue Then
                    ide = rw.idFacturaNavigation.idCliente
                ElseIf rw.idFacturaRecibida.HasValue Then
                    ide = rw.idFacturaRecibidaNavigation.idProveedor
                End If

                AbrirAP(New ucEntidad(ide), OtrosParametros)

            Case "idmovimiento"
                Dim ide As Integer = rw.idMovimiento
                AbrirAP(New ucMovimientoCaja(ide), OtrosParametros)
        End Select

    End Sub
    Private Sub ap_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles MyBase.AntesGuardar

        ' Pushes any pending cell edit into its row before selections and values are read.
        tv.CommitEditing()

        Dim ahora = bd.AhoraMySql

        ' Clearing the filter makes filtered-out rows visible again, so the loop also sets or
        ' clears their supervision instead of leaving them untouched.
        gc.FilterCriteria = Nothing

        For t = 0 To gc.VisibleRowCount - 1

            ' EstableceSupervision walks a group row's children in turn, so rows in
            ' collapsed groups at any level are reached.
            EstableceSupervision(gc.GetRowHandleByVisibleIndex(t), ahora)

        Next

    End Sub
    Private Sub EstableceSupervision(rw As Integer, ahora As Date)

        If gc.IsGroupRowHandle(rw) = False Then

            Dim fila As movimientoscaja = gc.GetRow(rw)

            If tv.IsRowSelected(rw) = True Then

                ' A selected row is stamped only if it has no date yet, so an already reconciled
                ' row keeps its original FechaSupervision; an unselected row loses it.
                If fila.FechaSupervision Is Nothing Then fila.FechaSupervision = Now

            Else
                If fila.FechaSupervision IsNot Nothing Then fila.FechaSupervision = Nothing


            End If

        Else
            ' Group rows carry no data; recursion descends until data rows are reached.
            For tg = 0 To gc.GetChildRowCount(rw) - 1
                EstableceSupervision(gc.GetChildRowHandle(rw, tg), ahora)
            Next

        End If

    End Sub
    Private Sub ObtieneMovimientosCaja()

        Try
            Dim idCajas = New List(Of Integer)
            ' With no caja chosen, idCajas stays empty and the final Contains filter returns no
            ' rows.
            If cbCajas.EditValue IsNot Nothing Then
                ' A multi-select editor can return List(Of Object); each item is converted with
                ' CInt.
                If cbCajas.EditValue.GetType = GetType(List(Of Object)) Then
                    For Each item In DirectCast(cbCajas.EditValue, List(Of Object))
                        Dim ids = CInt(item)
                        idCajas.Add(ids)
                    Next
                Else
                    idCajas = TryCast(cbCajas.EditValue, List(Of Integer))
                End If

            End If
            ' The Include calls load user, caja, invoice client and supplier data with the rows,
            ' which ap_Enlazar reads later.
            Dim d = From x In bd.movimientoscaja.Include(Function(x) x.idUsuarioNavigation).Include(Function(x) x.idCajaNavigation).Include(Function(x) x.idFacturaNavigation.idClienteNavigation).Include(Function(x) x.idFacturaRecibidaNavigation.idProveedorNavigation)
            If cbIncluirSupervisados.IsChecked = False Then d = d.Where(Function(x) x.FechaSupervision Is Nothing)
            If teFechaInicial.EditValue IsNot Nothing Then
                Dim d1 = CDate(teFechaInicial.EditValue)
                ' Bounds are cut to whole days: a start at day D 09:15 becomes D 00:00, and an end
                ' at day E 14:30 becomes E+1 00:00 with a strict less-than, so all of day E is
                ' included.
                Dim finicial = New Date(d1.Year, d1.Month, d1.Day, 0, 0, 0)
                d = d.Where(Function(x) x.Fecha >= finicial)
            End If
            If teFechaFinal.EditValue IsNot Nothing Then
                Dim d2 = CDate(teFechaFinal.EditValue)
                Dim ffinal = New Date(d2.Year, d2.Month, d2.Day, 0, 0, 0).AddDays(1)
                d = d.Where(Function(x) x.Fecha < ffinal)
            End If


            ' The query runs at ToList; the same list becomes the control's DataContext.
            gc.ItemsSource = d.Where(Function(x) idCajas.Contains(x.idCaja)).ToList
            DataContext = gc.ItemsSource
            ' Already supervised rows are preselected so that saving without touching them keeps
            ' their FechaSupervision, since ap_AntesGuardar clears it on every unselected row.
            If cbIncluirSupervisados.IsChecked Then
                For t1 = 0 To gc.VisibleRowCount - 1
                    Dim rw = gc.GetRowHandleByVisibleIndex(t1)
                    MarcaSeleccionados(rw)
                Next
            End If


        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

        End Try
    End Sub
    ''' <summary>
    ''' Follows the same walk as EstableceSupervision: group rows recurse into their children, and
    ''' data rows are selected when they carry a FechaSupervision.
    ''' </summary>
    Private Sub MarcaSeleccionados(rw As Integer)

        If gc.IsGroupRowHandle(rw) = False Then
            Dim fila As movimientoscaja = gc.GetRow(rw)
            If fila.FechaSupervision IsNot Nothing Then gc.SelectItem(rw)
        Else

            For tg = 0 To gc.GetChildRowCount(rw) - 1
                MarcaSeleccionados(gc.GetChildRowHandle(rw, tg))
            Next

        End If


    End Sub

    Private Sub btBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' Each search rebuilds the grid from bd with the current caja, date and supervised
        ' filters.
        ObtieneMovimientosCaja()
    End Sub


End Class
