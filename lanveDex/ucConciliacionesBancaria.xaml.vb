' Lists bank reconciliations in a DevExpress grid, filtered by free text and a date window, and
' opens a detail view for a new or selected record. The bd field is assigned only in ObtieneBD and
' is the context every search queries, so it must be set before any search. Both the search button
' and EstableceDCPrincipal go through ObtieneConciliacionesAsync, which reads the filter controls
' and then runs ObtieneConciliaciones either inline behind a splash screen or on a worker thread
' with the container disabled.
Imports System.Data.Common
Imports System.Windows
Imports Microsoft.EntityFrameworkCore
Imports bdFactu
Imports bdFactu.db
Imports bdFactu.dbcontext
Imports System.Linq.Dynamic.Core

Public Class ucConciliacionesBancarias
    Inherits zalveVik.quataLio

    Private bd As tscFactu

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Conciliaciones Bancarias"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ConciliacionesBancarias"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Conciliación Bancaria"

        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "conciliacionesbancarias"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub Cargado()
        HabilitarRefresco = True
        ' The default window starts four months before now and ends now.
        deFechaInicio.EditValue = Now.AddMonths(-4)
        deFechaFin.EditValue = Now

        GridBusqueda = gc
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion
        ' Only refresh or background requests reload the list; the Async Sub is not awaited, so
        ' Listados is returned before the grid is filled.
        If Refrescar OrElse Background Then ObtieneConciliacionesAsync(bd, Background)
        Return renveVik.EstadosAplicacion.Listados
    End Function

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)
    End Function

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Function ObtieneConciliaciones(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String, FechaInicio As DateOnly?, FechaFin As DateOnly?) As List(Of db.conciliacionesbancarias)
        Dim lr As IQueryable(Of db.conciliacionesbancarias)

        ' A failure while building the query is retried. After the fourth failure the exception
        ' is passed on to the caller.
        Dim Reintentos As Integer = 0
        Do While True
            Try
                lr = From x In bd.conciliacionesbancarias.Include(Function(dato) dato.idCajaNavigation)
                If TextoBusqueda <> "" Then
                    Dim Argumentos(0) As Object
                    Dim expression As String
                    ' Builds a Dynamic LINQ predicate string that matches the text against the
                    ' reconciliation id and the linked caja's description and IBAN, joined with
                    ' "and".
                    expression = zalveVik.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, New String() {NameOf(db.conciliacionesbancarias.idConciliacion)}, New String() {"idCajaNavigation.Descripcion", "idCajaNavigation.IBAN"}, Nothing, Nothing, "and")
                    lr = lr.Where(expression)
                End If

                ' The two date filters together keep every reconciliation whose period overlaps
                ' the window, not only those inside it: for a window from day 10 to day 20, a
                ' period from day 18 to day 25 passes because 25 >= 10 and 18 < 21.
                If FechaInicio IsNot Nothing Then
                    lr = From Linea In lr
                         Where Linea.FechaFin >= FechaInicio.Value

                End If

                If FechaFin IsNot Nothing Then
                    ' Comparing against the day after with < makes the end date inclusive.
                    Dim FechaFinSuma As DateOnly = FechaFin.Value.AddDays(1)
                    lr = From Linea In lr
                         Where Linea.FechaInicio < FechaFinSuma

                End If

                ' The query is only composed inside the loop; it runs at ToList below, so database
                ' errors there are not retried.
                Exit Do
            Catch ex As Exception
                Reintentos += 1
                If Reintentos > 3 Then
                    Throw
                End If
            End Try

        Loop

        Return lr.ToList
    End Function


    Private Sub Nuevo() Handles MyBase.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAP(New ucConciliacionBancaria(Nothing), OtrosParametros)
    End Sub
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        Dim idConciliacion As Integer = DirectCast(gc.CurrentItem, db.conciliacionesbancarias).idConciliacion
        ' The selected row's id opens that record in the detail view, whereas Nuevo passes Nothing
        ' to open an empty one.
        FuncionesDinamicas.AbrirAP(New ucConciliacionBancaria(idConciliacion), OtrosParametros)
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneConciliacionesAsync(bd, False)
    End Sub


    ''' <summary>
    ''' Errors are caught here and shown in a message box, because callers cannot await an Async
    ''' Sub.
    ''' </summary>
    Public Async Sub ObtieneConciliacionesAsync(bd As tscFactu, Background As Boolean)

        Try
            Dim lr As New List(Of db.conciliacionesbancarias)

            ' Filter values are read before any Task.Run, since WPF controls may only be touched
            ' on the UI thread.
            Dim TxtBusqueda As String = teBusqueda.Text.Trim

            Dim FechaInicio As DateOnly? = If(deFechaInicio.EditValue Is Nothing, CType(Nothing, DateOnly?), DateOnly.FromDateTime(CDate(deFechaInicio.EditValue)))
            Dim FechaFin As DateOnly? = If(deFechaFin.EditValue Is Nothing, CType(Nothing, DateOnly?), DateOnly.FromDateTime(CDate(deFechaFin.EditValue)))

            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' The query runs on a thread-pool thread; lr is assigned inside the lambda and
                ' read after the Await returns to the UI thread.
                Await Task.Run(Sub() lr = ObtieneConciliaciones(bd, Background, TxtBusqueda, FechaInicio, FechaFin))
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of zalveVik.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Extractos ...")
                ' The foreground path runs synchronously on the UI thread, with the splash screen
                ' shown meanwhile.
                lr = ObtieneConciliaciones(bd, Background, TxtBusqueda, FechaInicio, FechaFin)
            End If


            gc.ItemsSource = lr
            DataContext = lr

        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on success and on error, re-enabling the container disabled by the background
            ' path and closing the splash.
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try

    End Sub

End Class
