' Builds a yearly summary of customers whose invoices for the year chosen in teAnno add up to more
' than 3005.06, shows it in the grid gc, and offers two email actions on it. A search, refresh or
' background load calls Obtiene347Async, which runs Obtiene347 against the shared context bd,
' binds the rows and selects all of them. Action 1 exports the whole grid as a spreadsheet and
' records one email to an address read from enumeraciones. Action 2 records one email per selected
' customer, with that customer's invoices as a spreadsheet attachment. Every query uses bd, which
' is set only in ObtieneBD.
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports zalveVik
Imports System.IO
Imports System.Windows
Imports bdFactu
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports Permisos = renveVik.Permisos
Imports bdFactu.dbcontext
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports renveVik
Imports zalveVik.Utilidades
Imports renveVik.Extensiones.StringExtensions
Imports Microsoft.EntityFrameworkCore
Imports System.Net.Mail
Imports DevExpress.Xpf.Bars

Public Class ucModelo347
    Inherits quataLio

    ''' <summary>
    ''' Database context shared by all queries here, assigned only by ObtieneBD.
    ''' </summary>
    Dim bd As tscFactu
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Modelo 347"
    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Modelo347"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Modelo347"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' The idAccion values 1 and 2 must match the Case branches in uc_EjecutarAccion, and the first
    ''' action is preselected.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
        Dim dcAcciones As New List(Of Accion)
        dcAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "ENVIA LISTADO A ASESORÍA"})
        dcAcciones.Add(New Accion With {.idAccion = 2, .Descripcion = "ENVIA EMAIL CON LISTADO DE FACTURAS A CLIENTES SELECCIONADOS"})

        ContenedorAplicacion.cbAcciones.ItemsSource = dcAcciones
        If dcAcciones.Count > 0 Then
            ContenedorAplicacion.beAcciones.EditValue = dcAcciones.First.idAccion
        End If
    End Sub

    Public Overrides Sub Cargado()
        HabilitarRefresco = True
        ' Defaults the year to the previous calendar year.
        teAnno.EditValue = Now.Year - 1
        ' One grid serves for both searching and selection, so the host's selection applies
        ' directly to the summary rows.
        GridBusqueda = gc
        GridSeleccion = gc
        ContenedorAplicacion.btSeleccionar.IsChecked = True
    End Sub


    ''' <summary>
    ''' Queries only on refresh or background loading, and always reports the initial state.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As EstadosAplicacion
        If Refrescar OrElse Background Then
            ' Not awaited: the Async Sub returns before the rows arrive and handles its own
            ' errors.
            Obtiene347Async(bd, Background)
        End If
        Return EstadosAplicacion.Inicial
    End Function

    Public Overrides Function ObtieneBD() As ItsContexto
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Dim Permisos As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.idUsuario)
        ' Creating new records is always turned off for this view.
        Permisos.Nuevos = False
        Return Permisos
    End Function
    Public Sub New()

        ' Llamada requerida por el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub
    ''' <summary>
    ''' Loads the year's invoices with their customer, groups them in memory by idCliente, and keeps
    ''' groups whose TotalFactura sum is strictly above 3005.06. For example, invoices of 2000 and
    ''' 1005.06 total exactly 3005.06 and are left out, while one more cent includes the customer.
    ''' CIF and RazonSocial come from the first invoice's customer, and sums are rounded to two
    ''' decimals away from zero.
    ''' </summary>
    Public Function Obtiene347(ByRef DataContext As Object, ByVal BackGround As Boolean, año As Integer) As List(Of Mod347)
        Dim FechaDesde As DateOnly = New DateOnly(año, 1, 1)
        Dim FechaHasta As DateOnly = New DateOnly(año, 12, 31)
        Dim Intentos As Integer = 0
        While True
            Try

                ' ToList before GroupBy makes the grouping and the sums run in memory over every
                ' invoice of the year.
                Dim _d = bd.facturas.Include(Function(x) x.idClienteNavigation).Where(Function(x) x.FechaFactura >= FechaDesde AndAlso x.FechaFactura <= FechaHasta).ToList.GroupBy(Function(x) x.idCliente).Where(Function(x) x.Sum(Function(y) y.TotalFactura) > 3005.06).ToList

                Return (From x In _d Select New Mod347 With {.Año = año, .CIF = x.FirstOrDefault.idClienteNavigation.DocumentoIdentidad, .RazonSocial = x.FirstOrDefault.idClienteNavigation.RazonSocial, .BaseImponible = Math.Round(x.Sum(Function(y) y.TotalBaseImponible), 2, MidpointRounding.AwayFromZero), .IVA = Math.Round(x.Sum(Function(y) y.TotalIVA), 2, MidpointRounding.AwayFromZero), .TotalFacturado = Math.Round(x.Sum(Function(y) y.TotalFactura), 2, MidpointRounding.AwayFromZero)}).ToList
            Catch ex As Exception
                ' Foreground errors are rethrown at once. In the background the query is retried:
                ' failures raise Intentos to 1, 2, 3 and then 4, so the fourth failure is thrown.
                If Not BackGround Then
                    Throw New Exception(ex.Message, ex)
                Else
                    Intentos += 1
                    If Intentos > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If
                    Continue While
                End If
            End Try
        End While
    End Function

    ''' <summary>
    ''' Opens the entity for the current row by matching its CIF; First throws when no entity has
    ''' that document and takes the first when several do.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim _cif As String = CType(gc.CurrentItem, Mod347).CIF
        Dim idEntidad As Integer = bd.entidades.First(Function(x) x.DocumentoIdentidad = _cif).idEntidad
        FuncionesDinamicas.AbrirAP(New ucEntidad(idEntidad), OtrosParametros)

    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' A manual search runs in the foreground behind the splash screen.
        Obtiene347Async(bd, False)
    End Sub

    Private Sub uc_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Dim Data = CType(gc.ItemsSource, List(Of Mod347))
            Select Case idAccion
                Case 1  ' "ENVIA LISTADO A ASESORÍA"
                    Try
                        ' First throws when the CONF.EMAILASESORIA entry is missing, and the outer
                        ' Catch shows the error.
                        Dim EmailAsesoria As String = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.EMAILASESORIA").ValorAlfabeticoLargo
                        Dim _dxw As New dxwEnvioCorreo(EmailAsesoria, "", "", $"{Utilidades.EmpresaActual.RazonSocial} - Adjunto le remitimos listado Modelo 347", $"Distinguidos Sres., {vbCrLf}Adjunto le remitimos listado Modelo 347", "Modelo347.xlsx")
                        ' The record is built from the dialog's fields, which the user may have
                        ' edited, and only if the dialog was confirmed.
                        If _dxw.ShowDialog Then
                            Dim CuentaCorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "DEFECTO" AndAlso x.idEmpresa = Utilidades.EmpresaActual.idEmpresa)
                            gc.ItemsSource = Data
                            Dim Ms As New MemoryStream()
                            ' The spreadsheet is the table view tv exported as displayed, not the
                            ' raw list.
                            tv.ExportToXlsx(Ms)
                            Dim BytesExcel = Ms.ToArray()

                            bdFactu.db.correos.GeneraRegistroCorreon(bd, _dxw._Asunto, _dxw._Cuerpo, CuentaCorreo, _dxw._Destinatarios, _dxw._CC, _dxw._BCC, BytesExcel, _dxw._Adjunto, Nothing, "MODELO347", Nothing)
                        End If
                    Catch ex As Exception
                        Throw New Exception(ex.Message, ex)
                    End Try
                Case 2  ' "ENVIA EMAIL A LOS CLIENTES MARCADOS"
                    ' Only the checked rows are used; after each search all rows are selected by
                    ' default.
                    Dim clientes As List(Of Mod347) = gc.ElementosSeleccionados.Cast(Of Mod347).ToList
                    If clientes.Count() = 0 Then
                        DXMessageBox.Show("Antes debe seleccionar algún cliente", "Atención")
                        Exit Sub
                    End If
                    Dim Destinatarios = ""
                    ' The company's DEFECTO account must exist, or First throws before any email
                    ' is built.
                    Dim CuentaCorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "DEFECTO" AndAlso x.idEmpresa = Utilidades.EmpresaActual.idEmpresa)
                    Dim EmailsNoValidos As String = ""
                    Dim Correctos As Integer = 0
                    If DXMessageBox.Show($"Atención se van a enviar {clientes.Count().ToString} correos. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        DXSplashScreen.Show(Of SplashScreenJalberen)()
                        DXSplashScreen.SetState("Generando correos, por favor espere ...")

                        ' Customers whose entity has an empty email are listed by name and
                        ' skipped; the others are counted in Correctos.
                        For Each cliente In clientes
                            Dim _entidad = bd.entidades.First(Function(x) x.DocumentoIdentidad = cliente.CIF)
                            If _entidad.Email.NothingAVacio = "" Then
                                EmailsNoValidos &= _entidad.RazonSocial & vbCrLf
                            Else
                                Correctos += 1
                                Dim Asunto = $"{Utilidades.EmpresaActual.RazonSocial} - Adjunto le remitimos Listados de facturas correspondientes al modelo 347"
                                Dim Cuerpo = $"Distinguidos Sres., adjunto le remitimos Listados de facturas correspondientes al modelo 347, que suman un total de {cliente.TotalFacturado.ToString("c2")}"

                                ' Each customer's invoices for the row's year, matched by CIF and
                                ' ordered by date, are converted into the attached spreadsheet.
                                Dim _d = (From x In bd.facturas Where x.idClienteNavigation.DocumentoIdentidad = cliente.CIF AndAlso x.FechaFactura.Year = cliente.Año Select New With {x.NumeroFactura, x.FechaFactura, .BaseImponible = x.TotalBaseImponible, .IVA = x.TotalIVA, x.TotalFactura}).OrderBy(Function(x) x.FechaFactura).ToList
                                Dim Datos = IEnumerableAExcel(_d)
                                ' Email2 goes in the copy slot and the account's own Remitente in
                                ' the blind copy slot, unlike action 1, which takes both from the
                                ' dialog.
                                bdFactu.db.correos.GeneraRegistroCorreon(bd, Asunto, Cuerpo, CuentaCorreo, _entidad.Email, _entidad.Email2, CuentaCorreo.Remitente, Datos, $"Facturas-{cliente.Año.ToString()}.xlsx", _entidad.idEntidad, "ENTIDAD", _entidad.idEntidad)
                            End If
                        Next
                        If DXSplashScreen.IsActive Then
                            DXSplashScreen.Close()
                        End If

                    End If
                    ' These messages also run when the user answers No, in which case they report
                    ' zero emails.
                    If EmailsNoValidos <> "" Then
                        DXMessageBox.Show($"Los siguientes Clientes no tienen correo electrónico:  {EmailsNoValidos}", "Generación de correos")
                    End If
                    DXMessageBox.Show($"Se han generado {Correctos.ToString} correos electrónicos", "Generación de correos")

            End Select
        Catch ex As Exception
            ' Failures are logged through ErrorNoControladoAp before the message; the Finally
            ' block also closes any splash left open.
            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show($"Error {ex.Message}", "Error")
            Exit Sub
        Finally
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Integer.Parse throws on an empty or non-numeric year, and the Catch shows that error. A
    ''' background load disables the container and runs the query on a worker thread. A foreground
    ''' load shows the splash and queries on the calling thread. In both cases the rows are bound
    ''' and all of them selected.
    ''' </summary>
    Public Async Sub Obtiene347Async(ByVal bd As tscFactu, Background As Boolean)
        Try
            Dim data As New List(Of Mod347)
            Dim años As Integer = Integer.Parse(teAnno.Text.Trim)
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' The lambda writes into the captured data variable, which is read after the
                ' Await.
                Await Task.Run(Sub() data = Obtiene347(bd, Background, años))

            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)()
                End If

                DXSplashScreen.SetState("Buscando Facturas ...")
                data = Obtiene347(bd, Background, años)

            End If
            gc.ItemsSource = data
            Me.DataContext = data
            gc.SelectAll()
        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Re-enables the container even when the query failed, undoing the background path's
            ' disabling.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub
End Class
