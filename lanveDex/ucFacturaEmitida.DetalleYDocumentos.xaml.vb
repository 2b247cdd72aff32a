' Handles the editing events of an issued-invoice screen: it recalculates withholding and totals
' when bound fields change and reloads the client and series navigations. It keeps a rich-text
' editor in step with the selected detail line and manages attached documents, which are read into
' byte arrays and opened from a temporary file. It also blocks deleting closed payments and
' invoices whose series is not issued by the customer. The state it shares is the current invoice
' ra, the data context bd and the Cargando flag. Cargando is set when the editor loads a document
' and cleared by the next content change, so loading a line is not treated as an edit.
Imports System.Collections
Imports System.IO
Imports bdFactu.db
Imports bdFactu.dbcontext
Imports DevExpress.Pdf
Imports DevExpress.Utils.Filtering.Internal
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports Microsoft.Win32
Imports renveVik
Imports renveVik.Extensiones

Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio

    Private Sub ucFacturaEmitida_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        ' sender is accessed late-bound; the propiedadests of its parent identifies which bound
        ' field changed, and nothing happens if it has none.
        Dim prop As zalveVik.PropiedadesTS = sender.parent.propiedadests
        If prop IsNot Nothing Then
            ' The field name is lowered so the cases match regardless of the casing used in the
            ' bindings.
            Select Case prop.NombreCampo.ToLower
                Case "porcentajeirpf"
                    ' CalculaIRPF runs before CalculaTotalesFinales so the final totals are
                    ' computed after the withholding has been refreshed.
                    CalculaIRPF(ra)
                    CalculaTotalesFinales(ra)
                Case "cuotaiva1", "cuotaiva2", "cuotaiva3", "irpf"
                    CalculaTotalesFinales(ra)

                Case "idcliente_nulable"
                    ' The navigation is reloaded so the screen shows the newly chosen client;
                    ' it is left empty if the id has no matching entity.
                    ra.idClienteNavigation = bd.entidades.FirstOrDefault(Function(x) x.idEntidad = Me.ra.idCliente)

                    'llo añado porque podria darse el caso de que una serie no tenga asignado el numero de factura
                    'el objetivo es obtener el valos del numero asignado automaticamente y mostrarlo en la factura
                Case "idseriefactura_nulable"
                    If ra.idSerieFactura_Nulable IsNot Nothing Then
                        ' Runs only when a series is chosen; First throws if the id matches no
                        ' series. The navigation loaded here is what the deletion check below
                        ' reads.
                        ra.idSerieFacturaNavigation = bd.seriesfacturas.First(Function(x) x.idSerieFactura = Me.ra.idSerieFactura_Nulable)
                    End If


            End Select
        End If

    End Sub

    Private Sub tvDetalle_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDetalle.InitNewRow

        ' A new detail line gets the ivas entry with the largest ValorNumerico2 as its tax type;
        ' First throws if ivas is empty.
        Me.gcDetalle.SetCellValue(e.RowHandle, "idTipoIVA", ivas.OrderByDescending(Function(x) x.ValorNumerico2).First.idEnumeracion)
        ' Ejecuta DespuesDuplicar después de que todo se haya completado
        Dispatcher.BeginInvoke(New Action(AddressOf DespuesDuplicar), New Object() {})
    End Sub


    Private Sub tvDetalle_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles tvDetalle.PreviewKeyDown

        If e.Key = System.Windows.Input.Key.F6 Then

            Select Case Me.gcDetalle.CurrentColumn.FieldName.ToLower
                Case "idproducto"

                    ' Opens the cell editor without selecting its text before showing the product
                    ' search.
                    Me.tvDetalle.ShowEditor(False)

                    BiBuscarProducto_Click(Nothing, Nothing)
                    Exit Select
                Case Else
            End Select

        End If

    End Sub

    Private Sub cbRazonSocial_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles cbRazonSocial.PreviewKeyDown

        If e.Key = System.Windows.Input.Key.F6 Then

            BiBuscarCliente_Click(Nothing, Nothing)

        End If

    End Sub

    Private Sub gcRecibos_AntesEliminar(gc As zalveVik.tsGridControl, ByRef Cancelar As Boolean) Handles gcRecibos.AntesEliminar

        Dim mov As movimientoscaja = gc.CurrentItem
        ' A payment that already points to a closing movement is locked, and setting the ByRef
        ' Cancelar tells the grid to abort the deletion.
        If mov.idMovimientoCierre.HasValue Then

            DXMessageBox.Show("No se puede eliminar un pago ya que está cerrado")
            Cancelar = True
        End If

    End Sub

    Private Sub tvRecibos_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles tvRecibos.ShowingEditor

    End Sub


    Private Sub gcDetalle_SelectedItemChanged(sender As Object, e As SelectedItemChangedEventArgs) Handles gcDetalle.SelectedItemChanged
        Try
            Dim det As detallesfacturas = Me.gcDetalle.CurrentItem
            If det IsNot Nothing Then
                ' Each detail line keeps its own RTF, so changing the selected row reloads the
                ' editor with that line's text.
                Me.recEditor.LoadDocument(det.DetalleRTF)
                Me.recEditor.IsEnabled = True
            Else
                ' With no row selected the editor is blanked and disabled, so typing cannot reach
                ' a line.
                Me.recEditor.CreateNewDocument()
                Me.recEditor.IsEnabled = False
            End If

        Catch ex As Exception
            ' Errors here are only written to the debug output and are not shown to the user.
            Debug.WriteLine(ex.Message)

        End Try

    End Sub
    Private Sub recEditor_ContentChanged(sender As Object, e As EventArgs) Handles recEditor.ContentChanged
        Try

            ' The first content change after DocumentLoaded comes from loading the line itself, so
            ' it only clears the flag and does not mark the line as modified.
            If Cargando Then

                Cargando = False
            Else
                Dim det As detallesfacturas = Me.gcDetalle.CurrentItem
                ' A negative focused handle, such as the new-item row, is skipped so no text is
                ' written to a row that is not yet a real line.
                If det IsNot Nothing AndAlso Me.tvDetalle.FocusedRowHandle >= 0 Then
                    ' Text that is empty or only whitespace is stored as Nothing instead of an
                    ' empty RTF document.
                    If recEditor.Document.GetText(recEditor.Document.Range).Trim = "" Then
                        det.DetalleRTF = Nothing
                    Else
                        det.DetalleRTF = recEditor.SaveDocument(DevExpress.XtraRichEdit.DocumentFormat.Rtf)
                    End If
                    ' The flag is set in both branches, so clearing the text also counts as a
                    ' modification.
                    det.DetalleRTFModificado = True
                End If

            End If

        Catch ex As Exception
            Debug.WriteLine(ex.Message)

        End Try

    End Sub


    Private Sub recEditor_DocumentLoaded(sender As Object, e As EventArgs) Handles recEditor.DocumentLoaded

        Cargando = True

    End Sub

    Private Sub tvDocumentos_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvDocumentos.ValidateRow
        Dim docFac As documentosfacturas = Me.gcDocumentos.CurrentItem
        ' Rows entered by hand without a user are stamped with the logged-in user when the row is
        ' validated.
        If docFac.idUsuario Is Nothing Then
            docFac.idUsuario = bdFactu.db.Utilidades.idUsuario

        End If

    End Sub

    Private Sub VerDocumento(sender As Object, e As System.Windows.RoutedEventArgs)


        Try
            Dim docFac As documentosfacturas = Me.gcDocumentos.CurrentItem
            ' Nothing happens unless the row, its file record, the file name and the file bytes
            ' are all present.
            If docFac IsNot Nothing AndAlso docFac.idFicheroNavigation IsNot Nothing AndAlso docFac.idFicheroNavigation.NombreFichero IsNot Nothing AndAlso docFac.idFicheroNavigation.Fichero IsNot Nothing Then
                ' A random directory keeps the original file name while avoiding clashes with
                ' earlier copies; the write below overwrites any file already there.
                Dim sFicheroTemporal As String = renveVik.Utilidades.ObtieneDirectorioAleatorio("lanveDex") & "\" & docFac.idFicheroNavigation.NombreFichero


                renveVik.Utilidades.ByteArrayAFichero(byteArray:=docFac.idFicheroNavigation.Fichero, fichero:=sFicheroTemporal, sobrescribir:=True)
                Sistema.EjecutaFichero(sFicheroTemporal)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try



    End Sub

    Private Sub Examinar(sender As Object, e As System.Windows.RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            If Me.gcDocumentos.CurrentItem Is Nothing Then

                ' When no document row exists one is added first, so the chosen file has a row to
                ' attach to.
                Me.tvDocumentos.AddNewRow()
            End If


            Dim docFac As documentosfacturas = Me.gcDocumentos.CurrentItem
            Dim fld As OpenFileDialog = New OpenFileDialog()
            ' ShowDialog returns a nullable Boolean; a cancelled dialog leaves the row untouched.
            If fld.ShowDialog() Then

                Dim fi As FileInfo = New FileInfo(fld.FileName)

                'Limita el tamaño a 50 Mb 
                If fi.Length > 52428800 Then

                    DXMessageBox.Show("El fichero no puede ser mayor de 50 Mb", "Atención")
                Else
                    Dim Fichero As Byte() = File.ReadAllBytes(fld.FileName)
                    ' First throws if no enumeration has this code; the catch below shows that as
                    ' an error message.
                    Dim idTipoF As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.EXPENT").idEnumeracion
                    ' An existing file record is reused and its contents replaced rather than
                    ' adding a second record.
                    If docFac.idFicheroNavigation Is Nothing Then

                        Dim f As New ficheros
                        docFac.idFicheroNavigation = f

                    End If
                    docFac.idFicheroNavigation.NombreFichero = System.IO.Path.GetFileName(fld.FileName)
                    docFac.idFicheroNavigation.Fichero = Fichero
                    docFac.idFicheroNavigation.Fecha = Now
                    ' The file description is taken from the row's description, cut to 80
                    ' characters.
                    docFac.idFicheroNavigation.Descripcion = docFac.Descripcion.Acortar(80)
                    docFac.idFicheroNavigation.idTipo = idTipoF
                    docFac.Fecha = Now
                    docFac.idUsuario = bdFactu.db.Utilidades.idUsuario
                    docFac.idUsuarioNavigation = bd.usuarios.First(Function(x) x.idUsuario = bdFactu.db.Utilidades.idUsuario)
                    ' Moving the cell and refreshing the row makes the grid show the new file
                    ' name, date and user.
                    Me.tvDocumentos.MoveNextCell()
                    Me.gcDocumentos.RefreshRow(Me.tvDocumentos.FocusedRowHandle)
                End If

            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

    Private Sub tvDocumentos_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)

        If e.Key = System.Windows.Input.Key.F6 Then

            Select Case Me.gcDocumentos.CurrentColumn.FieldName.ToLower
                ' F6 on the file-name column opens the same browse dialog as the column button.
                Case "ficheros.nombrefichero"
                    Examinar(Nothing, Nothing)
                Case Else
            End Select
        End If

    End Sub

    Private Sub tvDocumentos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDocumentos.InitNewRow

        Me.gcDocumentos.SetCellValue(e.RowHandle, "Fecha", Now)

    End Sub

    ''' <summary>
    ''' The check reads the series navigation that CampoActualizado reloads when the series id
    ''' changes; MensajesError and OmitirPreguntaContinuar are left as received.
    ''' </summary>
    Private Sub ucFacturaEmitida_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByRef OmitirPreguntaContinuar As Boolean) Handles Me.AntesEliminar

        ' Only invoices of a series issued by the customer can be deleted; any other value cancels the
        ' deletion.
        If Me.ra.idSerieFacturaNavigation.Tipo <> seriesfacturas.TipoSerieFacturaEnum.EMITIDA_POR_CLIENTE Then
            DXMessageBox.Show("Las facturas que no son emitidas por los clientes no se pueden eliminar", "Atención")
            Cancelar = True
            Return
        End If

    End Sub
    Private Sub hlFraRectificativa_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Opens a new invoice screen for the rectifying invoice and passes on this screen's
        ' OtrosParametros.
        Dim cP As ucFacturaEmitida = New ucFacturaEmitida(ra.idFacturaRectificativa)
        FuncionesDinamicas.AbrirAP(cP, Me.OtrosParametros)

    End Sub

End Class
