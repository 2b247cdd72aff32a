' Edits one process record together with a linked file record that holds a routine's source text,
' which is shown in the teRutina editor. EstableceDCPrincipal builds the data context: for a new
' process it creates a process and a file typed as a routine, and for an existing one it loads it
' by _idProceso and decodes the file bytes as UTF-8 into the editor. Before saving, the editor
' text is encoded back into the file and dated. After saving, the file is named from the process
' id and saved again. All queries go through the bd context that ObtieneBD sets.
Imports System.Text
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraRichEdit.API.Layout
Imports System.Windows.Controls
Imports zalveVik
Imports DevExpress.XtraPrinting.Native.LayoutAdjustment
Imports System.Windows.Interop
Imports bdFactu.db
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Utils


Partial Public Class ucProceso
    Inherits quataLio
    ''' <summary>
    ''' Nothing until ObtieneBD assigns a new context; every query and save in this control uses it.
    ''' </summary>
    Dim bd As bdFactu.tscFactu

    ''' <summary>
    ''' Nothing means a new process; it is set by the constructor and again after each save.
    ''' </summary>
    Private _idProceso As Integer?


#Region "Inicializacion"


    Overrides Sub Cargado()

        Me.Tipo_ucControlBusqueda = GetType(ucProcesos)

    End Sub


    Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As renveVik.EstadosAplicacion

        Dim proceso As bdFactu.db.procesos
        Dim fich As bdFactu.db.ficheros
        ' Cleared first so a new record, or a file without bytes, does not show the previous
        ' routine text.
        teRutina.EditValue = Nothing
        If FuerzaNuevo OrElse Not _idProceso.HasValue Then
            proceso = New bdFactu.db.procesos
            fich = New bdFactu.db.ficheros
            ' First throws if no enumeration has the code TIPFIC.RUTINA.
            fich.idTipo = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.RUTINA").idEnumeracion
            proceso.idFicheroNavigation = fich
            Me.DataContext = proceso

            ' Reset so a forced new record drops the old id and later reloads also start new.
            _idProceso = Nothing
            EstableceDCPrincipal = renveVik.EstadosAplicacion.Nuevo
        Else
            ' First throws if no process has this id.
            proceso = bd.procesos.First(Function(x) x.idProceso = _idProceso)
            EstableceDCPrincipal = renveVik.EstadosAplicacion.Existente
            ' Processes without a file get a new routine file, so both save handlers can always
            ' dereference idFicheroNavigation.
            If proceso.idFichero Is Nothing Then
                fich = New bdFactu.db.ficheros
                fich.idTipo = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.RUTINA").idEnumeracion
                proceso.idFicheroNavigation = fich
            End If
            If proceso.idFicheroNavigation.Fichero IsNot Nothing Then
                teRutina.EditValue = Encoding.UTF8.GetString(proceso.idFicheroNavigation.Fichero)
            End If

        End If
        Me.DataContext = proceso

    End Function

    Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Only enumerations whose group is TIPPROC are offered as process types.
        Dim tipos = (From enumeracion In bd.enumeraciones Where enumeracion.idGrupoEnumeracionNavigation.Grupo = "TIPPROC").ToList
        cbTipo.ItemsSource = tipos

        Dim permisos = (From permiso In bd.permisos).ToList
        cbPermiso.ItemsSource = permisos

    End Sub

    Overrides Sub EstableceTitulo()
        If Estado = renveVik.EstadosAplicacion.Existente Then
            Dim proceso As bdFactu.db.procesos = Me.DataContext
            docpanel.Caption = "Proceso " & proceso.idProceso.ToString
            ' The tag includes the id, so process 12 gets the tag Proceso.12, matching
            ' idRegistroAplicacionActual.
            docpanel.Tag = "Proceso." & proceso.idProceso.ToString()
        Else
            docpanel.Caption = "Proceso Nuevo"
            docpanel.Tag = "Proceso.Nuevo"
        End If

    End Sub


    Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = renveVik.EstadosAplicacion.Nuevo Then
                Return "Proceso.Nuevo"
            Else
                Dim proceso As bdFactu.db.procesos = Me.DataContext
                Return "Proceso." & proceso.idProceso.ToString
            End If
        End Get
    End Property

    Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "procesos"
        End Get
    End Property


    Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Proceso"

        End Get
    End Property

    Overrides Function ObtieneBD() As renveVik.ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Overrides Function ObtienePermisos() As renveVik.Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
    End Function


#End Region

    Sub New(Optional idProceso As Integer? = Nothing)
        InitializeComponent()
        _idProceso = idProceso
    End Sub

#Region "Guardado"

    Private Sub ap_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByVal OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim proceso As bdFactu.db.procesos = Me.DataContext
        If teRutina.EditValue IsNot Nothing Then
            ' The editor text is stored as UTF-8 bytes, the same encoding EstableceDCPrincipal
            ' uses to read it back. An empty editor value stores Nothing.
            proceso.idFicheroNavigation.Fichero = System.Text.Encoding.UTF8.GetBytes(teRutina.EditValue.ToString)

        Else
            proceso.idFicheroNavigation.Fichero = Nothing
        End If
        proceso.idFicheroNavigation.Fecha = Now
    End Sub

    Private Sub ap_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim proceso As bdFactu.db.procesos = Me.DataContext
        ' Named only after the save because the name uses idProceso; for id 12 the name is
        ' RUTINA12.vb. GuardarCambios then stores this name.
        proceso.idFicheroNavigation.NombreFichero = "RUTINA" & proceso.idProceso.ToString & ".vb"
        bd.GuardarCambios()
        ' Keeping the id makes the next EstableceDCPrincipal load this process as existing instead
        ' of a new one.
        _idProceso = proceso.idProceso
    End Sub

#End Region

End Class
