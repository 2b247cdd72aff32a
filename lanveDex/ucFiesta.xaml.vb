' Edits one row of the fiestas table, where a row is mainly a date, in a screen derived from
' zalveVik.quataLio. The optional id given to the constructor decides what EstableceDCPrincipal
' does: with an id it loads that row from the context made by ObtieneBD, and without one it builds
' a new row dated today. The state it returns (Nuevo or Editar) then drives the panel title and
' the record identifier strings. Before a save, a separate context checks that no other row has
' the same date. After a save, the row's id is kept so later reloads edit it.
Imports System.Windows
Imports System.Windows.Controls
Imports bdFactu
Imports bdFactu.db.Utilidades
Imports zalveVik.renveVikGlobales
Imports DevExpress.Xpf.Bars
Imports System.Collections
Imports renveVik

Public Class ucFiesta
    Inherits zalveVik.quataLio


    Private bd As tscFactu
    Private _idFiesta As Integer?

    Public Overrides Sub Cargado()
        ' Registers the list screen ucFiestas as the search control type for this editor.
        Me.Tipo_ucControlBusqueda = GetType(ucFiestas)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim SalidaFunc As EstadosAplicacion
        Dim Fiesta As db.fiestas

        ' FuerzaNuevo overrides a stored id, and clearing _idFiesta below keeps later reloads
        ' creating new rows until a save stores an id again.
        If FuerzaNuevo OrElse Not _idFiesta.HasValue Then
            Fiesta = New db.fiestas
            Fiesta.Fecha = DateOnly.FromDateTime(Today)
            Me.DataContext = Fiesta

            _idFiesta = Nothing
            SalidaFunc = EstadosAplicacion.Nuevo

        Else
            ' Reads through bd, so ObtieneBD must already have run; First throws if no row has
            ' this id.
            Fiesta = bd.fiestas.First(Function(x) x.idFiesta = _idFiesta.Value)

            SalidaFunc = EstadosAplicacion.Editar

        End If
        Me.DataContext = Fiesta

        Return SalidaFunc

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub


    Public Overrides Sub EstableceTitulo()
        Dim Fiesta As db.fiestas
        ' New rows get a fixed caption and tag because they have no usable id yet; for example, an
        ' edited row with id 7 gets Tag "fiesta.7".
        If Me.Estado = EstadosAplicacion.Editar Then
            Fiesta = CType(Me.DataContext, db.fiestas)

            Me.docpanel.Caption = "fiesta " & Fiesta.Fecha.ToShortDateString
            Me.docpanel.Tag = "fiesta." & Fiesta.idFiesta.ToString

        Else
            Me.docpanel.Caption = "Fiesta nueva"
            Me.docpanel.Tag = "Fiesta.Nuevo"

        End If

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Dim Fiesta As db.fiestas
            ' For example, an existing row with id 12 yields "Fiesta.12".
            If Estado = EstadosAplicacion.Nuevo Then
                Return "Fiesta.Nuevo"
            Else
                Fiesta = CType(Me.DataContext, db.fiestas)

                Return "Fiesta." & Fiesta.idFiesta.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "fiestas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "fiesta"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As ItsContexto
        ' Each call replaces bd with a fresh context, which EstableceDCPrincipal and
        ' ObtienePermisos then read.
        bd = tscFactu.NuevoContexto("", True, False, False, "")

        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" key for the current user, looked up
        ' through bd.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)

    End Function

    Sub New(Optional idFiesta As Integer? = Nothing)
        InitializeComponent()

        ' Nothing makes the first EstableceDCPrincipal create a new row.
        Me._idFiesta = idFiesta

    End Sub

    Private Sub ucFiesta_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim Fiesta As db.fiestas
        Dim Errores As New Hashtable
        Dim bdComprobacion As tscFactu

        ' A separate context makes the check read stored rows rather than unsaved edits tracked by
        ' bd.
        bdComprobacion = tscFactu.NuevoContexto("", True, False, False, "")

        Fiesta = CType(Me.DataContext, db.fiestas)

        ' Excluding the row's own id lets an existing row be saved again with its unchanged date.
        If bdComprobacion.fiestas.Any(Function(x) x.Fecha = Fiesta.Fecha AndAlso x.idFiesta <> Fiesta.idFiesta) Then Errores.Add("ALMACENAR-FECHA_YA_EXISTENTE", "La fecha introducida ya estaba dada de alta")

        ' MensajesError and Cancelar are only written when an error was found, so they stay
        ' untouched otherwise.
        If Errores.Count > 0 Then
            MensajesError = Errores
            Cancelar = True
        End If
    End Sub

    Private Sub ucFiesta_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim Fiesta As db.fiestas = CType(Me.DataContext, db.fiestas)

        ' Keeping the saved row's id makes the next EstableceDCPrincipal load it in Editar state
        ' instead of starting a new row.
        Me._idFiesta = Fiesta.idFiesta
    End Sub

End Class
