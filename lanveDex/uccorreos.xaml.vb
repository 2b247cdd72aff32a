' Shows a searchable, date-filtered list of email records in a grid and opens a record's attached
' file when its attachment cell is used. ObtieneCorreosAsync reads the search box and date
' editors, calls ObtieneCorreos to build and run the query, then gives the resulting list to both
' the grid and DataContext. Queries and permission checks both go through the field bd, so
' ObtieneBD must have created the context first. Within this class, loading starts from
' EstableceDCPrincipal on a background or refresh request, or from the search button.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Ribbon
Imports lanveDex.Comun
Imports DevExpress.Printing
Imports zalveVik.Utilidades
Imports zalveVik.Utilidades.Varias
Imports renveVik
Imports renveVik.Sistema
Imports renveVik.Interop
Imports System.Data.SqlClient
Imports zalveVik
Imports System.Linq.Dynamic.Core
Imports System.Windows
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Utils.Menu
Imports DevExpress.Xpf.Core
Imports bdFactu
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports bdFactu.dbcontext
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Editors
Imports System.Windows.Controls
Imports DevExpress.Xpf.Bars
Imports zalveVik.Extensiones
Imports DevExpress.Xpo.DB.Helpers
Imports AutoUpdaterDotNET
Imports System.Windows.Threading
Imports renveVik.Utilidades
Imports rennoNo8.Extensiones
Imports Microsoft.EntityFrameworkCore

Public Class ucCorreos
    Inherits quataLio
    ''' <summary>
    ''' Replaced by each call to ObtieneBD, and read by the permission lookup and by every query in
    ''' ObtieneCorreos.
    ''' </summary>
    Private bd As tscFactu

    Public Sub New()
        InitializeComponent()
    End Sub
    Overrides Sub Cargado()
        ContenedorAplicacion.btGuardar.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False
        GridBusqueda = gcCorreos
    End Sub

    Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Try
            ' Without Background or Refrescar nothing is fetched. The call is not awaited because
            ' ObtieneCorreosAsync is an Async Sub, so that method handles its own errors.
            If Background OrElse Refrescar Then ObtieneCorreosAsync(bd, Background)
            Return EstadosAplicacion.Ver
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Overrides Sub EstableceTitulo()
        docpanel.Caption = "Correos"
    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Correos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "correos"
        End Get
    End Property

    Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "correos"
        End Get
    End Property
    Overrides Function ObtieneBD() As ItsContexto
        ' Each call creates a fresh context and overwrites the field, so later searches use the
        ' new one.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function
    Overrides Function ObtienePermisos() As Permisos
        ' Permissions are checked under a fixed key for the current user, using the context in bd.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)
    End Function

    Private Sub ap_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        Dim X As correos = gcCorreos.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            ' The attachment bytes are written to a new file that keeps the original extension,
            ' then opened. For example, a NombreFichero ending in ".pdf" produces a ".pdf" file,
            ' so it opens with whatever program handles that type.
            Case "ficheroadjunto"
                Dim Correo As correos = gcCorreos.CurrentItem
                Dim Fichero() As Byte = Correo.idFicheroAdjuntoNavigation.Fichero
                Dim fDestino As String
                fDestino = ObtieneFicheroAleatorio(IO.Path.GetExtension(Correo.idFicheroAdjuntoNavigation.NombreFichero))
                IO.File.WriteAllBytes(fDestino, Fichero)
                EjecutaFichero(fDestino)

        End Select
    End Sub

    Function ObtieneCorreos(ByRef DataContext As Object, TextoBusqueda As String, FechaInicio? As DateTime, FechaFin? As DateTime) As List(Of db.correos)
        Dim TotalM = New List(Of db.correos)
        Dim DCCorreos As IQueryable(Of correos)
        Dim intentos As Integer = 0
        ' Up to four attempts are made. After the fourth failure the exception is passed on to
        ' the caller, so a failure is not mistaken for no matches.
        Do
            Try
                If TextoBusqueda <> "" Then
                    Dim Criteria As Object() = New Object(0) {}

                    ' The search text becomes a string filter over Destinatario, Asunto and
                    ' Cuerpo, joined with "and", and applied through the string overload of Where
                    ' from System.Linq.Dynamic.Core.
                    Dim Filtro As String = GeneraExpresionBusqueda(TextoBusqueda, Nothing,
                                                                   {"Destinatario", "Asunto", "Cuerpo"}, Nothing, Nothing, "and")

                    DCCorreos = bd.correos.Where(Filtro)
                Else
                    DCCorreos = bd.correos.AsQueryable
                End If
                If FechaInicio.HasValue Then DCCorreos = DCCorreos.Where(Function(x) x.FechaCreacion >= FechaInicio.Value)
                If FechaFin.HasValue Then
                    ' The end date is made inclusive by moving the bound one day forward and
                    ' comparing with strict less-than. An end date of the 10th therefore keeps
                    ' anything created during the 10th and stops at midnight starting the 11th.
                    Dim FechaFinExclusiva As DateTime = FechaFin.Value.AddDays(1)
                    DCCorreos = DCCorreos.Where(Function(x) x.FechaCreacion < FechaFinExclusiva)
                End If
                ' The user navigation is loaded with the rows so the grid can show it without
                ' further queries, and the newest records come first.
                TotalM = DCCorreos.Include(Function(x) x.idUsuarioNavigation) _
                    .OrderByDescending(Function(x) x.FechaCreacion) _
                    .ToList
                Exit Do
            Catch ex As Exception
                intentos += 1
                If intentos > 3 Then
                    Throw
                End If
            End Try
        Loop
        ObtieneCorreos = TotalM
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneCorreosAsync(bd, False)
    End Sub

    Private Sub ucCorreos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teBusqueda.SelectAll()
    End Sub

    Private Sub cbIncluirTodos_Checked(sender As Object, e As RoutedEventArgs)
        Dim Fhoy As Date = Date.Today
        ' Only empty editors are filled: today becomes the end date and 1 January of the current
        ' year becomes the start. Dates already entered are kept.
        If teFechaFin.EditValue Is Nothing Then teFechaFin.EditValue = Fhoy
        If teFechaInicio.EditValue Is Nothing Then teFechaInicio.EditValue = New Date(Fhoy.Year, 1, 1)

    End Sub

    Public Async Sub ObtieneCorreosAsync(bd As tscFactu, Background As Boolean)
        Try
            Dim M As New List(Of db.correos)
            ' Editor values are read here on the UI thread, because the background Task.Run below
            ' must not touch controls.
            Dim TextoBusqueda = ObjetoNothingAVacio(teBusqueda.EditValue)
            Dim FechaInicio As Date? = teFechaInicio.EditValue
            Dim FechaFin As Date? = teFechaFin.EditValue
            If Background Then
                ' In background mode the container is disabled while the query runs on the thread
                ' pool. In the other mode a splash screen is shown and the query runs
                ' synchronously on the UI thread.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() M = ObtieneCorreos(bd, TextoBusqueda, FechaInicio, FechaFin))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState($"Buscando Correos ...")
                M = ObtieneCorreos(bd, TextoBusqueda, FechaInicio, FechaFin)
            End If
            ' The grid and the DataContext receive the same list instance.
            gcCorreos.ItemsSource = M
            DataContext = M
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' The container is re-enabled and the splash closed whether the load succeeded or
            ' failed.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub


End Class
