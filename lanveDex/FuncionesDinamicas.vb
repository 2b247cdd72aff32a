Imports bdFactu
Imports DevExpress.Xpf.Core
Imports zalveVik

''' <summary>
''' Opens the screens in a tab of the start window's document group (Comun.dg) and reports their
''' unhandled errors. AbrirAplicacion is the method the menu rows name in their Accion, for
''' example &lt;CLASE&gt;lanveDex.FuncionesDinamicas&lt;/CLASE&gt;&lt;SUB&gt;AbrirAplicacion&lt;/SUB&gt;&lt;PAR&gt;lanveDex.ucEntidades&lt;/PAR&gt;.
''' </summary>
Public Module FuncionesDinamicas

    ''' <summary>
    ''' Called by Comando and ucProcesos with the PAR tag, the start window and the whole Accion.
    ''' The screen named in PAR is created with its parameterless constructor.
    ''' </summary>
    Public Sub AbrirAplicacion(Aplicacion As String, VentanaInicio As dxwInicio, Accion As String)
        AbrirAP(Activator.CreateInstance(renveVik.Utilidades.FindType(Aplicacion)), Accion)
    End Sub

    Public Sub AbrirAP(uc As quataLio, OtrosParametros As String)
        uc.AbreAplicacionEnPestaña(Comun.dg, AddressOf Ayuda, Nothing, AddressOf ErrorNoControladoAp, OtrosParametros)
    End Sub

    ''' <summary>
    ''' Help button of a screen: shows the Ayuda text of the menu row that opens it. Codigo is the
    ''' screen's full type name, as written in the PAR tag of that row.
    ''' </summary>
    Public Sub Ayuda(Codigo As String)
        Dim bd As tscFactu = tscFactu.NuevoContexto("", True, False, False, "")
        Dim m = bd.menus.ToList.FirstOrDefault(Function(x) renveVik.Utilidades.Ttagi(x.Accion, "PAR") = Codigo)
        DXMessageBox.Show(If(m Is Nothing OrElse m.Ayuda = "", "No hay ayuda para esta aplicación.", m.Ayuda), "Ayuda")
    End Sub

    ''' <summary>
    ''' Queues the error mail to support; the callers show the message themselves.
    ''' </summary>
    Public Sub ErrorNoControladoAp(ap As quataLio, ex As Exception)
        ErrorNoControladoAp(ap.GetType().Name, ex)
    End Sub

    Public Sub ErrorNoControladoAp(Origen As String, ex As Exception)
        Comun.GeneraRegistroCorreoExcepcion(Nothing, ex, Origen)
    End Sub
End Module
