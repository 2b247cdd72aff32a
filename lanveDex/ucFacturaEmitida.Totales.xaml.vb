' Keeps the amounts on ra in step with edits, deletions and validation in the invoice's detail and
' receipt grids, and also prints the invoice or shows a preview. Choosing a product or an IVA type
' fills in the price, quantity and percentage on that detail row. Committing or deleting a detail
' row runs CalculaTotales, which groups the lines by up to three IVA percentages and then calls
' CalculaIRPF, CalculaCuotasIVA and CalculaTotalesFinales in that order, because each one reads
' what the previous one wrote. Committing a receipt row only refreshes the final totals and the
' paid amount. Printing saves first whenever the save button is enabled.
Imports System.Windows
Imports bdFactu.db
Imports DevExpress.Xpf.Grid
Imports Microsoft.EntityFrameworkCore
Imports renveVik
Imports zalveVik

Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio


    ''' <summary>Cambio de valor en alguna celda de la grid de detalle de la factura</summary>
    Private Sub tvDetalle_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvDetalle.CellValueChanged
        Dim dea As detallesfacturas = e.Row
        Dim Campo As String = e.Column.FieldName.ToLower
        ' The field name is lower-cased, so the match ignores the column's casing; only the
        ' product and IVA-type columns have side effects here.
        Select Case Campo
            Case "idproducto"
                RellenaDatosProducto(dea)
            Case "idtipoiva"
                ' buscamos el valor numerico del iva seleccionado y lo pasamos a la
                ' propiedad porcentajeIVA para que los calculos iniciales funcionen de 
                ' manera automatica.
                Dim idtipoIVA As Integer = CInt(e.Value)
                ' First throws if the chosen id is not in ivas; the percentage stored here is what
                ' CalculaTotales later groups the lines by.
                dea.PorcentajeIVA = ivas.First(Function(x) x.ID = idtipoIVA).ValorNumerico1
        End Select
    End Sub

    ''' <summary>Obtiene los datos del producto seleccionado y lo copia a la fila nueva</summary>
    Private Sub RellenaDatosProducto(dea As detallesfacturas)
        Dim f As facturas = DataContext
        ' Si no encuentra el producto es por algo raro así que sin tratamiento en el First
        Dim p As productos = lProductos.First(Function(x) x.idProducto = dea.idProducto)

        dea.Precio = p.PrecioVenta
        ' Quantity defaults to 1 only while it is still zero, so a quantity typed before choosing
        ' the product is kept.
        If dea.Cantidad = 0 Then dea.Cantidad = 1
        dea.idProductoNavigation = p
    End Sub


    Private Sub BiBuscarCliente_Click(sender As Object, e As RoutedEventArgs)
        ' The client lookup does nothing unless the container's save button is enabled.
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            Dim dx As New dxwEntidades(bd, True, False)
            If dx.ShowDialog = True Then
                ' The client is read again from bd using the id returned by the dialog; First
                ' throws if no entity has that id.
                Dim Cliente As entidades = bd.entidades.First(Function(x) x.idEntidad = dx.Entidad.idEntidad)
                ra.idClienteNavigation = Cliente
                ' Both the navigation and the nullable id are set, and the client's name, ID
                ' document, postal code, municipality code and address are copied onto ra.
                ra.idCliente_Nulable = Cliente.idEntidad
                ra.RazonSocial = Cliente.RazonSocial
                ra.DocumentoIdentidad = Cliente.DocumentoIdentidad
                ra.CodigoPostal = Cliente.CodigoPostal
                ra.CodigoMunicipio = Cliente.CodigoMunicipio
                ra.Direccion = Cliente.Direccion
            End If
        End If
    End Sub


    ''' <summary>Imprimir la plantilla seleccionada</summary>
    Private Sub ap_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer, Previsualizar As Boolean) Handles Me.ImprimirPlantilla
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            ' When saving is possible the invoice is saved first, and printing or preview
            ' continues only if Guardar returns False.
            If Not Guardar(Nothing, Nothing, False, True, 0) Then
                If Previsualizar Then
                    PrevisualizarPlantilla(idPlantilla)
                Else
                    Imprimir(idPlantilla, False, 1)
                End If
            End If
        Else
            ' With saving disabled, one copy is printed directly without saving.
            Imprimir(idPlantilla, False, 1)
        End If
    End Sub


    Private Sub Imprimir(idPlantilla As Integer, ImpresoraDefecto As Boolean, Copias As Integer)
        Try
            ' Only Fichero is used from the projection; for an unknown id FirstOrDefault returns
            ' Nothing, the .Fichero access then throws, and the Catch below reports it.
            Dim plantilla As Byte() = (From x In bd.plantillas.AsNoTracking Where x.idPlantilla = idPlantilla Select x.idFicheroNavigation.Fichero, Tipo = x.idGrupoNavigation.Codigo).FirstOrDefault.Fichero
            Dim l As New List(Of facturas)
            ' The report receives a one-element list that holds ra.
            l.Add(ra)
            Informes.ImprimirPlantilla(bd, plantilla, l, ImpresoraDefecto, Copias)
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    Private Sub PrevisualizarPlantilla(idPlantilla As Integer)
        Try
            Dim plantilla As Byte() = (From x In bd.plantillas.AsNoTracking Where x.idPlantilla = idPlantilla Select x.idFicheroNavigation.Fichero, Tipo = x.idGrupoNavigation.Codigo).FirstOrDefault.Fichero
            Dim l As New List(Of facturas)
            l.Add(ra)
            ' The preview is titled "Fra. " plus the invoice number and stamped with the current
            ' time.
            Informes.PrevisualizaInforme(GrupoDocumentos, "Fra. " & ra.NumeroFactura, plantilla, Now, l)
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>Al finalizar valor en la cuadrícula de detalle de la factura, para calcular los 
    ''' Totales y las cuotas</summary>
    Private Sub tvDetalle_RowUpdated(sender As Object, e As RowEventArgs) Handles tvDetalle.RowUpdated
        ' Aquí pueden llegar con Filas cambiadas pero sin cambiar valores y por tanto sin e.Column
        ' se calculan los totales generales
        If e.RowHandle = DataControlBase.NewItemRowHandle Then
            ' For the new-item row, focus goes back to the new-item row at Render priority, after
            ' the grid has finished its current update, so entry can go on with another line.
            Dispatcher.BeginInvoke(New Action(Sub()
                                                  CType(e.Source, DataViewBase).FocusedRowHandle = DataControlBase.NewItemRowHandle
                                              End Sub), System.Windows.Threading.DispatcherPriority.Render)
        End If
        ' Totals are recomputed on every row update, even when no value changed.
        CalculaTotales()
    End Sub


    ''' <summary>Calcula los importes de la factura (BI, IVA, IRPF, Total)</summary>
    Sub CalculaTotales()
        ' BI Iva 1
        ' BI Iva 2
        ' BI Iva 3
        'TotalBI
        'cuota IVA 1
        'cuota IVA 2
        ' cuota IVA 3
        'Total IVA
        ' IRPF
        'Total factura

        ' Estructura auxiliar para ir debajo de los 3 posibles IVAS distintos en una factura
        Dim IvasFactura(2) As Double?
        ' P indexes the three rate slots in IvasFactura; reaching 3 means a fourth distinct rate.
        Dim P As Integer

        ' Identifico los iva aplicados en la factura.
        For Each dea In ra.detallesfacturas
            ' Each line scans the slots from the start and takes the first empty slot or the one
            ' already holding its rate, so slots fill in order of first appearance. For example,
            ' lines at 21, 10, 21 and 4 give slots 21, 10 and 4, and a further rate would hit P =
            ' 3 and throw. A line with no percentage lands in the first empty slot without filling
            ' it.
            P = 0
            Do While P < 4
                If P = 3 Then
                    Throw New Exception("Demasiados tipos de iva en la misma factura.")
                End If
                If Not IvasFactura(P).HasValue OrElse IvasFactura(P) = dea.PorcentajeIVA Then
                    IvasFactura(P) = dea.PorcentajeIVA
                    Exit Do
                End If
                P += 1
            Loop
        Next
        ' Unused slots leave the matching percentage as Nothing, which is what CalculaCuotasIVA
        ' checks.
        ra.PorcentajeIVA1 = IvasFactura(0)
        ra.PorcentajeIVA2 = IvasFactura(1)
        ra.PorcentajeIVA3 = IvasFactura(2)

        ' The exempt base is the sum of the lines with no percentage; it is 0 when there are none,
        ' and unlike the other bases it is not rounded.
        ra.BaseImponibleExenta = ra.detallesfacturas.Where(Function(x) Not x.PorcentajeIVA.HasValue).Sum(Function(x) x.Importe)
        ' Bases are cleared first, so a rate that no longer appears leaves no stale amount.
        ra.BaseImponible1 = Nothing
        ra.BaseImponible2 = Nothing
        ra.BaseImponible3 = Nothing
        If IvasFactura(0).HasValue Then
            ' Each base is rounded to 2 decimals with halves going away from zero.
            ra.BaseImponible1 = Math.Round(ra.detallesfacturas.Where(Function(x) x.PorcentajeIVA.HasValue AndAlso x.PorcentajeIVA = IvasFactura(0)).Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)
        End If
        If IvasFactura(1).HasValue Then
            ra.BaseImponible2 = Math.Round(ra.detallesfacturas.Where(Function(x) x.PorcentajeIVA.HasValue AndAlso x.PorcentajeIVA = IvasFactura(1)).Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)
        End If
        If IvasFactura(2).HasValue Then
            ra.BaseImponible3 = Math.Round(ra.detallesfacturas.Where(Function(x) x.PorcentajeIVA.HasValue AndAlso x.PorcentajeIVA = IvasFactura(2)).Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)
        End If

        ' The total base includes the exempt lines and uses Math.Round's default banker's
        ' rounding, not AwayFromZero like the other amounts.
        ra.TotalBaseImponible = Math.Round(ra.detallesfacturas.Sum(Function(x) x.Importe), 2)
        ' The order matters: IRPF and the IVA quotas need the bases above, and the final totals
        ' need both.
        CalculaIRPF(ra)

        CalculaCuotasIVA(ra)

        CalculaTotalesFinales(ra)
    End Sub

    Sub CalculaIRPF(F As facturas)
        ' Without a series the user is warned and IRPF keeps its previous value, while the rest of
        ' the calculation still runs.
        If F.idSerieFacturaNavigation Is Nothing Then
            DevExpress.Xpf.Core.DXMessageBox.Show("Primero debe definir la serie de la factura", "Atención")
            Exit Sub
        End If
        ' For example, a base of 1000.00 at 15 % gives an IRPF of 150.00.
        F.IRPF = Math.Round(F.TotalBaseImponible * F.PorcentajeIRPF / 100, 2, MidpointRounding.AwayFromZero)
    End Sub

    Sub CalculaCuotasIVA(F As facturas)
        ' Quotas are reset so that a rate that has gone clears its quota.
        F.CuotaIVA1 = Nothing
        F.CuotaIVA2 = Nothing
        F.CuotaIVA3 = Nothing
        If F.PorcentajeIVA1.HasValue Then
            ' BaseImponible1 has a value whenever PorcentajeIVA1 does, since CalculaTotales sets
            ' them together. For example, 33.33 at 21 % is 6.9993, which rounds to 7.00.
            F.CuotaIVA1 = Math.Round(F.BaseImponible1.Value * F.PorcentajeIVA1.Value / 100, 2, MidpointRounding.AwayFromZero)
        End If
        If F.PorcentajeIVA2.HasValue Then
            F.CuotaIVA2 = Math.Round(F.BaseImponible2.Value * F.PorcentajeIVA2.Value / 100, 2, MidpointRounding.AwayFromZero)
        End If
        If F.PorcentajeIVA3.HasValue Then
            F.CuotaIVA3 = Math.Round(F.BaseImponible3.Value * F.PorcentajeIVA3.Value / 100, 2, MidpointRounding.AwayFromZero)
        End If
    End Sub

    Sub CalculaTotalesFinales(ra As facturas)
        ' A missing quota counts as 0.
        ra.TotalIVA = Math.Round(If(ra.CuotaIVA1, 0) +
                                 If(ra.CuotaIVA2, 0) +
                                 If(ra.CuotaIVA3, 0), 2, MidpointRounding.AwayFromZero)
        ' For example, a base of 1000.00 plus 210.00 IVA minus 150.00 IRPF gives 1060.00.
        ra.TotalFactura = Math.Round(ra.TotalBaseImponible + ra.TotalIVA - ra.IRPF, 2, MidpointRounding.AwayFromZero)
        ' The paid amount is the sum of the receipt rows, which is why receipt edits only need
        ' this method.
        ra.ImportePagado = Math.Round(ra.movimientoscaja.Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)
    End Sub

    Private Sub tvDetalle_ValidaFila(sender As Object, e As GridRowValidationEventArgs) Handles tvDetalle.ValidateRow
        Try
            Dim ErroresActuales As New Hashtable
            ' Borramos los errores actuales
            ErroresValidacion.LimpiarErrores("TSGC-" & gcDetalle.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")
            ' dar de alta los errores que se quedan
            Dim Det As detallesfacturas = e.Row
            ' A quantity of zero is the only rule checked on detail rows.
            If Det.Cantidad = 0 Then ErroresActuales.Add("Cantidad0", "La Cantidad no puede ser 0")
            If ErroresActuales.Count > 0 Then
                AgregaErroresTSGC(gcDetalle, ErroresActuales, e)
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub gcDetalle_DespuesEliminar(gc As tsGridControl) Handles gcDetalle.DespuesEliminar
        ' Deleting a detail line changes the bases, so the whole calculation runs again.
        CalculaTotales()
    End Sub

    Private Sub tvRecibos_ValidaFila(sender As Object, e As GridRowValidationEventArgs) Handles tvRecibos.ValidateRow
        Try
            Dim ErroresActuales As New Hashtable
            ' Borramos los errores actuales
            ErroresValidacion.LimpiarErrores("TSGC-" & gcRecibos.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")
            ' dar de alta los errores que se quedan
            Dim Det As movimientoscaja = e.Row
            ' An amount of zero is the only rule checked on receipt rows.
            If Det.Importe = 0 Then ErroresActuales.Add("Importe0", "El Importe no puede ser 0")
            If ErroresActuales.Count > 0 Then
                AgregaErroresTSGC(gcRecibos, ErroresActuales, e)
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub gcRecibos_DespuesEliminar(gc As tsGridControl) Handles gcRecibos.DespuesEliminar
        ' Deleting a receipt runs the full recalculation, which also ends in
        ' CalculaTotalesFinales.
        CalculaTotales()
    End Sub

    Private Sub tvRecibos_RowUpdated(sender As Object, e As RowEventArgs) Handles tvRecibos.RowUpdated
        ' A receipt change affects only ImportePagado, but TotalIVA and TotalFactura are also
        ' rebuilt from the values already stored.
        CalculaTotalesFinales(ra)
    End Sub

    Private Sub tvRecibos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvRecibos.InitNewRow
        ' New receipts get the current date and time for both the date and the creation date.
        gcRecibos.SetCellValue(e.RowHandle, "Fecha", Now)
        gcRecibos.SetCellValue(e.RowHandle, "FechaCreacion", Now)
    End Sub
End Class
