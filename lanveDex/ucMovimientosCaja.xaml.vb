' Lists cash movements in a DevExpress grid, filtered by free text, a date range and whether
' movements already tied to a closing are shown. Loading starts from EstableceDCPrincipal or the
' search button and goes through ObtienemovimientosAsync, which runs ObtieneMovimientosCaja either
' on a background task or on the UI thread behind a splash screen, then binds the list to the grid
' and DataContext. The context bd is created in ObtieneBD and is then used for loading,
' permissions, printing and the email action, so ObtieneBD has to run before any of them. Clicking
' linked cells opens related records or prints a report, and one action emails the selected rows
' as an Excel file.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports zalveVik
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports Microsoft.EntityFrameworkCore
Imports System.Linq.Dynamic.Core
Imports rennoNo8.Extensiones
Partial Public Class ucMovimientosCaja

    Dim bd As bdFactu.tscFactu
    ''' <summary>
    ''' Field paths handed to GeneraExpresionBusqueda: numeric fields here, text fields below. The
    ''' dotted text paths follow the navigation properties that the search query loads with Include.
    ''' </summary>
    Private _CamposBusquedaNumericos() As String = {"idMovimiento", "Importe"}
    Private _CamposBusquedaAlfabeticos() As String = {"idFacturaNavigation.idClienteNavigation.RazonSocial", "idFacturaNavigation.idClienteNavigation.DocumentoIdentidad", "idFacturaNavigation.NumeroFactura", "idFacturaRecibidaNavigation.idProveedorNavigation.RazonSocial", "idFacturaRecibidaNavigation.idProveedorNavigation.DocumentoIdentidad", "idFacturaRecibidaNavigation.NumeroFactura"}

#Region "Funciones Generales usercontrol"
    Public Overrides Sub Cargado()

        'Ocultamos Boton General Guardar
        Me.ContenedorAplicacion.btGuardar.IsVisible = False
        Me.ContenedorAplicacion.siEstado.IsVisible = False

        'Por defecto la fecha de Fin
        Dim f As Date = Date.Today
        ' The default window runs from 30 days before today up to today. The query makes the end
        ' date inclusive, so it covers 31 calendar days.
        teFechaFin.EditValue = f

        'Por defecto el intervalo de la fecha de Inicio
        teFechaInicio.EditValue = f.AddDays(-30)

        'Ajustamos GridSeleccion para que el botoncito funcione de manera automática
        GridSeleccion = gc

    End Sub

#End Region

#Region "Funciones DataContext de controles"

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion
        ' The query runs only for background or refresh calls. Any other call returns Listando
        ' without touching the grid.
        If Background OrElse Refrescar Then
            ' ObtienemovimientosAsync is an Async Sub, so this returns before the data has loaded
            ' and its errors never reach the caller.
            ObtienemovimientosAsync(bd, Background)
        End If
        Return renveVik.EstadosAplicacion.Listando
    End Function


    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim Acciones As New List(Of zalveVik.Accion)
        ' Only one action is offered. Its idAccion 1 is the value matched in
        ' ucMovimientosCaja_EjecutarAccion, and it is preselected below.
        Acciones.Add(New zalveVik.Accion With {.idAccion = 1, .Descripcion = "ENVIA EXCEL DE MOVIMIENTOS SELECCIONADOS A ASESORIA"})
        Me.ContenedorAplicacion.cbAcciones.ItemsSource = Acciones
        Me.ContenedorAplicacion.beAcciones.EditValue = Acciones.First.idAccion
    End Sub

#End Region


#Region "Propiedades heredadas de UserControl: Título, Identificador del UserControl, Tabla principal BD asociada"
    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Movimientos Caja"
    End Sub


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "movimientoscaja"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "movimientoscaja"
        End Get
    End Property


    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Movimientos Caja"
        End Get
    End Property

#End Region


#Region "Gestión Arranque, Permisos, Carga de Datos..."

    ''' <summary>
    ''' Según UserControl tipo forma
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        Me.bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return Me.bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
    End Function

