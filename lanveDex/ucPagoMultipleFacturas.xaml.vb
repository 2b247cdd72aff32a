' Records customer payments for several invoices at once. The user picks a customer, loads that
' customer's invoices that still have an amount pending, ticks the ones to settle and pays them
' into a chosen cash box on a chosen date. The grid's ItemsSource list is the shared state:
' btMostrar_Click fills it, while CalculaTotalAPagar and btPagar_Click read the ticked rows
' (Marca_TMP) from it. The field bd is only set in ObtieneBD, and every query and save goes
' through it, so ObtieneBD must run before EstableceDCPrincipal or any button handler. After
' paying, one PDF of receipts is built from the "RECIBO" template, saved where the user chooses,
' and the invoice list is reloaded.
Imports System.Linq.Dynamic.Core

Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.LayoutControl

Imports renveVik
Imports zalveVik
Imports bdFactu
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports bdFactu.dbcontext
Imports GalvoLia
Imports lanveDex.Informes
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.Win32
Imports System.IO

Public Class ucPagoMultipleFacturas

    ''' <summary>
    ''' Context created by ObtieneBD; the invoices shown in the grid and the movements added to them
    ''' are saved through this same instance.
    ''' </summary>
    Private bd As tscFactu

#Region "Propiedades"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Shows only the Save button of the shared bar, hides New and the status item, and switches
    ''' off automatic refresh.
    ''' </summary>
    Public Overrides Sub Cargado()
        ' Estable propiedades en el BarManager
        ContenedorAplicacion.btGuardar.IsVisible = True
        ContenedorAplicacion.btNuevo.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False
        HabilitarRefresco = False
    End Sub


    ''' <summary>
    ''' Fills the customer combo with client entities of the current company and the cash-box combo
    ''' with that company's boxes sorted by description. It defaults the payment date to today. It
    ''' ignores all three parameters and always returns the editing state.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion


        cbRazonSocial.ItemsSource = bd.entidades.Where(Function(x) x.EsCliente AndAlso x.idEmpresa = db.Utilidades.EmpresaActual.idEmpresa).ToList
        cbCaja.ItemsSource = bd.cajas.Where(Function(x) x.idEmpresa = db.Utilidades.EmpresaActual.idEmpresa).OrderBy(Function(x) x.Descripcion).ToList
        deFechaPago.EditValue = Now.Date

        Return EstadosAplicacion.Editando

    End Function


    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub


    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Cobro Múltiple de Fras. Clientes"
    End Sub


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "PagoMultiple"
        End Get
    End Property


    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "facturas"
        End Get
    End Property


    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Cobro Multiple de Facturas A Clientes"
        End Get
    End Property


    Public Overrides Function ObtieneBD() As ItsContexto
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function


    ''' <summary>
    ''' Takes the current user's permissions for "AP.ADMINISTRATIVOS", then clears delete, new and
    ''' modify, so the generic record actions stay off; payments go through btPagar_Click instead.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As Permisos

        Dim Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)
        Permisos.Eliminar = False
        Permisos.Nuevos = False
        Permisos.Modificar = False

        Return Permisos

    End Function


#End Region



#Region "Funciones y subs compartidos con otras clases"


    ''' <summary>
    ''' Opens the invoice when its number is clicked, or the customer entity when the customer name
    ''' is clicked, both for the grid's current row. The field name is lower-cased before matching,
    ''' and other columns do nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim Factura As facturas = gcFacturas.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "numerofactura"
                Dim idFactura As Integer = Factura.idFactura
                AbrirAP(New ucFacturaEmitida(idFactura, Nothing), OtrosParametros)
            Case "idclientenavigation.razonsocial"
                Dim idEntidad As Integer = Factura.idCliente
                AbrirAP(New ucEntidad(idEntidad), OtrosParametros)
        End Select
    End Sub


#End Region



#Region "Funciones y subs de los generales de la AP"

    Private Sub btMostrar_Click(sender As Object, e As RoutedEventArgs)
        Try
            If cbRazonSocial.EditValue Is Nothing Then
                DXMessageBox.Show("Seleccione primero el cliente", "Atención")
            Else
                Dim idCliente As Integer
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando facturas ...")
                idCliente = cbRazonSocial.EditValue
                ' The database filters by customer and sorts by invoice date. The pending-amount
                ' test runs only after the first ToList, on the loaded objects, so invoices with
                ' zero pending are dropped while negative amounts are kept. The included movements
                ' are what btPagar_Click later sums.
                Dim Facturas As List(Of facturas) = bd.facturas.Include(Function(x) x.movimientoscaja).Include(Function(x) x.idClienteNavigation).Include(Function(x) x.idUsuarioNavigation).Where(Function(x) x.idCliente = idCliente).OrderBy(Function(x) x.FechaFactura).ToList.Where(Function(x) x.ImportePendiente <> 0).ToList
                gcFacturas.ItemsSource = Facturas
                ' A new list starts with the ticks as loaded, so the total is rebuilt from it.
                CalculaTotalAPagar()
            End If

            ' Also reached when no customer was chosen and no splash was opened, so the IsActive
            ' check keeps Close from being called needlessly.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Sets only the customer combo from the dialog's choice; the invoices are not loaded until
    ''' Mostrar is pressed.
    ''' </summary>
    Private Sub BiBuscarCliente_Click(sender As Object, e As RoutedEventArgs)
        ' Buscar el nombre del cliente
        Dim x As New dxwEntidades(bd, True, False)
        If x.ShowDialog Then
            cbRazonSocial.EditValue = x.Entidad.idEntidad
        End If
    End Sub


    ''' <summary>
    ''' Adds ImportePendiente over the ticked rows and rounds to two decimals away from zero; for
    ''' example, ticks on 100.25 and 49.75 give 150.
    ''' </summary>
    Private Sub CalculaTotalAPagar()
        Dim Facturas As List(Of facturas) = gcFacturas.ItemsSource
        Facturas = Facturas.Where(Function(x) x.Marca_TMP).ToList
        Dim TotalAPagar As Double = Facturas.Sum(Function(x) x.ImportePendiente)
        teTotalAPagar.EditValue = Math.Round(TotalAPagar, 2, MidpointRounding.AwayFromZero)
    End Sub


    Private Sub tv_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles tv.CellValueChanging
        ' Commits the edit first so the new tick reaches Marca_TMP before the total reads it;
        ' otherwise the total would reflect the previous state.
        tv.CommitEditing()
        CalculaTotalAPagar()
    End Sub


    ''' <summary>
    ''' Validation failures are thrown as exceptions and end up as the message in the catch, before
    ''' anything is saved.
    ''' </summary>
    Private Sub btPagar_Click(sender As Object, e As RoutedEventArgs)
        Try
            If deFechaPago.EditValue Is Nothing Then
                Throw New Exception("La fecha de pago es obligatoria")
            End If
            Dim FechaPago As Date = deFechaPago.EditValue
            If cbCaja.EditValue Is Nothing Then
                Throw New Exception("La caja de pago es obligatoria")
            End If
            Dim Facturas As List(Of facturas) = gcFacturas.ItemsSource
            Facturas = Facturas.Where(Function(x) x.Marca_TMP).ToList
            Dim idCaja As Integer = cbCaja.EditValue
            Dim c As cajas = bd.cajas.First(Function(x) x.idCaja = idCaja)
            If Facturas.Count = 0 Then
                Throw New Exception("Seleccione al menos una factura para pagar")
            End If

            Dim ListaMovimientos As New List(Of movimientoscaja)
            Dim Linea As movimientoscaja
            ' Each ticked invoice gets one entry movement for its whole pending amount.
            ' SaveChanges runs once per invoice, so an error partway leaves the earlier invoices
            ' paid and stored, and the catch only shows the message.
            For Each f As facturas In Facturas
                ' Anotamos los pagos
                Linea = New movimientoscaja With {
                                              .idFacturaNavigation = f,
                                              .Importe = f.ImportePendiente,
                                              .Tipo = renveVik.Movimientos.Tipos.Entrada,
                                              .idCaja = idCaja,
                                              .Fecha = FechaPago,
                                              .FechaCreacion = Now,
                                              .idUsuario = db.Utilidades.idUsuario,
                                              .Observaciones = If(teObservaciones.EditValue IsNot Nothing, teObservaciones.EditValue.ToString, "")}
                Linea.EstableceNumeroRecibo()
                f.movimientoscaja.Add(Linea)
                ' Sums the movements attached to the invoice, the new receipt included, so an
                ' invoice paid in full is left with nothing pending.
                f.ImportePagado = Math.Round(f.movimientoscaja.Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)
                ' Keeps only the calendar date of the chosen payment date as a DateOnly.
                f.FechaPago = New DateOnly(FechaPago.Year, FechaPago.Month, FechaPago.Day)
                bd.SaveChanges()
                ListaMovimientos.Add(Linea)
            Next
            ' La mayoría de datos se mantienen. Es para ahorrar tiempo en pagos de cuotas inferiores a la del recibo
            teObservaciones.EditValue = ""

            ' Sacamos el pdf
            Dim p As String = "RECIBO"
            ' Looked up after all payments are saved; if no template has this code, First throws
            ' and the payments stay recorded without a PDF.
            Dim Plantilla As plantillas = bd.plantillas.First(Function(x) x.Codigo = p)
            DXMessageBox.Show("Se han pagado " & Facturas.Count.ToString & " facturas. Seleccione ahora el fichero dónde se guardará el pdf de los recibos correspondientes.", "Atención")
            ' A single PDF holds the receipts for every movement created in this run, in invoice
            ' order.
            Dim pdf As Byte() = GuardaInformeEnPdf(bd, Plantilla.idPlantilla, ListaMovimientos)

            Dim SaveFileDialog As New SaveFileDialog With {
                .FileName = "Pago Facturas " & FechaPago.ToString("yyyy-MM-dd") & ".pdf",
                .Filter = "Fichero PDF|*.pdf",
                .DefaultExt = ".pdf"
                }
            ' If the dialog is cancelled the PDF is discarded, but the payments remain.
            If SaveFileDialog.ShowDialog Then
                File.WriteAllBytes(SaveFileDialog.FileName, pdf)
                Sistema.EjecutaFichero(SaveFileDialog.FileName)
            End If
            RefrescaAplicaciones()
            ' Reloads the same customer's invoices, so fully paid invoices, now with nothing
            ' pending, drop out of the grid and the total is recomputed.
            btMostrar_Click(Nothing, Nothing)

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub


    ''' <summary>
    ''' F6 in the customer combo opens the same search dialog as the search button.
    ''' </summary>
    Private Sub cbRazonSocial_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles cbRazonSocial.PreviewKeyDown
        If e.Key = Input.Key.F6 Then BiBuscarCliente_Click(Nothing, Nothing)
    End Sub


#End Region

End Class
