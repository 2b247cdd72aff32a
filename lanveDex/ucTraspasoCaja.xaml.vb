' Moves an amount from one cash box to another within the current company by writing two
' movimientoscaja rows of type Traspaso that mirror each other. EstableceDCPrincipal fills both
' combos with the same list of active cajas and zeroes the amount. btTraspaso_Click validates the
' input, adds both rows to bd and saves them with a single GuardarCambios call. ObtieneBD must run
' first, because the loading step, the permission lookup and the transfer all use the bd it sets.
' The permissions keep what the shared lookup returns, except that delete, new, print, export and
' modify are always turned off.
Imports System.Windows
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports Permisos = renveVik.Permisos
Imports bdFactu.dbcontext
Imports rennoNo8.Extensiones
Imports renveVik
Imports renveVik.Extensiones
Imports zalveVik
Imports DevExpress.Xpf.Core

Public Class ucTraspasoCaja
    Inherits quataLio

    Dim bd As bdFactu.tscFactu

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Keeps only cajas with no FechaBaja, sorted by Descripcion. The single list instance
        ' backs both combos.
        Dim cajas = (From x In bd.cajas Where x.idEmpresa = Utilidades.EmpresaActual.idEmpresa And x.FechaBaja.HasValue = False Order By x.Descripcion).ToList

        cbCajaOrigen.ItemsSource = cajas
        cbCajaDestino.ItemsSource = cajas

        teImporte.EditValue = 0

        ' Returns EnGrabar, where the series list returns Normal.
        Return EstadosAplicacion.EnGrabar
    End Function

    Public Overrides Function ObtieneBD() As ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase As String = "movimientoscaja"

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String = "TraspasoCaja"

    Public Overrides ReadOnly Property DescripcionRegistro As String = "Traspaso Entre Cajas"

    Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Traspaso Entre Cajas"
        docpanel.Tag = "Traspaso Entre Cajas"
    End Sub

    Public Overrides Function ObtienePermisos() As Permisos
        ' Starts from the permissions of the AP.ADMINISTRATIVOS group for the current user. Any
        ' flag that is not cleared below keeps the value the lookup returned.
        Dim permiso = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.idUsuario)
        permiso.Eliminar = False
        permiso.Nuevos = False
        permiso.Impresion = False
        permiso.Exportar = False
        permiso.Modificar = False

        Return permiso
    End Function


    Public Overrides Sub Cargado()

    End Sub

    Private Sub HlMovimientoCierre_Click(sender As Object, e As RoutedEventArgs)
        Dim mov As movimientoscaja = DataContext
        ' Takes the control's DataContext as a movimientoscaja and opens the movement named by its
        ' idMovimientoCierre.
        AbrirAP(New ucMovimientoCaja(mov.idMovimientoCierre), OtrosParametros)
    End Sub

    Private Sub HlFacturaRecibida_Click(sender As Object, e As RoutedEventArgs)
        Dim mov As movimientoscaja = DataContext
        AbrirAP(New ucFacturaRecibida(mov.idFacturaRecibida), OtrosParametros)
    End Sub

    Private Sub HlFacturaEmitida_Click(sender As Object, e As RoutedEventArgs)
        Dim mov As movimientoscaja = DataContext
    End Sub

    Private Sub btTraspaso_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Missing input is reported and the handler returns without throwing. A zero amount or
            ' identical cajas are rejected further down by throwing, and the Catch shows that
            ' message.
            If teImporte.EditValue Is Nothing OrElse cbCajaOrigen.EditValue Is Nothing OrElse cbCajaDestino.EditValue Is Nothing Then
                DXMessageBox.Show("La caja de origen, de destino e importe son obligatorios")
                Exit Sub
            End If

            ' Only zero is rejected. A negative amount such as -50 gives the origin +50 and the
            ' destination -50, which moves money the other way.
            Dim importe As Double = teImporte.EditValue
            If importe = 0 Then Throw New Exception("El importe no puede ser 0")

            ' The combos' EditValue is taken as the idCaja.
            Dim idCajaOrigen As Integer = cbCajaOrigen.EditValue
            Dim idCajaDestino As Integer = cbCajaDestino.EditValue
            Dim observaciones As String = teObservaciones.EditValue

            If idCajaOrigen = idCajaDestino Then Throw New Exception("La caja destino no puede ser la misma que la caja de origen")

            ' The origin gets the negated amount, so an importe of 100 writes -100 here and +100
            ' for the destination, leaving a net of zero. FechaCreacion copies .Fecha, which was
            ' set earlier in the same initializer. The note combines the other caja's display text
            ' with the user's observations and passes the result through Acortar(200).
            Dim mdCajaOrigen As New movimientoscaja With {.Importe = -importe, .idCaja = idCajaOrigen, .Tipo = TipoMovimientoEnum.Traspaso, .Fecha = bd.AhoraMySql, .FechaCreacion = .Fecha, .idUsuario = Utilidades.idUsuario, .Observaciones = ("TRASPASO A CAJA " & cbCajaDestino.DisplayText & ". " & observaciones).Acortar(200)}
            bd.movimientoscaja.Add(mdCajaOrigen)

            Dim mdCajaDestino As New movimientoscaja With {.Importe = importe, .idCaja = idCajaDestino, .Tipo = TipoMovimientoEnum.Traspaso, .Fecha = bd.AhoraMySql, .FechaCreacion = .Fecha, .idUsuario = Utilidades.idUsuario, .Observaciones = ("TRASPASO DE CAJA " & cbCajaOrigen.DisplayText & ". " & observaciones).Acortar(200)}
            bd.movimientoscaja.Add(mdCajaDestino)

            ' Both rows are saved in this one call. If it throws, the Catch shows the message and
            ' the form is not reset.
            bd.GuardarCambios()

            ' The "c2" format shows the amount as currency with two decimals in the current
            ' culture.
            DXMessageBox.Show("Traspaso de caja " & cbCajaOrigen.DisplayText & " a " & cbCajaDestino.DisplayText & " de " & importe.ToString("c2") & " realizado correctamente.")

            ' Clears the form only after a successful save, ready for the next transfer.
            teImporte.EditValue = 0
            cbCajaDestino.EditValue = Nothing
            cbCajaOrigen.EditValue = Nothing
            teObservaciones.EditValue = ""
        Catch ex As Exception
            ' Validation errors and save errors alike end up in this "Atención" box.
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub
End Class
