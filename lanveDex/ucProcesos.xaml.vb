' Lists the procesos table in the gcProcesos grid and runs the selected process on demand.
' EstableceDCPrincipal, ObtienePermisos and ap_Enlazar all rely on the bd field, which only
' ObtieneBD assigns. A row with a non-empty Accion is run by reflection: a type is named by its
' CLASE tag and loaded from the ENS file or found by FindType, then its SUB method is invoked. A
' row with an empty Accion has its stored file compiled as Visual Basic with Roslyn into an
' in-memory library, which is then run. The Enlazar handler opens the editor for users with
' AP.ADMINISTRADOR consult permission and runs the process for everyone else.
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports System.IO
Imports System.Windows
Imports bdFactu
Imports renveVik
Imports zalveVik

Partial Public Class ucProcesos
    Inherits zalveVik.quataLio

    Dim bd As tscFactu

    Sub New()
        MyBase.New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' ToList reads every row at once, so the grid holds a snapshot that changes only when this
        ' method runs again.
        gcProcesos.ItemsSource = bd.procesos.ToList
        Return EstadosAplicacion.Normal
    End Function
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub


    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Procesos"
    End Sub


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Procesos"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "procesos"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Procesos"
        End Get
    End Property
    Public Overrides Function ObtieneBD() As ItsContexto
        ' Each call creates a new context and replaces the one held in bd.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' The listing checks AP.ADMINISTRATIVOS, while ap_Enlazar checks AP.ADMINISTRADOR.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)
    End Function

    Private Sub btEjecutar_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim VentanaInicio As dxwInicio
            Dim d As bdFactu.db.procesos

            VentanaInicio = Window.GetWindow(Me)
            ' CurrentItem is the focused row; if no row is focused, d is Nothing and reading
            ' Accion throws into the outer Catch.
            d = gcProcesos.CurrentItem

            If d.Accion <> "" Then

                ' CLASE, ENS, SUB and PAR are each read from Accion; an empty CLASE makes the
                ' click do nothing.
                Dim NombreRutina As String = renveVik.Utilidades.Ttagi(d.Accion, "CLASE")
                If NombreRutina <> "" Then
                    Dim RutaEnsamblado As String = renveVik.Utilidades.Ttagi(d.Accion, "ENS")

                    Dim TipoRutina As Type

                    If RutaEnsamblado <> "" Then
                        ' The assembly is loaded from its bytes, so the file on disk is not held
                        ' open by the load.
                        Dim t = AppDomain.CurrentDomain.Load(File.ReadAllBytes(RutaEnsamblado))
                        ' The type name is matched ignoring case, and Nothing is returned instead
                        ' of throwing when it is absent.
                        TipoRutina = t.GetType(NombreRutina, False, True)
                        ' Calls SUB with no arguments straight away. On success TipoRutina is cleared so
                        ' the call below is skipped; if it throws, the error is ignored and the
                        ' call below is made again with the usual arguments.
                        Try
                            TipoRutina.GetMethod(renveVik.Utilidades.Ttagi(d.Accion, "SUB")).Invoke(Nothing, Nothing)
                            TipoRutina = Nothing
                        Catch ex As Exception

                        End Try
                    Else
                        TipoRutina = renveVik.Utilidades.FindType(NombreRutina)
                    End If

                    Dim Funcion As String = renveVik.Utilidades.Ttagi(d.Accion, "SUB")
                    Dim Parametro As String = renveVik.Utilidades.Ttagi(d.Accion, "PAR")
                    If TipoRutina IsNot Nothing Then
                        ' Methods are found by name only and invoked with Nothing as the target,
                        ' so they must be Shared and not overloaded. With PAR "X", the call
                        ' receives {"X", window, Accion}; with PAR empty, it receives {window,
                        ' Accion}.
                        If TipoRutina.GetMethod(Funcion).GetParameters.Count = 0 Then
                            TipoRutina.GetMethod(Funcion).Invoke(Nothing, Nothing)
                        Else
                            If Parametro = "" Then
                                TipoRutina.GetMethod(Funcion).Invoke(Nothing, {VentanaInicio, d.Accion})
                            Else
                                TipoRutina.GetMethod(Funcion).Invoke(Nothing, {Parametro, VentanaInicio, d.Accion})
                            End If
                        End If
                    End If

                End If
            Else
                ' Every loaded assembly that has a file path is referenced, so the stored source
                ' can use any type the application has loaded; byte-loaded assemblies have no
                ' Location and are left out.
                Dim pars = AppDomain.CurrentDomain.GetAssemblies.Where(Function(x) Not x.IsDynamic AndAlso x.Location <> "").Select(Function(x) MetadataReference.CreateFromFile(x.Location))
                Dim fuente As String = System.Text.Encoding.UTF8.GetString(d.idFicheroNavigation.Fichero)
                ' For process 7 the assembly name is RUTINA7_ followed by 32 hex digits, which
                ' keeps the name unique on each run.
                Dim cc = VisualBasicCompilation.Create("RUTINA" & d.idProceso.ToString & "_" & Guid.NewGuid.ToString("N"), {VisualBasicSyntaxTree.ParseText(fuente)}, pars, New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary))
                Dim ms As New MemoryStream
                Dim result = cc.Emit(ms)
                Dim SalidaError As String = ""
                If Not result.Success Then
                    ' Only Error diagnostics are joined with " --- " and thrown; warnings alone
                    ' let Emit succeed.
                    For Each salida In result.Diagnostics.Where(Function(x) x.Severity = DiagnosticSeverity.Error)
                        SalidaError &= salida.GetMessage() & " --- "
                    Next
                    Throw New Exception(SalidaError)
                End If
                Dim generatedAssembly = System.Reflection.Assembly.Load(ms.ToArray)
                ' The stored source must define a class RutinasJalberen with a Shared,
                ' parameterless Ejecutar.
                Dim programType As Type = generatedAssembly.GetType("RutinasJalberen")
                programType.GetMethod("Ejecutar").Invoke(Nothing, Nothing)

            End If


        Catch ex As Exception
            ' Failures inside invoked methods arrive wrapped by reflection, so the shown text may
            ' be the wrapper's message.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' Passing Nothing opens the editor for a new process.
        FuncionesDinamicas.AbrirAP(New ucProceso(Nothing), OtrosParametros)
    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim p As Permisos
        p = Comun.ObtienePermisos(bd, "AP.ADMINISTRADOR", db.Utilidades.idUsuario)
        If p.Consultar Then
            Dim id As Integer = CType(gcProcesos.CurrentItem, db.procesos).idProceso
            FuncionesDinamicas.AbrirAP(New ucProceso(id), OtrosParametros)
        Else
            ' Users without consult permission run the process instead; btEjecutar_Click never
            ' reads its sender or arguments.
            btEjecutar_Click(Nothing, Nothing)
        End If
    End Sub


End Class
