Imports System.Globalization
Imports System.Threading
Imports AutoUpdaterDotNET
Imports bdFactu
Imports bdFactu.dbcontext
Imports bdFactu.db
Imports renveVik.Extensiones
Imports zalveVik
Imports DevExpress.Xpf.Accordion
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.XtraReports.Security
Imports Microsoft.EntityFrameworkCore
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Editors
Imports System.Timers
Imports System.Windows.Media.Animation

''' <summary>
''' Main application window: the constructor runs a forced, synchronous update check and, unless an
''' update was flagged, a login loop that opens the database context, checks the user against stored
''' password hashes, applies the user's theme and zoom, builds the accordion navigation from the
''' menus table and starts a ten-minute timer. Each timer tick queues EstableceAlerta on the UI
''' thread, which builds a semicolon-separated warning from certificate expiry, configuration rows
''' and invoice-record states and makes it blink. Navigation building, keyboard zoom and the alert
''' link depend on state set during login (bd, UsuarioActual, idUsuario, conf), so they only work
''' after a successful login.
''' </summary>
Public Class dxwInicio
    ''' <summary>
    ''' Database context created in CargaConfiguracionAplicacion and shared by every query in the
    ''' class, including the ones run from the timer.
    ''' </summary>
    Dim bd As tscFactu
    ''' <summary>
    ''' Set by DelegadoChequeo when an update is found; the check is configured to run
    ''' synchronously, so the flag is already set when the constructor tests it and login is
    ''' skipped.
    ''' </summary>
    Dim ActDisponibles As Boolean = False
    ''' <summary>
    ''' Interval is set to 600000 ms (10 minutes) after login; Elapsed is raised on a thread-pool
    ''' thread, which is why the alert work is dispatched to the UI thread.
    ''' </summary>
    Private WithEvents Temporizador As New System.Timers.Timer
    ''' <summary>
    ''' Row with Codigo "VF.CONF", reloaded on each alert; its long text is shown by hlAvf_Click.
    ''' </summary>
    Dim conf As enumeraciones
    ''' <summary>
    ''' Latest "VF.SI-" row whose Fecha1 is today or earlier; when none exists, pending invoices are
    ''' not counted.
    ''' </summary>
    Dim confsi As enumeraciones
    ''' <summary>
    ''' Registers this window and its document group in Comun, sets library-wide editor and search
    ''' options and the log folder, and allows report scripts to run unrestricted; any error is only
    ''' shown.
    ''' </summary>
    Private Sub DXWindow1_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("es-ES")
            Comun.VentanaInicio = Me
            Comun.dg = grupodoc
            zalveVik.Configuracion.ModoBusquedaAND = True
            Configuracion.ComportamientoValidacion = DevExpress.Xpf.Editors.Validation.InvalidValueBehavior.AllowLeaveEditor
            Configuracion.MostrarBotonCerrarEnPestaña = True
            Utilidades.DirectorioLogs = "c:\tmp\logs\"
            ScriptPermissionManager.GlobalInstance = New ScriptPermissionManager(ExecutionMode.Unrestricted)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Needs bd and Utilidades.idUsuario to be set first. Builds one group per top-level menu shown
    ''' in the panel, ordered by Orden, if it has no permission or the user may Consultar it;
    ''' children are added before the group, and a group is added even when none of its children
    ''' qualify.
    ''' </summary>
    Public Sub GeneraGruposNavegacion()
        ' Recorremos los Grupos

        With PanelNavegacion
            '' Recorremos las opciones del Grupo de navegación
            Dim lm = (From m In bd.menus Where m.MostrarEnPanel = True AndAlso m.idMenuPadre Is Nothing Order By m.Orden Select m).ToList
            For Each mn In lm
                If mn.idPermiso Is Nothing OrElse ObtienePermisos(bd, mn.idPermiso, Utilidades.idUsuario).Consultar Then
                    Dim nbg As New AccordionItem
                    ' Ampersands are removed from the caption, so "&Ventas" becomes "Ventas".
                    nbg.Header = mn.Texto.Replace("&", "")
                    nbg.FontWeight = FontWeights.Bold
                    GeneraElementosNavegacion(nbg, mn)

                    nbg.IsExpanded = True
                    .Items.Add(nbg)
                End If ' idPermiso.IsNothing OrElse ObtienePermisos(bd, idPermiso).Consultar
            Next
        End With

    End Sub ' GeneraGruposNavegavcion

    ''' <summary>
    ''' Adds only one level of children under the group. Items with a blank Accion are skipped; each
    ''' added item keeps its action in Tag and runs it through Comando with a ParametroComando that
    ''' carries the action and this window.
    ''' </summary>
    Public Sub GeneraElementosNavegacion(ByRef nbg As AccordionItem, mi As db.menus)
        ' Opciones
        With PanelNavegacion
            Dim lr = (From m In bd.menus Where m.idMenuPadre = mi.idMenus And m.MostrarEnPanel = True Order By m.Orden Select m).ToList
            For Each m In lr
                If m.Accion.Trim <> "" Then
                    If m.idPermiso Is Nothing OrElse ObtienePermisos(bd, m.idPermiso, Utilidades.idUsuario).Consultar Then
                        Dim ipc = New AccordionItem
                        ipc.Header = m.Texto.Replace("&", "")
                        ipc.Tag = m.Accion
                        ipc.CommandParameter = New ParametroComando(m.Accion, Me)
                        ipc.Command = New Comando()
                        nbg.Items.Add(ipc)
                    End If
                End If
            Next ' m

        End With

    End Sub

    ''' <summary>
    ''' Order matters: the culture is set, the updater is configured as forced and mandatory, the
    ''' check handler is attached before Start, and login runs only if no update was flagged.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("es-ES")

            AutoUpdater.LetUserSelectRemindLater = False
            AutoUpdater.ReportErrors = True
            AutoUpdater.Synchronous = True
            AutoUpdater.Mandatory = True
            AutoUpdater.UpdateMode = Mode.Forced : AutoUpdater.RunUpdateAsAdmin = False

            ' With this handler attached, the check result goes to DelegadoChequeo, which decides
            ' whether to show the update form.
            AddHandler AutoUpdater.CheckForUpdateEvent, AddressOf DelegadoChequeo
            AutoUpdater.Start("https://descargas.example/lanveDex/lanveDex.xml")

            If Not ActDisponibles Then
                CargaConfiguracionAplicacion()
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' An available update is acted on only when the running executable's path, compared in lower
    ''' case, does not start with the fixed prefix; from that path, login continues as normal.
    ''' </summary>
    Private Sub DelegadoChequeo(args As UpdateInfoEventArgs)

        If args.IsUpdateAvailable Then
            If Not Process.GetCurrentProcess().MainModule.FileName.ToLower.StartsWith("c:\jalberen.git") Then
                ActDisponibles = True
                AutoUpdater.ShowUpdateForm(args)
            End If
        End If
    End Sub

    Private Sub CargaConfiguracionAplicacion()
        Try
            Utilidades.VersionPrograma = renveVik.Utilidades.ExtraeValorCadena(System.Reflection.Assembly.GetExecutingAssembly().FullName, "Version", ",", "=")
            ' Lets DevExpress deserialization accept types from the data-model assembly.
            DevExpress.Utils.DeserializationSettings.RegisterTrustedAssembly(GetType(bdFactu.db.usuarios).Assembly)
            DXSplashScreen.Show(Of SplashScreenJalberen)()
            DXSplashScreen.SetState("Conectando a servidor ...")
            ' The splash is closed again before the modal login dialog opens.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            Dim dfi As dxwIdentificacion = Nothing


            ' Construimos el contexto a la base de datos
            bd = tscFactu.NuevoContexto("", True, False, False, "")
            ' Repeats until a valid login leaves with Exit While or a cancel ends the process; a
            ' failed attempt throws inside the loop, its message is shown and a new dialog opens.
            While True
                Try
                    Dim lEmpresas = bd.empresas.ToList
                    dfi = New dxwIdentificacion(lEmpresas, Utilidades.VersionPrograma)
                    dfi.ShowDialog()
                    If Not dfi.Cancelar Then
                        Dim idEmpresa As Integer = dfi.cbEmpresa.EditValue
                        Dim usuario As String = dfi.teUsuario.EditValue.ToString
                        Dim contrasenna As String = dfi.pbeContrasenna.EditValue.ToString
                        ' The entered password is prefixed with a fixed string and hashed, and the
                        ' result is compared with the stored SHA1Passwd.
                        Dim sHAPasswd As String = renveVik.crypt.SHA1("GarsaNor." & contrasenna)
                        bdFactu.db.Utilidades.Usuario = usuario
                        ' Realizamos la verificación
                        Dim lUsuario = (From u In bd.usuarios Where u.Usuario = usuario AndAlso (u.SHA1Passwd = sHAPasswd AndAlso sHAPasswd <> "") AndAlso u.FechaBaja Is Nothing Select u).ToList

                        ' A match needs the same user name, an equal non-empty hash and no
                        ' FechaBaja.
                        If lUsuario.Count > 0 Then
                            Me.Title += "       (Versión: " & Utilidades.VersionPrograma & ")"

                            DXSplashScreen.Show(Of SplashScreenJalberen)()
                            DXSplashScreen.SetState("Cargando Aplicación ...")
                            ' Cargamos la empresa
                            Utilidades.EmpresaActual = lEmpresas.First(Function(f) f.idEmpresa = idEmpresa)
                            Utilidades.UsuarioActual = lUsuario.First
                            Utilidades.idUsuario = Utilidades.UsuarioActual.idUsuario
                            If Utilidades.UsuarioActual.idTema IsNot Nothing Then
                                ' The theme name comes from ValorAlfabetico1 of the user's related
                                ' theme row.
                                ApplicationThemeHelper.ApplicationThemeName = Utilidades.UsuarioActual.idTemaNavigation.ValorAlfabetico1
                            End If
                            If Utilidades.UsuarioActual.Escala IsNot Nothing Then
                                ' Reuses the layout's ScaleTransform or installs a 1:1 one, the
                                ' same way as keyboard zoom.
                                Dim stransform As ScaleTransform = TryCast(DockLayoutManager1.LayoutTransform, ScaleTransform)
                                If stransform Is Nothing Then
                                    stransform = New ScaleTransform(1, 1)
                                    DockLayoutManager1.LayoutTransform = stransform
                                End If
                                stransform.ScaleX = Utilidades.UsuarioActual.Escala
                                stransform.ScaleY = Utilidades.UsuarioActual.Escala
                                ' Passing Nothing removes any running animation on the property,
                                ' so the assigned scale takes effect.
                                stransform.BeginAnimation(ScaleTransform.ScaleXProperty, Nothing)
                                stransform.BeginAnimation(ScaleTransform.ScaleYProperty, Nothing)
                            End If
                            renveVik.Utilidades.EliminaDirectorioTemporal("lanveDex")

                            ' Built after idUsuario is set, because menu permissions are checked
                            ' for that user.
                            GeneraGruposNavegacion()

                            'Carga de fiestas
                            fiestas.ListadoFiestas = (From x In bd.fiestas Select x.Fecha).ToList
                            ' Cargamos el logo 
                            imgLogo.Source = ByteArrayToImage(Utilidades.EmpresaActual.idLogo1Navigation.Fichero)
                            tbVersion.Text = "Versión: " + bdFactu.db.Utilidades.VersionPrograma

                            ' One immediate run on the UI thread, then every 10 minutes from the
                            ' timer.
                            Temporizador_Elapsed(Nothing, Nothing)
                            Temporizador.Interval = 600000
                            Temporizador.Start()


                            Exit While
                        Else
                            ' Sends control to the Catch, which shows the message and restarts the
                            ' loop.
                            Throw New Exception("Usuario o contraseña no válidos")
                        End If

                    Else
                        ' Cancelling the login ends the process with exit code 0.
                        Environment.Exit(0)
                    End If
                Catch ex As Exception
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    ' The dialog is closed here; the next pass creates a new one.
                    If dfi IsNot Nothing Then dfi.Close()
                    DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK)
                Finally
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                End Try
            End While
        Catch ex As Exception
            ' Errors outside the login loop, such as failing to create the context, are fatal.
            DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK)
            Environment.Exit(0)
            Return
        End Try

    End Sub
    ''' <summary>
    ''' OnLoad reads the whole image during EndInit, so the stream can be disposed by Using once the
    ''' image is returned.
    ''' </summary>
    Function ByteArrayToImage(array As Byte()) As BitmapImage
        Using Str As New System.IO.MemoryStream(array)
            Dim Img As New BitmapImage
            Img.BeginInit()
            Img.CacheOption = BitmapCacheOption.OnLoad
            Img.StreamSource = (Str)
            Img.EndInit()

            Return Img
        End Using
    End Function

    ''' <summary>
    ''' Ctrl plus the keypad + or - key (Ctrl alone, no other modifiers) zooms the dock layout in
    ''' steps of 0.05, for example 1.00 to 1.05.
    ''' </summary>
    Private Sub dxwInicio_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Zoom controlado   
        If (e.Key = Key.Subtract Or e.Key = Key.Add) AndAlso Keyboard.Modifiers = ModifierKeys.Control Then
            Dim ff As Object = FocusManager.GetFocusedElement(Me)
            ' Zoom is skipped when the focused element's tag is "webbrowser", so that element
            ' keeps the key.
            If ff IsNot Nothing AndAlso ff.tag <> "webbrowser" Then
                ' Cargamos el factor de escala y lo modificamos
                Dim s As ScaleTransform = TryCast(DockLayoutManager1.LayoutTransform, ScaleTransform)
                If s Is Nothing Then
                    s = New ScaleTransform(1, 1)
                    DockLayoutManager1.LayoutTransform = s
                End If
                If e.Key = Key.Add Then
                    ' Zoom in
                    If s.ScaleX < 2.5 Then
                        s.ScaleX += 0.05
                        s.ScaleY += 0.05
                    End If
                Else
                    ' Zoom out
                    If s.ScaleX > 0.1 Then
                        s.ScaleX -= 0.05
                        s.ScaleY -= 0.05
                    End If
                End If
                ' The new scale is stored on the current user, the same value login applies from
                ' Escala.
                Utilidades.UsuarioActual.Escala = s.ScaleX
                s.BeginAnimation(ScaleTransform.ScaleXProperty, Nothing)
                s.BeginAnimation(ScaleTransform.ScaleYProperty, Nothing)
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Accepts an item when its header, lower-cased and without diacritics, contains the search
    ''' text treated the same way, so "facturacion" matches "Facturación"; it only sets Accepted to
    ''' True.
    ''' </summary>
    Private Sub PanelNavegacion_CustomItemFilter(sender As Object, e As AccordionCustomItemFilterEventArgs)
        Dim trv As AccordionItem = e.Item
        ' Buscar en elementos 
        Dim v1 = (trv.Header.ToString.ToLower).RemoveDiacritics
        Dim v2 = e.SearchText.ToLower.RemoveDiacritics

        If v1.Contains(v2) Then
            e.Accepted = True
        End If

    End Sub

    ''' <summary>
    ''' Also called directly after login with Nothing arguments for the first run.
    ''' </summary>
    Private Async Sub Temporizador_Elapsed(sender As Object, e As ElapsedEventArgs) Handles Temporizador.Elapsed

        Await TareasTemporizador()

    End Sub
    ''' <summary>
    ''' Stops the timer so no further ticks run after the window closes.
    ''' </summary>
    Private Sub dxwInicio_Closed(sender As Object, e As EventArgs) Handles Me.Closed

        Temporizador.Stop()
    End Sub

    ''' <summary>
    ''' Queues EstableceAlerta at background priority without awaiting it, since it updates
    ''' controls, and returns a completed True task; False is returned only if queuing throws.
    ''' </summary>
    Private Function TareasTemporizador() As Task(Of Boolean)
        Try

            Me.Dispatcher.InvokeAsync(Sub() EstableceAlerta(), System.Windows.Threading.DispatcherPriority.Background)

            Return Task.Run(Function() As Boolean
                                            '' Aquí realizamos las tareas                              
                                            Return True
                                        End Function)
        Catch ex As Exception

            Return Task.Run(Function() As Boolean
                                            '' Aquí realizamos las tareas                              
                                            Return False
                                        End Function)
        End Try
    End Function

    Public Async Sub EstableceAlerta()
        Try
            Dim prefi As String = ""
            ' The certificate code is "PFX-" followed by the CIF of the first company row
            ' returned.
            Dim pfx1 = "PFX-" & (From u In bd.empresas Select u.CIF).First

            Dim cert = (From x In bd.certificados Where x.Codigo = pfx1 Order By x.FechaCaducidad Descending Select x).FirstOrDefault
            If cert IsNot Nothing Then
                ' Warns from 60 days before expiry: a certificate expiring in 45 days triggers it,
                ' one expiring in 90 does not.
                If (cert.FechaCaducidad.Value.AddDays(-60) < Now()) Then
                    prefi = ";  El certificado de la empresa " & (From u In bd.empresas Select u.CIF).First & " Caduca el " & cert.FechaCaducidad.ToString
                End If
            End If
            ' A partir de aquí se avisa o no
            '----------------------------
            conf = (From x In bd.enumeraciones Where x.Codigo = "VF.CONF" Select x).First

            ' If no "VF.CONF" row exists, the First call above throws and the Catch shows that
            ' message.
            confsi = (From x In bd.enumeraciones Where x.Codigo.StartsWith("VF.SI-") AndAlso x.Fecha1 <= Today Order By x.Fecha1 Descending Select x).FirstOrDefault

            If conf.Fecha2 IsNot Nothing Then
                ' Assignment rather than append, so this text replaces any certificate warning.
                prefi = "; Paralizado por Error"

            End If
            If confsi IsNot Nothing Then
                Dim dfa As Date = confsi.Fecha1
                Dim dni As New DateOnly(Today.Year, 1, 1)
                Dim dnf As DateOnly = DateOnly.FromDateTime(Today)
                ' Counts invoices dated from 1 January of this year up to yesterday and issued on
                ' or after confsi's date; the Pending or EnviarError filter runs in memory after
                ' ToList, with registrosverifactu loaded by Include.
                Dim NumFras = (From x In bd.facturas.Include("registrosverifactu")
                               Where x.FechaFactura >= dni AndAlso x.FechaEmision >= dfa AndAlso x.FechaFactura < dnf
                               ).ToList.Where(Function(x) x.EstadoVerifactu = facturas.EstadoVerifactuEnum.Pendiente _
                 OrElse x.EstadoVerifactu = facturas.EstadoVerifactuEnum.EnviarError).Count
                If NumFras > 0 Then
                    prefi += "; Fras. Pendientes: " + NumFras.ToString
                End If

            End If

            ' The enum values are held as Integer for comparison with Estado in the query.
            Dim EstadoErr As Integer = registrosverifactu.EstadoEnum.INCORRECTO
            Dim EstadoErrE As Integer = registrosverifactu.EstadoEnum.ACEPTADO_CON_ERRORES
            ' Cargamos si tiene al menos 1 con error           
            Dim numerr = (From x In bd.registrosverifactu
                          Where (x.Estado = EstadoErr OrElse x.Estado = EstadoErrE) AndAlso x.idRegistroCorreccion Is Nothing
                          ).Count

            ' Counts INCORRECTO or ACEPTADO_CON_ERRORES records that have no correcting record.
            If numerr > 0 Then prefi += "; Fras. Con Errores: " + numerr.ToString
            ' Removes the leading separator, so "; Fras. Pendientes: 3; Fras. Con Errores: 1"
            ' becomes "Fras. Pendientes: 3; Fras. Con Errores: 1".
            If prefi.StartsWith("; ") Then prefi = prefi.Substring(2)
            ' Animación del aviso
            If prefi <> "" Then
                ' The sbBlink resource is pointed at tbAVF before it starts.
                Dim sb As Storyboard = Me.FindResource("sbBlink")
                liAVF.Visibility = Visibility.Visible
                tbAVF.Text = prefi
                Storyboard.SetTarget(sb, tbAVF)
                Me.BeginStoryboard(sb)

            End If
            ' The message area is collapsed when there is nothing to warn about.
            lcMensajes.Visibility = If((prefi <> ""), Visibility.Visible, Visibility.Collapsed)

        Catch ex As Exception
            ' Mostramos el error
            Dim sb As Storyboard = Me.FindResource("sbBlink")
            ' Any error is shown as the warning text in the same blinking area.
            liAVF.Visibility = Visibility.Visible
            tbAVF.Text = ex.Message
            Storyboard.SetTarget(sb, tbAVF)
            Me.BeginStoryboard(sb)
            lcMensajes.Visibility = Visibility.Visible
        End Try
    End Sub

    ''' <summary>
    ''' The text decides the action: without "Fras. Con Errores" only a warning with conf's long
    ''' text is shown; with it, the user is offered to open ucFacturasEmitidas(True) in a new panel.
    ''' </summary>
    Private Sub hlAvf_Click(sender As Object, e As RoutedEventArgs)

        If Not tbAVF.Text.Contains("Fras. Con Errores") Then

            DXMessageBox.Show(tbAVF.Text + vbCrLf + conf?.ValorAlfabeticoLargo + vbCrLf,
                              "Alerta servicio Verifactu", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            ' Ofrecemos ir a errores
            If DXMessageBox.Show(tbAVF.Text + vbCrLf + conf.ValorAlfabeticoLargo + vbCrLf + "¿Desea consultar las facturas con errores?",
                              "Alerta servicio Verifactu", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                ' Apareceremos el panel con las facturas que hay en error                 
                Dim uc = New ucFacturasEmitidas(True)

                FuncionesDinamicas.AbrirAP(uc, "")
            End If

        End If
    End Sub

End Class