#End Region

    ''' <summary>
    ''' Handles clicks on link cells for the grid's current row, choosing the behaviour from the
    ''' lower-cased field name of the clicked column.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim r As bdFactu.db.movimientoscaja = gc.CurrentItem

        Select Case Celda.Column.FieldName.ToLower
            Case "referenciadocumento"
                Dim idFac As Integer
                ' A movement with an issued invoice opens that invoice. Otherwise the received
                ' invoice id is used.
                If r.idFactura IsNot Nothing Then
                    idFac = r.idFactura
                    FuncionesDinamicas.AbrirAP(New ucFacturaEmitida(idFac), OtrosParametros)
                Else
                    idFac = r.idFacturaRecibida
                    FuncionesDinamicas.AbrirAP(New ucFacturaRecibida(idFac), OtrosParametros)
                End If


            Case "razonsocial"
                Dim idEntidad As Integer
                If r.idFactura IsNot Nothing Then
                    idEntidad = r.idFacturaNavigation.idCliente
                ElseIf r.idFacturaRecibidaNavigation IsNot Nothing Then
                    ' When there is no issued invoice, the received invoice is used if the
                    ' movement has one. Both navigations come from the Include calls of the
                    ' search.
                    idEntidad = r.idFacturaRecibidaNavigation.idProveedor
                Else
                    Exit Sub
                End If
                FuncionesDinamicas.AbrirAP(New ucEntidad(idEntidad), OtrosParametros)

            Case "idmovimiento"
                Dim idMovimiento As Integer = r.idMovimiento
                FuncionesDinamicas.AbrirAP(New ucMovimientoCaja(idMovimiento), OtrosParametros)

            Case "impresion"

                ' Only closing and sale movements print anything. Every other Tipo falls through
                ' silently.
                Select Case CType(r.Tipo, bdFactu.db.TipoMovimientoEnum)
                    Case bdFactu.db.TipoMovimientoEnum.Cierre
                        Dim l As New List(Of bdFactu.db.movimientoscaja) From {
                            r
                        }
                        Dim i As New xrCierreCaja
                        ' The closing report receives a one-item list holding just the clicked
                        ' movement, together with the database's current time.
                        Informes.ImprimeInforme(i, False, 1, bd.AhoraMySql, l)

                    Case bdFactu.db.TipoMovimientoEnum.Venta
                        ' Looks up the template with code "RECIBO" without tracking. If no such
                        ' template exists, nothing is printed and no message is shown.
                        Dim Fichero = (From x In bd.plantillas.AsNoTracking Where x.Codigo = "RECIBO").Select(Function(x) New With {x.idFicheroNavigation.Fichero, .Tipo = x.idGrupoNavigation.Codigo}).FirstOrDefault
                        If Fichero IsNot Nothing Then
                            Dim l As New List(Of bdFactu.db.movimientoscaja) From {
                            r
                        }
                            Informes.ImprimirPlantilla(bd, Fichero.Fichero, l, False, 1)
                        End If
                End Select

        End Select

    End Sub

#Region "Selección de Empresas"
#End Region


#Region "Buscar"

    ''' <summary>
    ''' Builds and runs the movement query with its Includes and filters. Any exception restarts the
    ''' whole attempt: failures one to three bump Iterador to 1, 2 and 3 and retry, and the fourth
    ''' failure makes it 4, which is over 3, so it is rethrown. That gives four attempts at most.
    ''' </summary>
    Public Function ObtieneMovimientosCaja(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String) As List(Of bdFactu.db.movimientoscaja)
        Dim q As IQueryable(Of bdFactu.db.movimientoscaja), l As New List(Of bdFactu.db.movimientoscaja)
        Dim Iterador As Integer = 0

        'Usado para buscar si el intento de búsqueda produce error
        While True
            Try
                ' With search text, a dynamic string predicate from System.Linq.Dynamic.Core
                ' filters the rows. Without text, a descending date sort is applied, but the final
                ' order always comes from the FechaCreacion sort at the end.
                If TextoBusqueda <> "" Then
                    Dim valores(0) As Object

                    Dim fBuscar As String = Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")

                    q = bd.movimientoscaja.Include(Function(x) x.idFacturaNavigation.idClienteNavigation).Include(Function(x) x.idFacturaRecibidaNavigation.idProveedorNavigation).Include(Function(x) x.idCajaNavigation).Include(Function(x) x.idUsuarioNavigation).Where(fBuscar)
                Else
                    q = bd.movimientoscaja.Include(Function(x) x.idFacturaNavigation.idClienteNavigation).Include(Function(x) x.idFacturaRecibidaNavigation.idProveedorNavigation).Include(Function(x) x.idCajaNavigation).Include(Function(x) x.idUsuarioNavigation).OrderByDescending(Function(x) x.Fecha)
                End If

                ' The controls are read through Dispatcher.Invoke because this method may be
                ' running inside Task.Run, away from the UI thread.
                Dim fechaInicio As Date? = Dispatcher.Invoke(Function() teFechaInicio.EditValue)
                If fechaInicio IsNot Nothing Then q = q.Where(Function(x) x.Fecha >= fechaInicio.Value)
                Dim fechaFin As Date? = Dispatcher.Invoke(Function() teFechaFin.EditValue)
                If fechaFin IsNot Nothing Then
                    ' Moving the end date forward one day and using a strict less-than keeps every
                    ' time of day on the end date. An end date D becomes Fecha < D+1 at midnight.
                    fechaFin = fechaFin.Value.AddDays(1)
                    q = q.Where(Function(x) x.Fecha < fechaFin.Value)
                End If
                Dim incluirTodos As Boolean? = Dispatcher.Invoke(Function() cbIncluirTodos.IsChecked)
                ' IsChecked is a nullable Boolean. When it is checked, all movements are kept.
                ' When it is unchecked, only those without a closing movement remain. When it is
                ' indeterminate, Not gives Nothing, the If treats that as False, and so all
                ' movements are kept.
                If Not incluirTodos Then
                    q = q.Where(Function(x) x.idMovimientoCierre Is Nothing)
                End If
                l = q.OrderBy(Function(x) x.FechaCreacion).ToList
                Exit While

            Catch ex As Exception
                Iterador += 1
                If Iterador > 3 Then
                    Throw
                End If
            End Try
        End While

        Return l

    End Function

    ''' <summary>
    ''' Background mode disables the container and queries on a worker task. Foreground mode queries
    ''' synchronously on the UI thread behind a splash screen. The Finally block always re-enables
    ''' the container and closes the splash, including after an error has been shown in a message
    ''' box.
    ''' </summary>
    Public Async Sub ObtienemovimientosAsync(bd As bdFactu.tscFactu, Background As Boolean)
        Try
            Dim l As New List(Of bdFactu.db.movimientoscaja)
            Dim TextoBusqueda As String = ObjetExtensions.ObjetoNothingAVacio(teBusqueda.EditValue)

            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   l = ObtieneMovimientosCaja(bd, Background, TextoBusqueda)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of zalveVik.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Movimientos Caja ...")
                l = ObtieneMovimientosCaja(bd, Background, TextoBusqueda)
            End If

            ' Because of the Await, execution resumes on the UI thread here, so the grid can be
            ' assigned directly.
            gc.ItemsSource = l
            Me.DataContext = l

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

