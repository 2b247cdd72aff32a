' Lists clients and suppliers in a grid and opens a single entity's editor from that list. The
' base class drives the lifecycle: ObtieneBD creates the tscFactu context and stores it in bd,
' which the permission check and both search paths then read, so it has to run before them.
' Searches go through ObtieneEntidadesAsync, which reads the search box, calls ObtieneEntidades
' either on a worker thread or on the UI thread behind a splash screen, and binds the result to
' gc. Grid links, Enter or Space, and the new button all open ucEntidad through
' FuncionesDinamicas.AbrirAP.
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Docking
Imports bdFactu.db
Imports Microsoft.EntityFrameworkCore
Imports System.Linq.Dynamic.Core
Imports DevExpress.Xpf.Editors
Imports bdFactu.dbcontext
Imports DevExpress.Xpf.Bars
Imports System.Windows.Controls
Imports DevExpress.Drawing.Printing
Imports zalveVik
Imports bdFactu
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports rennoNo8.Extensiones.ObjetExtensions

Public Class ucEntidades
    Inherits quataLio
    Private bd As bdFactu.tscFactu

    ''' <summary>
    ''' Numeric and text field names are passed as separate lists to GeneraExpresionBusqueda, which
    ''' builds the dynamic LINQ filter text used when the search box is not empty.
    ''' </summary>
    Private _CamposBusquedaNumericos As String() = {"idEntidad"}
    Private _CamposBusquedaAlfabeticos As String() = {"RazonSocial", "DocumentoIdentidad", "Telefono1", "Telefono2", "Email"}

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Return
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Clientes/Proveedores"
        Return
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Entidades"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "entidades"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Clientes / Proveedores"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        ' Each call replaces any earlier context, and every query in this control reads entities
        ' through this field.
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As renveVik.Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
    End Function

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion
        ' Entities load here when Background or Refrescar is True, running the current search on
        ' the new context; otherwise the grid fills when the search button is pressed.
        If Background OrElse Refrescar Then ObtieneEntidadesAsync(bd, Background)
        ' Edit mode is reported in every case, whether or not a load was started.
        Return renveVik.EstadosAplicacion.Modificacion
    End Function


    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()
        ' The list saves nothing itself, so the container's save and status items are hidden, and
        ' gc is registered as the selection grid for the base class.
        ContenedorAplicacion.btGuardar.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False

        GridSeleccion = gc
    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAP(New ucEntidad(Nothing), OtrosParametros)

    End Sub

    Private Sub ap_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Return
    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ''' Proceso que permite saltar una página a seleccionada en el grid, en el caso de las entidades hay varias opciones de salto que se ponen en función de la columna en la que estemos trabajando, por lo que se debe identificar la acción en cada caso.
        If Not Defecto AndAlso Celda.Column.FieldName.ToLower = "email" Then
            renveVik.Sistema.EjecutaFichero("mailto:" & CType(gc.CurrentItem, db.entidades).Email)
            Return
        End If

        Dim MiEntidad = CType(gc.CurrentItem, db.entidades)
        Dim idEntidad As Integer = MiEntidad.idEntidad
        ' The editor opens with the selected entity's id, while Nuevo passes Nothing instead.
        FuncionesDinamicas.AbrirAP(New ucEntidad(idEntidad), OtrosParametros)
    End Sub


    Public Function ObtieneEntidades(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String) As List(Of db.entidades)
        ''' Función que obtiene un listado de las entidades
        Dim Resultado As New List(Of db.entidades)
        If TextoBusqueda = "" Then
            Dim Intentos As Integer = 0
            Do
                Try
                    ' Up to four attempts are made; after the fourth failure the exception is
                    ' passed on to the caller. Only entities with a non-empty
                    ' DocumentoIdentidad are listed.
                    Resultado = bd.entidades.Where(Function(x) x.DocumentoIdentidad IsNot Nothing AndAlso x.DocumentoIdentidad <> "").OrderBy(Function(x) x.RazonSocial).Include(Function(x) x.CodigoMunicipioNavigation.CodigoProvinciaNavigation).ToList
                    Exit Do
                Catch ex As Exception
                    Intentos += 1
                    If Intentos > 3 Then
                        Throw
                    End If
                End Try
            Loop
        ElseIf TextoBusqueda <> "" Then
            ' Non-empty text becomes a dynamic LINQ string whose conditions are joined with "and",
            ' and Where(Cadena) relies on System.Linq.Dynamic.Core to parse it against entidades.
            Dim Cadena As String = zalveVik.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
            ' Sorting by RazonSocial happens in memory after ToList. Unlike the empty-search
            ' branch, this branch does not exclude entities without a DocumentoIdentidad.
            Dim ConsultaTemporal = bd.entidades.Include(Function(x) x.CodigoMunicipioNavigation.CodigoProvinciaNavigation).Where(Cadena).ToList.OrderBy(Function(x) x.RazonSocial)
            Resultado = ConsultaTemporal.ToList
        End If

        Return Resultado
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ObtieneEntidadesAsync(bd, False)
    End Sub

    Public Async Sub ObtieneEntidadesAsync(bd As tscFactu, Background As Boolean)
        Try
            Dim Coleccion As New List(Of db.entidades)
            ' The search text is read here on the UI thread, before Task.Run, because the editor
            ' cannot be touched from the worker thread. A Nothing value becomes an empty string,
            ' which selects the unfiltered list.
            Dim TextoBusqueda As String = ObjetoNothingAVacio(teBusqueda.EditValue)
            If Background Then
                ' Background loads disable the whole container instead of showing a splash screen,
                ' and Finally re-enables it on both success and failure.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   Coleccion = ObtieneEntidades(bd, Background, TextoBusqueda)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Entidades ...")
                ' The foreground path queries on the UI thread, so the splash screen is the only
                ' feedback until the query finishes.
                Coleccion = ObtieneEntidades(bd, Background, TextoBusqueda)

            End If
            ' The grid and the control's DataContext share the same list.
            gc.ItemsSource = Coleccion
            DataContext = Coleccion
        Catch ex As Exception
            ' An Async Sub cannot pass errors to a caller, so they are reported here, with the
            ' splash screen closed before the modal message appears.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Private Sub ucEntidades_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Selecting the existing text lets a new search overwrite the previous one.
        teBusqueda.SelectAll()
    End Sub

    Private Sub gc_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles gc.KeyDown
        Select Case e.Key
            Case System.Windows.Input.Key.Enter, System.Windows.Input.Key.Space
                ' Enter and Space act as the default link for the current row, and all other keys
                ' are left alone.
                If gc.CurrentItem IsNot Nothing Then ap_Enlazar(Nothing, True)
            Case Else

        End Select
    End Sub
End Class
