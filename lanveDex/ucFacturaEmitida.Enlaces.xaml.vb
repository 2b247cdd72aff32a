' Handles clicks on link cells in the grids of an issued-invoice screen, choosing the action by
' the clicked column's field name. One action opens a selected log entry in a new instance of this
' screen, another prints a cash movement as a receipt from the "RECIBO" template, and two save a
' Verifactu request or response as XML and open the file. Other handlers set which layout items
' are read-only when the application state changes, and fill the current invoice detail row from a
' product picker. All of them work on the class's shared bd context and grids.
Imports System.Printing
Imports System.Windows
Imports System.Windows.Threading
Imports bdFactu
Imports bdFactu.db
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports Microsoft.EntityFrameworkCore
Imports rennoNo8
Imports rennoNo8.Extensiones
Imports renveVik
Imports zalveVik

Partial Public Class ucFacturaEmitida
    Inherits quataLio

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The field name is lowercased before matching, so case does not matter; columns not
        ' listed here do nothing.
        Select Case Celda.Column.FieldName.ToLower
            Case "idlog"
                Dim lo As db.logs = gcLogs.CurrentItem
                Dim id As Integer = lo.idLog
                Dim uc As New ucFacturaEmitida(Nothing, Nothing)

                ' idLog is set before AbrirAP, so the new instance already has the log id when it
                ' opens.
                uc.idLog = lo.idLog
                Call FuncionesDinamicas.AbrirAP(uc, OtrosParametros)

            Case "numerorecibotmp"
                Dim r As db.facturas = DataContext
                Dim ci As db.movimientoscaja = Celda.RowData.Row

                If ci IsNot Nothing Then
                    Dim l As New List(Of db.movimientoscaja)

                    Dim Guardado As Boolean

                    ' An enabled save button is treated as unsaved changes. The recibos grid edit
                    ' is committed first so the row's values reach the entity before Guardar runs.
                    If ContenedorAplicacion.btGuardar.IsEnabled Then
                        tvRecibos.CommitEditing()
                        ' Guardar's result is negated, so printing goes ahead only when Guardar
                        ' returns False.
                        Guardado = Not Guardar(Nothing, Nothing, False, True, 9)
                        If Guardado Then
                            ' A movement still without a date gets the database's current time as
                            ' both its date and its creation date.
                            If ci.Fecha = Nothing Then
                                ci.Fecha = bd.AhoraMySql
                                ci.FechaCreacion = ci.Fecha
                            End If
                        End If
                    Else
                        Guardado = True
                    End If

                    If Guardado Then
                        Dim cPlantilla As String = "RECIBO"

                        ' The template is read without tracking. FirstOrDefault yields Nothing
                        ' when no template has this code.
                        Dim p = (From x In bd.plantillas.AsNoTracking
                            Where x.Codigo = cPlantilla).Select(Function(x) New With {
                                    x.idFicheroNavigation.Fichero, .Tipo = x.idGrupoNavigation.Codigo}).FirstOrDefault

                        ' The print routine takes a list, so the single movement is wrapped in
                        ' one.
                        l.Add(ci)

                        Call Informes.ImprimirPlantilla(bd, p.Fichero, l, False, 1)
                    End If
                End If

            Case "verpeticion"
                Dim pv As db.vf_peticionesverifactureducidas = gcVerifactu.CurrentItem
                ' The full row is loaded by the idPeticion of the selected view row; First throws
                ' if no such row exists.
                Dim opv As db.peticionesverifactu = bd.peticionesverifactu.First(Function(X) X.idPeticion = pv.idPeticion)

                If Not (opv.Peticion Is Nothing) Then
                    Dim sfd As New Microsoft.Win32.SaveFileDialog()

                    ' The yyyyMMddHHmmss format gives a 14-digit stamp with no separators, so file
                    ' names sort by time.
                    sfd.FileName = "Petición Verifactu " & opv.FechaHoraPeticion.ToString("yyyyMMddHHmmss") & ".xml"
                    sfd.Filter = "Fichero XML|*.xml"
                    sfd.DefaultExt = ".xml"

                    ' ShowDialog returns a nullable Boolean, and only True writes the stored bytes
                    ' unchanged and opens the file.
                    If sfd.ShowDialog Then
                        IO.File.WriteAllBytes(sfd.FileName, opv.Peticion)
                        Call Sistema.EjecutaFichero(sfd.FileName)
                    End If
                Else
                    DXMessageBox.Show("No existe petición para este registro.", "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If

            Case "verrespuesta"
                Dim pv As db.vf_peticionesverifactureducidas = gcVerifactu.CurrentItem
                Dim opv As db.peticionesverifactu = bd.peticionesverifactu.First(Function(X) X.idPeticion = pv.idPeticion)

                If Not (opv.Respuesta Is Nothing) Then
                    Dim sfd As New Microsoft.Win32.SaveFileDialog()

                    ' The response time is nullable and read through Value.
                    sfd.FileName = "Respuesta Verifactu " & opv.FechaHoraRespuesta.Value.ToString("yyyyMMddHHmmss") & ".xml"
                    sfd.Filter = "Fichero XML|*.xml"
                    sfd.DefaultExt = ".xml"

                    If sfd.ShowDialog Then
                        IO.File.WriteAllBytes(sfd.FileName, opv.Respuesta)
                        Call Sistema.EjecutaFichero(sfd.FileName)
                    End If
                Else
                    DXMessageBox.Show("No existe respuesta para este registro.", "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If
        End Select
    End Sub

    Private Sub ap_EstadoCambiado(EstadoAnterior As EstadosAplicacion, EstadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado
        ' Only the invoice number item is switched by the state cases below.
        Dim lc As New List(Of tsLayoutItem) From {liNumeroFactura}

        Select Case EstadoNuevo
            Case EstadosAplicacion.Editar
                ' When editing, the number stays editable only for series issued by the customer.
                If Not ra.idSerieFacturaNavigation.Tipo = seriesfacturas.TipoSerieFacturaEnum.EMITIDA_POR_CLIENTE Then
                    Call EstableceSoloLectura(lc, True)
                End If

            Case EstadosAplicacion.Buscar
                Call EstableceSoloLectura(lc, True)
        End Select

        ' This runs after the state cases, so on a screen opened for a log entry it takes effect
        ' last.
        If idLog.HasValue Then
            Call EstableceSoloLectura(False)
        End If
    End Sub

    Private Sub BiBuscarProducto_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim dp As dxwProductos

        If tvDetalle.ActiveEditor Is Nothing Then
            ' Opening the editor is queued on the dispatcher at Render priority instead of being
            ' done at once.
            Dispatcher.BeginInvoke(New Action(Sub() Call tvDetalle.ShowEditor(False)), DispatcherPriority.Render)
        End If

        dp = New dxwProductos(lProductos, False)

        If dp.ShowDialog Then
            If gcDetalle.CurrentItem Is Nothing Then
                ' With no current row, a new one is added so the chosen product has a detail to go
                ' into.
                Call tvDetalle.AddNewRow(False)
            End If

            Dim Detalle As db.detallesfacturas = gcDetalle.CurrentItem
            ' The dialog was given lProductos, so its idProducto is looked up in that same list.
            Dim Producto = lProductos.First(Function(X) X.idProducto = dp.idProducto)

            Detalle.idProducto = Producto.idProducto

            ' The open editor gets the same value, so PostEditor does not write the old product
            ' back over the entity before the row is refreshed.
            If tvDetalle.ActiveEditor IsNot Nothing Then
                tvDetalle.ActiveEditor.EditValue = Producto.idProducto
            End If

            Call tvDetalle.PostEditor()
            Call tvDetalle.CloseEditor()
            Call gcDetalle.RefreshRow(tvDetalle.FocusedRowHandle)
        End If
    End Sub
End Class