#End Region

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado

        'Cada vez que quiero crear un nuevo registro de alguna tabla tengo que hacerlo asi
        Dim uc As New ucMovimientoCaja(Nothing)

        FuncionesDinamicas.AbrirAP(uc, OtrosParametros)

    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' A user search always takes the foreground path, with the splash screen, regardless of
        ' the background flag.
        ObtienemovimientosAsync(bd, False)

    End Sub

    Private Sub ucMovimientosCaja_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Select Case idAccion
            Case 1 'ENVIA EXCEL DE MOVIMIENTOS SELECCIONADOS A ASESORIA

                ' The full list is saved so the Finally block can restore it after the grid is
                ' temporarily narrowed for export.
                Dim ListaCompleta = CType(gc.ItemsSource, List(Of bdFactu.db.movimientoscaja))

                Try
                    Dim l = gc.ElementosSeleccionados.Cast(Of bdFactu.db.movimientoscaja).ToList

                    ' Recipients come from the CONF.EMAILASESORIA enumeration. First throws if
                    ' that entry is missing, and the Catch below rethrows the error wrapped.
                    Dim Destinatarios As String = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.EMAILASESORIA").ValorAlfabeticoLargo

                    Dim VentanaCorreo As New dxwEnvioCorreo(Destinatarios, "", "", bdFactu.db.Utilidades.EmpresaActual.RazonSocial & " - Adjunto le remitimos listado de movimientos de caja", "Distinguidos Sres., " & vbNewLine & "Adjunto le remitimos listado de movimientos de caja", "MovimientosCaja.xlsx")
                    If VentanaCorreo.ShowDialog Then
                        ' The sending account must be the one coded DEFECTO for the current
                        ' company. First throws if none exists.
                        Dim CuentaCorreo As bdFactu.db.cuentascorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "DEFECTO" AndAlso x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa)
                        ' Swapping ItemsSource to the selected rows makes tv.ExportToXlsx write
                        ' only those rows into the in-memory workbook that becomes the attachment.
                        gc.ItemsSource = l
                        Dim m = New IO.MemoryStream
                        tv.ExportToXlsx(m)
                        Dim Adjunto As Byte() = m.ToArray
                        ' Creates the mail record with the Excel bytes, the subject, body,
                        ' recipients and attachment name edited in the dialog, and the
                        ' MOVIMIENTOSCAJA tag.
                        bdFactu.db.correos.GeneraRegistroCorreon(bd, VentanaCorreo._Asunto, VentanaCorreo._Cuerpo, CuentaCorreo, VentanaCorreo._Destinatarios, VentanaCorreo._CC, VentanaCorreo._BCC, Adjunto, VentanaCorreo._Adjunto, Nothing, "MOVIMIENTOSCAJA", Nothing)

                    End If
                Catch ex As System.Exception
                    Throw New Exception(ex.Message, ex)
                Finally
                    ' Restores the full list whether the dialog was cancelled, the export
                    ' succeeded or an exception occurred.
                    gc.ItemsSource = ListaCompleta
                End Try

        End Select


    End Sub

End Class
