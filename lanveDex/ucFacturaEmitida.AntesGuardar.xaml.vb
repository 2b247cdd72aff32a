Imports bdFactu
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports bdFactu.dbcontext
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports Microsoft.EntityFrameworkCore
Imports System.Windows
Imports renveVik
Imports renveVik.Extensiones

Imports zalveVik


Partial Public Class ucFacturaEmitida
    Inherits quataLio

    ''' <summary>
    ''' Runs before saving an issued invoice. Errors go into MensajesError and Cancelar stops the
    ''' save. Derived fields are filled only after every check passes.
    ''' </summary>
    Private Sub ap_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        ra.idUsuario = Utilidades.idUsuario



        '''''''''''''''
        'Validaciones '
        Dim mensajes As New Hashtable

        If Me.ra.detallesfacturas.Count = 0 Then
            mensajes.Add("ALMACENAR-DETALLE_OBLIGATORIO", "Es obligatorio introducir al menos un artículo")
        End If


        'Comprobaciones generales
        If ra.TotalFactura = 0 Then
            mensajes.Add("ALMACENAR-IMPORTE_0", "El total de la factura no puede ser 0")
        End If
        ' First throws if the series does not exist. The loaded series drives the Tipo checks
        ' below.
        ra.idSerieFacturaNavigation = bd.seriesfacturas.First(Function(x) x.idSerieFactura = ra.idSerieFactura)
        If ra.idSerieFacturaNavigation.Tipo = seriesfacturas.TipoSerieFacturaEnum.EMITIDA_POR_CLIENTE Then
            If ra.NumeroFactura.Trim.NothingAVacio = "" Then
                mensajes.Add("ALMACENAR-NUMERO_FACTURA_OBLIGATORIO", "El nº de factura es obligatorio.")
            End If
        End If
        If bd.facturas.Any(Function(x) x.NumeroFactura = ra.NumeroFactura AndAlso x.idCliente = ra.idCliente AndAlso x.idFactura <> ra.idFactura) Then
            mensajes.Add("ALMACENAR-YA_EXISTE_OTRA_FACTURA", "Ya existe esta factura del mismo cliente registrada")
        End If

        ' Magnitudes are compared so negative totals are also covered. With a total of -100, a
        ' payment of -120 is rejected.
        If Math.Abs(ra.ImportePagado) > Math.Abs(ra.TotalFactura) Then
            mensajes.Add("ALMACENAR-IMPORTE_PAGADO_SUPERIOR", "El importe pagado de los recibos no puede superar al total de la factura")
        End If

        'Comprobaciones específicas
        If ra.idSerieFacturaNavigation.Tipo <> seriesfacturas.TipoSerieFacturaEnum.EMITIDA_POR_CLIENTE Then
            If Me.Estado = EstadosAplicacion.Nuevo Then
                'InsertarFila, nueva factura
                Dim Año As Integer = ra.FechaFactura.Year
                ' A new invoice in an auto-numbered series gets its number later, so no invoice in
                ' the same series and year may have a later date.
                If bd.facturas.Any(Function(x) x.idSerieFactura = ra.idSerieFactura AndAlso x.FechaFactura > ra.FechaFactura AndAlso x.FechaFactura.Year = Año) Then
                    mensajes.Add("ALMACENAR_YA_EXISTE_OTRA_FACTURA", "Existen facturas con fecha posterior a la actual")
                End If
            Else
                'La fecha de la factura debe seguir el orden de la numeración

                Dim año = ra.NumeroFactura.Split("/")(0)
                Dim num$ = ra.NumeroFactura.Split("/")(1)
                Dim anterior As String = año & "/" & (Integer.Parse(num) - 1).ToString.PadLeft(ra.idSerieFacturaNavigation.NumeroDigitos, "0")
                Dim posterior As String = año & "/" & (Integer.Parse(num) + 1).ToString.PadLeft(ra.idSerieFacturaNavigation.NumeroDigitos, "0")
                Dim factanterior As facturas = bd.facturas.FirstOrDefault(Function(x) x.NumeroFactura = anterior And x.idSerieFactura = ra.idSerieFactura)
                Dim factposterior As facturas = bd.facturas.FirstOrDefault(Function(x) x.NumeroFactura = posterior And x.idSerieFactura = ra.idSerieFactura)

                ' Only the two neighbouring numbers in the same series are checked. A missing
                ' neighbour does not block the save.
                If (factanterior IsNot Nothing AndAlso factanterior.FechaFactura > ra.FechaFactura) OrElse (factposterior IsNot Nothing AndAlso factposterior.FechaFactura < ra.FechaFactura) Then
                    mensajes.Add("ALMACENAR_YA_EXISTE_OTRA_FACTURA", "Las fechas de facturas deben seguir el orden de la numeración")
                End If


            End If
        End If

        ' This is only set back to True when a new Verifactu record has been saved.
        Refrescar = False 'Utilizamos varios contextos en esta función.
        'Estamos editando una factura. SI el estado del registro verifactu es rechazado o aceptado con errores, ofrecemos generar uno nuevo
        If Me.Estado = EstadosAplicacion.Editado Then
            Dim cxFac = tscFactu.NuevoContexto("", True, False, True, "FACTURAS")
            If Me.Estado = EstadosAplicacion.Editado Then 'Solo si estamos EDITANDO, NO SI ESTAMOS INSERTANDO datos o borrando datos
                Dim facanterior As facturas = cxFac.facturas.First(Function(x) x.idFactura = ra.idFactura)
                ' Once the last Verifactu record exists and its Estado is not INCORRECTO, base, VAT
                ' amounts, identity, name, date and number become read-only.
                If facanterior.UltimoRegistroVerifactu IsNot Nothing AndAlso facanterior.UltimoRegistroVerifactu.Estado <> registrosverifactu.EstadoEnum.INCORRECTO Then
                    'Está enviado el último registro verifactu. Si se intenta modificar el registro, 
                    'verificar que no se modifiquen campos esenciales (base imponible, cuota iva, cliente nombre o socialm fecha, número de factura.
                    Dim Modificado As Boolean
                    If facanterior.BaseImponible1 <> ra.BaseImponible1 Then
                        Modificado = True
                    ElseIf facanterior.BaseImponible2 <> ra.BaseImponible2 Then
                        Modificado = True
                    ElseIf facanterior.BaseImponible3 <> ra.BaseImponible3 Then
                        Modificado = True
                    ElseIf facanterior.CuotaIVA1 <> ra.CuotaIVA1 Then
                        Modificado = True
                    ElseIf facanterior.CuotaIVA2 <> ra.CuotaIVA2 Then
                        Modificado = True
                    ElseIf facanterior.CuotaIVA3 <> ra.CuotaIVA3 Then
                        Modificado = True
                    ElseIf facanterior.DocumentoIdentidad <> ra.DocumentoIdentidad OrElse facanterior.RazonSocial <> ra.RazonSocial OrElse facanterior.FechaFactura <> ra.FechaFactura _
                        OrElse facanterior.NumeroFactura <> ra.NumeroFactura Then
                        Modificado = True
                    End If
                    If Modificado Then
                        mensajes.Add("ALMACENAR-FACTURA_VERIFACTU", "No se puede modificar una factura que ya ha sido registrada para Verifactu")

                    End If

                End If

                'No se ha modificado nada. Continuamos
                If mensajes.Count = 0 AndAlso ra.UltimoRegistroVerifactu IsNot Nothing AndAlso (facanterior.UltimoRegistroVerifactu.Estado = registrosverifactu.EstadoEnum.INCORRECTO OrElse facanterior.UltimoRegistroVerifactu.Estado = registrosverifactu.EstadoEnum.ACEPTADO_CON_ERRORES) Then
                    'El estado del último registro es 3 o 2.
                    If DXMessageBox.Show("Desea generar un nuevo envío a Verifactu con los cambios realizados?", "Atención", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        Dim hoy As Date = Today
                        Dim registro = ra.UltimoRegistroVerifactu
                        Dim reg As New registrosverifactu With
                        {
                            .idFactura = ra.idFactura,
                            .FechaGeneracion = Now(),
                            .Operacion = If(ra.UltimoRegistroVerifactu.Estado = registrosverifactu.EstadoEnum.INCORRECTO, registrosverifactu.OperacionEnum.ALTA_POR_RECHAZO, registrosverifactu.OperacionEnum.SUBSANACION),
                            .Estado = registrosverifactu.EstadoEnum.PENDIENTE_RESPUESTA
                        }
                        ' The first save assigns reg.idRegistro. The second stores it as the
                        ' correction link of the previous record.
                        bd.Add(reg)
                        bd.SaveChanges()
                        registro.idRegistroCorreccion = reg.idRegistro
                        bd.SaveChanges()
                        Refrescar = True

                    End If
                End If
            End If

        End If
        ' Exiting here leaves numbering, receipts and payment date unchanged on a rejected save.
        If mensajes.Count > 0 Then
            MensajesError = mensajes
            Cancelar = True
            Exit Sub
        End If

        ' The country comes from the client and defaults to Spain when the client has none.
        ra.idPais = ra.idClienteNavigation.idPais
        If Not ra.idPais.HasValue Then
            ra.idPais = enumeraciones.idPaisEspaña
        End If

        ra.TipoDocumentoIdentidad = ra.idClienteNavigation.TipoDocumentoIdentidad

        'Actualizamos distintos datos
        Dim detallealmacenar = ra.detallesfacturas.Where(Function(x) x.DetalleRTFModificado).ToList
        ' Only details whose RTF was modified are written.
        For Each fila In detallealmacenar
            If fila.idDetalle = 0 Then
                'Fila NUEVA
                'En los idDetalleRTFNavigation de las FILAS NUEVAS, no se les puede venir con detallesfacturas nil. como pasa con todos las subcolecciones P.E. con Recibos.
                'Es por ello que la almacenación justos de los nuevos documento lo hacenos habitualmente desde el Módulo de documentos
                If fila.DetalleRTF IsNot Nothing AndAlso fila.DetalleRTF.Length > 0 Then
                    fila.idDetalleRTFNavigation = New ficheros With {
                        .Descripcion = "Más descripción f.r.",
                        .Fichero = fila.DetalleRTF,
                        .Fecha = Now()
                    }

                End If
            Else
                'Fila EXISTENTE, IDDETALLE>0
                If Not fila.idDetalleRTF.HasValue Then
                    fila.idDetalleRTFNavigation = New ficheros
                End If
                With fila.idDetalleRTFNavigation
                    .Fichero = fila.DetalleRTF
                    .Fecha = Now()
                End With
            End If

        Next

        ' Type 2 series already required a number, so this only assigns numbers to other series.
        If ra.NumeroFactura.NothingAVacio = "" Then
            Dim serie = bd.seriesfacturas.First(Function(x) x.idSerieFactura = ra.idSerieFactura)
            ra.NumeroFactura = seriesfacturas.ObtieneNumeroFactura(serie.Serie, ra.FechaFactura)

        End If

        For Each fila In ra.movimientoscaja
            fila.Tipo = TipoMovimientoEnum.RECIBO_CLIENTE
            If Not fila.idUsuario.HasValue Then
                fila.idUsuario = Utilidades.idUsuario
            End If

        Next

        'Establecemos CNumeroTicket'
        For Each recibo In From x In ra.movimientoscaja.ToList Where x.NumeroRecibo.NothingAVacio = ""
            ' EstableceNumeroRecibo needs the owning invoice, so the navigation is set first.
            recibo.idFacturaNavigation = ra ' Me es decir la factura a la que pertenece, la necesita para establecer el siguiente número de ticket
            recibo.EstableceNumeroRecibo()
            'Actualiza el identificador del ticket así evitamos coincidencias de ticket... con el WHILE EXIST(TICKETS)
        Next

        For Each doc In ra.documentosfacturas.Where(Function(x) Not x.idUsuario.HasValue)
            doc.idUsuario = Utilidades.idUsuario
        Next

        If Me.ra.ImportePendiente = 0 Then
            ' Fully paid invoices take the date of the latest cash movement.
            ra.FechaPago = DateOnly.FromDateTime(ra.movimientoscaja.OrderByDescending(Function(x) x.Fecha).First.Fecha)
        Else
            ra.FechaPago = Nothing
        End If
        ' When no second or third rate is used, its base and quota are cleared so stale amounts
        ' are not saved.
        If ra.PorcentajeIVA2 Is Nothing Then
            ra.BaseImponible2 = Nothing
            ra.CuotaIVA2 = Nothing
        End If
        If ra.PorcentajeIVA3 Is Nothing Then
            ra.BaseImponible3 = Nothing
            ra.CuotaIVA3 = Nothing
        End If
    End Sub

End Class
