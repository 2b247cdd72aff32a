' Lists the invoices received by the current company, filtered by a date range, an optional search
' text and a "pending only" flag, and acts on the rows the user selects. Cargado sets the default
' date range. A refresh request or the search button then calls ObtienefacturasAsync, which reads
' the filter editors and runs ObtieneFacturasRecibidas, either on a worker thread or behind a
' splash screen. It binds the resulting list to gc. The context held in bd is created by ObtieneBD
' and shared by the queries, the permission lookup and the email action. Both actions briefly set
' gc's ItemsSource to the selected rows only and restore the full list in Finally.
Imports bdFactu
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports DevExpress.DataProcessing
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports Microsoft.EntityFrameworkCore
Imports System.IO
Imports System.Linq.Dynamic.Core
Imports System.Windows
Imports renveVik
Imports zalveVik
Imports zalveVik.Utilidades


Public Class ucFacturasRecibidas
    Inherits quataLio
    ''' <summary>
    ''' Stays Nothing until ObtieneBD assigns it, so every member that queries or saves through it
    ''' relies on that call having happened first.
    ''' </summary>
    Private bd As bdFactu.tscFactu

    Public Sub New()
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' Sets the date filter from the first of January of the current year to today, so a day in
    ''' March gives 1 January to that day.
    ''' </summary>
    Public Overrides Sub Cargado()

        Me.ContenedorAplicacion.btGuardar.IsVisible = False
        Me.ContenedorAplicacion.siEstado.IsVisible = False

        Dim hoy As Date = Date.Today

        teFechaFin.EditValue = hoy
        teFechaInicio.EditValue = New Date(hoy.Year, 1, 1)
        GridSeleccion = gc
        Me.HabilitarRefresco = True
    End Sub


    ''' <summary>
    ''' Loads only for a background or refresh request, and otherwise leaves the list as it is. The
    ''' load is started without being awaited, so Ninguno is returned before the list is filled.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        If Background OrElse Refrescar Then
            ObtienefacturasAsync(bd, Background)
        End If

        Return EstadosAplicacion.Ninguno
    End Function

    ''' <summary>
    ''' The idAccion values 1 and 2 are the two cases handled in ucFacturasRecibidas_EjecutarAccion,
    ''' and the first action is preselected.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim acc As List(Of Accion) = New List(Of Accion)
        acc.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERA EXCEL DE FACTURAS SELECCIONADAS"})
        acc.Add(New Accion With {.idAccion = 2, .Descripcion = "ENVIA EXCEL DE FRAS. SELECCIONADAS A ASESORIA"})

        Me.ContenedorAplicacion.cbAcciones.ItemsSource = acc
        Me.ContenedorAplicacion.beAcciones.EditValue = acc.First.idAccion

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Facturas de Proveedores/Gastos"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "FacturasRecibidas"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "facturasrecibidas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Facturas de Proveedores"
        End Get
    End Property

    ''' <summary>
    ''' Each call builds a new context and replaces the one in bd, which later queries and the email
    ''' action's save then use.
    ''' </summary>
    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")

        Return bd
    End Function


    ''' <summary>
    ''' Permissions come from the AP.ADMINISTRATIVOS profile for the current user, but deleting is
    ''' switched off whatever that profile grants.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As Permisos
        Dim p As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
        p.Eliminar = False
        Return p
    End Function

    ''' <summary>
    ''' Passing Nothing as the id opens the detail screen for a new invoice.
    ''' </summary>
    Private Sub Nuevo() Handles Me.BotonNuevoPulsado

        FuncionesDinamicas.AbrirAP(New ucFacturaRecibida(Nothing), OtrosParametros)

    End Sub


    ''' <summary>
    ''' The column's field name is lowercased before matching, so the case labels must stay
    ''' lowercase. The invoice column opens that invoice by idFactura, and the supplier name column
    ''' opens the supplier by idProveedor.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim fra As facturasrecibidas = gc.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "idfactura"
                Dim obj As Integer = fra.idFactura
                FuncionesDinamicas.AbrirAP(New ucFacturaRecibida(obj), OtrosParametros)
            Case "idproveedornavigation.razonsocial"
                Dim obj2 As Integer = fra.idProveedor
                FuncionesDinamicas.AbrirAP(New ucEntidad(obj2), OtrosParametros)
        End Select
    End Sub

    Private Sub ap_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar

    End Sub

    ''' <summary>
    ''' Only invoices whose supplier belongs to the current company are returned, with supplier and
    ''' user loaded. Each filter is added only when given: a missing date leaves that end open, both
    ''' bounds are inclusive, and SoloPendientes keeps rows with no FechaEnvioAsesoria.
    ''' </summary>
    Public Function ObtieneFacturasRecibidas(ByRef DataContext As Object, TextoBusqueda As String, FechaInicio As DateOnly?, FechaFin As DateOnly?, SoloPendientes As Boolean) As List(Of facturasrecibidas)
        Dim iFechaInicio As DateOnly? = FechaInicio
        Dim iFechaFin As DateOnly? = FechaFin

        Dim q As IQueryable(Of facturasrecibidas)
        Dim lis As List(Of facturasrecibidas) = New List(Of facturasrecibidas)
        Dim intentos As Integer = 0
' A failed query is retried up to three more times, for four attempts in all. After that the error
' is rethrown to the caller.
again:
        Try

            ' The query is rebuilt from scratch on every attempt, because the retry jumps back
            ' above this point.
            q = (From x In bd.facturasrecibidas
                 Where x.idProveedorNavigation.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa
                 ).Include(Function(x) x.idProveedorNavigation
                 ).Include(Function(x) x.idUsuarioNavigation
                                                    )

            If iFechaInicio IsNot Nothing Then _
                                q = q.Where(Function(x) x.FechaFactura >= iFechaInicio.Value)
            If iFechaFin IsNot Nothing Then _
                                q = q.Where(Function(x) x.FechaFactura <= iFechaFin.Value)
            If SoloPendientes Then _
                                q = q.Where(Function(x) x.FechaEnvioAsesoria Is Nothing)

            ' Search text becomes a Dynamic LINQ string. It is built with idFactura as the
            ' exact-match field and supplier name, supplier identity document and invoice number
            ' as search fields, with "and" passed as the joining word.
            If TextoBusqueda <> "" Then
                Dim ExprBusqueda As String
                Dim CamposExactos() As String = {"idFactura"}
                Dim CamposBusqueda() As String = {"idProveedorNavigation.RazonSocial", "idProveedorNavigation.DocumentoIdentidad", "NumeroFactura"}
                ExprBusqueda = zalveVik.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, CamposExactos, CamposBusqueda, Nothing, Nothing, "and")

                q = q.Where(ExprBusqueda)
            End If

            ' ToList is where the query actually runs, so database errors surface here and feed
            ' the retry count.
            lis = q.OrderByDescending(Function(x) x.FechaFactura).ToList

        Catch e As Exception
            intentos += 1
            If intentos > 3 Then
                Throw
            Else
                GoTo again
            End If
        End Try

        Return lis
    End Function


    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtienefacturasAsync(bd, False)
    End Sub


    ''' <summary>
    ''' The filter editors are read into locals on the UI thread first. A background load disables
    ''' the container and queries on a worker thread. Otherwise a splash is shown, unless one is
    ''' already open, and the query runs inline. On error the message is shown and the previous list
    ''' stays bound. Finally re-enables the container and closes the splash on both paths.
    ''' </summary>
    Public Async Sub ObtienefacturasAsync(bd As bdFactu.tscFactu, Background As Boolean)
        Try
            Dim lis As List(Of facturasrecibidas) = New List(Of facturasrecibidas)
            ' An empty search editor becomes "", which ObtieneFacturasRecibidas treats as no text
            ' filter.
            Dim TextoBusqueda As Object = If(teBusqueda.EditValue Is Nothing, "", teBusqueda.EditValue)
            Dim FechaInicio As DateOnly?
            Dim FechaFin As DateOnly?
            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = DateOnly.FromDateTime(CDate(teFechaInicio.EditValue))
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = DateOnly.FromDateTime(CDate(teFechaFin.EditValue))
            Dim SoloPendientes As Boolean = cbSoloPendientes.IsChecked.Value

            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                ' Only the captured locals are used inside the task, since the WPF editors may be
                ' read only on the UI thread.
                Await Task.Run(Sub()
                                   lis = ObtieneFacturasRecibidas(bd, CStr(TextoBusqueda), FechaInicio, FechaFin, SoloPendientes)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Facturas Recibidas ...")
                lis = ObtieneFacturasRecibidas(bd, CStr(TextoBusqueda), FechaInicio, FechaFin, SoloPendientes)
            End If

            ' The same list instance is used as both ItemsSource and DataContext.
            gc.ItemsSource = lis
            Me.DataContext = lis

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Runs the chosen action on the selected rows, or warns and stops if none are selected. Each
    ''' inner handler rewraps its error, so it reaches the outer handler, which logs it, closes any
    ''' splash and shows the message.
    ''' </summary>
    Private Sub ucFacturasRecibidas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try

            ' The full list is kept here so both Finally blocks can put it back after ItemsSource
            ' is narrowed to the selection.
            Dim lisFras As List(Of facturasrecibidas) = gc.ItemsSource
            Dim lisSeleccionadas As List(Of facturasrecibidas) = gc.ElementosSeleccionados.Cast(Of facturasrecibidas).ToList

            If lisSeleccionadas.Count = 0 Then
                DXMessageBox.Show("Antes debe seleccionar alguna factura recibida", "Atención")
                Exit Sub
            End If

            Select Case idAccion
                Case 1
                    Try
                        Dim d As New Microsoft.Win32.SaveFileDialog
                        d.FileName = Path.GetDirectoryName("Exportacion") & "FacturasRecibidas.xlsx".Trim
                        d.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
                        d.DefaultExt = ".xlsx"

                        If d.ShowDialog Then
                            ' The export through tv runs while ItemsSource holds only the
                            ' selection. The extension picks the format, and an extension other
                            ' than the three listed writes no file before the file is opened.
                            gc.ItemsSource = lisSeleccionadas
                            Select Case Path.GetExtension(d.FileName).ToLower
                                Case ".xls"
                                    tv.ExportToXls(d.FileName)
                                Case ".xlsx"
                                    tv.ExportToXlsx(d.FileName)
                                Case ".csv"
                                    tv.ExportToCsv(d.FileName)
                            End Select

                            Sistema.EjecutaFichero(d.FileName)
                        End If

                    Catch ex As Exception
                        Throw New Exception(ex.Message, ex)
                    Finally
                        gc.ItemsSource = lisFras
                    End Try
                Case 2
                    Try
                        ' The recipient address is the ValorAlfabeticoLargo of the enumeraciones
                        ' row coded CONF.EMAILASESORIA. If that row is missing, First throws and
                        ' the outer handler shows the error.
                        Dim CorreoAsesoria As String = (From x In bd.enumeraciones Where x.Codigo = "CONF.EMAILASESORIA").First.ValorAlfabeticoLargo

                        Dim dwec As dxwEnvioCorreo = New dxwEnvioCorreo(CorreoAsesoria, "", "", bdFactu.db.Utilidades.EmpresaActual.RazonSocial & " - Adjunto le remitimos listado de facturas recibidas solicitadas", "Distinguidos Sres., " & vbCrLf & "Adjunto le remitimos listado de facturas solicitadas", "FacturasRecibidas.xlsx")
                        If dwec.ShowDialog Then

                            ' The sending account is the current company's DEFECTO account, looked
                            ' up only after the user confirms the mail dialog.
                            Dim CuentaCorreo As cuentascorreo = (From x In bd.cuentascorreo Where x.Codigo = "DEFECTO" AndAlso x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa).First

                            gc.ItemsSource = lisSeleccionadas

                            ' The spreadsheet is built in memory and handed over as bytes,
                            ' together with the attachment name from the dialog, so no file is
                            ' written to disk.
                            Dim ms As New IO.MemoryStream()
                            tv.ExportToXlsx(ms)
                            Dim xSalida() As Byte = ms.ToArray

                            correos.GeneraRegistroCorreon(bd, dwec._Asunto, dwec._Cuerpo, CuentaCorreo, dwec._Destinatarios, dwec._CC, dwec._BCC, xSalida, dwec._Adjunto, Nothing, "FACTURASRECIBIDAS", Nothing)

                            ' These invoices are stamped only after the mail record is generated,
                            ' because a throw there skips this loop and the save. Once saved, they
                            ' no longer appear when SoloPendientes is checked.
                            For Each fr As facturasrecibidas In lisSeleccionadas
                                fr.FechaEnvioAsesoria = Now
                            Next

                            bd.GuardarCambios()
                        End If

                    Catch ex As Exception
                        Throw New Exception(ex.Message, ex)
                    Finally
                        gc.ItemsSource = lisFras
                    End Try

            End Select


        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show("Error " & ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Sub
End Class
