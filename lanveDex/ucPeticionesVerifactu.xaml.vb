' Shows VERIFACTU request records in a grid filtered by an optional date range, and lets the user
' save a record's stored request or response XML to a file and open it. The host base class calls
' the overrides: ObtieneBD creates the context kept in bd, which the permission check, the cell
' actions and the queries then use. Loading goes through ObtienePeticionesAsync. It reads the two
' date editors and calls ObtienePeticiones, either on a worker thread or on the UI thread behind a
' splash screen, and then binds the resulting list to the grid.
Imports System.IO
Imports bdFactu
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports bdFactu.dbcontext
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports Microsoft.Win32
Imports renveVik
Imports zalveVik

Partial Public Class ucPeticionesVerifactu
    Inherits quataLio

    ''' <summary>
    ''' Shared context, assigned only in ObtieneBD, so the other members rely on that call having
    ''' run first.
    ''' </summary>
    Private bd As tscFactu

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()
        ' Hides the host's save button and status item, since saving is not used here
        ' (AntesGuardar is empty).
        ContenedorAplicacion.btGuardar.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Try
            ' The load runs only when Background or Refrescar is set. It is an Async Sub and is
            ' not awaited, so Visualizando returns before the list is filled, and load errors are
            ' handled inside ObtienePeticionesAsync rather than reaching this Catch.
            If Background Or Refrescar Then ObtienePeticionesAsync(bd, Background)
            Return EstadosAplicacion.Visualizando
        Catch ex As Exception
            ' Rethrows with the same message and keeps the original exception as the inner
            ' exception.
            Throw New Exception(ex.Message, ex)
        End Try

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Comunicaciones con VERIFACTU"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "vf_peticionesverifactureducidas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "vf_peticionesverifactureducidas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Comunicaciones con VERIFACTU"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As ItsContexto
        ' Each call replaces the previous context held in bd.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions are evaluated for the current user id against the "AP.ADMINISTRADORES" key.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRADORES", db.Utilidades.idUsuario)
    End Function

    ''' <summary>
    ''' Field names are compared in lower case, so only the "verpeticion" and "verrespuesta" columns
    ''' trigger an action; other columns do nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Try
            Dim reg As vf_peticionesverifactureducidas = gc.CurrentItem
            Select Case Celda.Column.FieldName.ToLower

                Case "verpeticion"
                    ' The reduced grid row carries no XML payload, so the full record is fetched
                    ' by idPeticion; First throws if none matches, and the Catch below shows that.
                    Dim regFull As peticionesverifactu = bd.peticionesverifactu.First(Function(X) X.idPeticion = CType(gc.CurrentItem, vf_peticionesverifactureducidas).idPeticion)
                    If regFull.Peticion IsNot Nothing Then
                        Dim sfd As New SaveFileDialog
                        ' The yyyyMMddHHmmss stamp gives a 14-digit suffix, so saved files sort
                        ' chronologically by name.
                        sfd.FileName = "Petición Verifactu " & regFull.FechaHoraPeticion.ToString("yyyyMMddHHmmss") & ".xml"
                        sfd.Filter = "Fichero XML|*.xml"
                        sfd.DefaultExt = ".xml"
                        ' ShowDialog returns Boolean?; cancelling yields False, so nothing is
                        ' written.
                        If sfd.ShowDialog Then
                            ' Writes the stored bytes as they are, then opens the saved file
                            ' through Sistema.EjecutaFichero.
                            File.WriteAllBytes(sfd.FileName, regFull.Peticion)
                            Sistema.EjecutaFichero(sfd.FileName)
                        End If
                    Else
                        DXMessageBox.Show("No existe petición para este registro.", "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
                    End If

                Case "verrespuesta"
                    Dim regFull As peticionesverifactu = bd.peticionesverifactu.First(Function(X) X.idPeticion = CType(gc.CurrentItem, vf_peticionesverifactureducidas).idPeticion)
                    If regFull.Respuesta IsNot Nothing Then
                        Dim sfd As New SaveFileDialog
                        sfd.FileName = "Respuesta Verifactu " & regFull.FechaHoraRespuesta.Value.ToString("yyyyMMddHHmmss") & ".xml"
                        sfd.Filter = "Fichero XML|*.xml"
                        sfd.DefaultExt = ".xml"
                        If sfd.ShowDialog Then
                            File.WriteAllBytes(sfd.FileName, regFull.Respuesta)
                            Sistema.EjecutaFichero(sfd.FileName)
                        End If
                    Else
                        DXMessageBox.Show("No existe respuesta para este registro.", "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
                    End If

            End Select

        Catch ex As Exception
            ' Any failure in either action is shown to the user and not rethrown.
            DXMessageBox.Show(ex.Message, "Error", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub ap_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
    End Sub

    Function ObtienePeticiones(ByRef DataContext As Object,
                           FechaInicio As Date?,
                           FechaFin As Date?) As List(Of vf_peticionesverifactureducidas)
        ' Read-only query over the reduced view without change tracking; filters are added only
        ' for the dates supplied.
        Dim l As IQueryable(Of vf_peticionesverifactureducidas) = bd.vf_peticionesverifactureducidas.AsNoTracking.AsQueryable
        Dim Reintentos As Integer = 0
Reintento:
        Try

            If FechaInicio IsNot Nothing Then
                l = l.Where(Function(x) x.FechaHoraPeticion >= FechaInicio.Value)
            End If
            If FechaFin IsNot Nothing Then
                ' Makes the end date inclusive: an end date of day D at midnight becomes D+1, and
                ' the strict less-than keeps every time on day D.
                FechaFin = FechaFin.Value.AddDays(1)
                l = l.Where(Function(x) x.FechaHoraPeticion < FechaFin.Value)
            End If

        Catch ex As Exception
            ' After the fourth failure, l is set to Nothing and the function returns Nothing.
            Reintentos += 1
            If Reintentos > 3 Then
                l = Nothing
            Else
                GoTo Reintento
            End If
        End Try

        If l IsNot Nothing Then
            ' The query runs against the database only here, outside the Try, so database errors
            ' reach the caller; newest idPeticion comes first.
            Return l.OrderByDescending(Function(x) x.idPeticion).ToList
        Else
            Return Nothing
        End If

    End Function

    Private Sub btBuscar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ObtienePeticionesAsync(bd, False)
    End Sub

    Public Async Sub ObtienePeticionesAsync(bd As tscFactu, Background As Boolean)
        Try
            Dim l As New List(Of vf_peticionesverifactureducidas)
            ' The editor values are read on the UI thread before any Task.Run, because the worker
            ' thread can't touch the controls.
            Dim FechaInicio As Date? = teFechaInicio.EditValue
            Dim FechaFin As Date? = teFechaFin.EditValue

            If Background Then
                ' The background path disables the host container while the query runs on the
                ' thread pool; the else path runs on the UI thread behind a splash screen.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   l = ObtienePeticiones(bd, FechaInicio, FechaFin)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando comunicaciones con VERIFACTU ...")
                l = ObtienePeticiones(bd, FechaInicio, FechaFin)
            End If

            ' The grid and the control's DataContext get the same list, or Nothing if
            ' ObtienePeticiones returned Nothing.
            gc.ItemsSource = l
            Me.DataContext = l

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on both paths, re-enabling the container and closing any splash still open.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

End Class
