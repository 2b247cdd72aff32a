' Lets a user cancel a customer invoice by creating a negated corrective copy, and supplies the
' form's supporting logic: database context, record key, title, permissions, field validation and
' refresh after saving. Cancelling opens its own context and loads the invoice. It detaches the
' invoice and turns it into a new header in the corrective series, then saves. Next it copies the
' lines with negated quantities and saves, and finally links the original to the copy. Validation
' fills dependent fields when the series or the client changes, and normalises numbers in
' simplified series. ObtieneBD stores the context in bd, which permissions, validation and the
' after-save handler then use.
Imports zalveVik.tsLayout
Imports System.ComponentModel
Imports System.Windows
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Bars
Imports Microsoft.EntityFrameworkCore
Imports zalveVik
Imports bdFactu.db.seriesfacturas
Imports bdFactu.db
Partial Public Class ucFacturaEmitida
	Inherits quataLio

	''' <summary>
	''' Action 1 is the only handled id; any other id does nothing.
	''' </summary>
	Private Sub ucFacturaEmitida_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
		Select Case idAccion
			Case 1
				Dim NumeroFactura As String

				If DevExpress.Xpf.Core.DXMessageBox.Show($"¿Está seguro de anular la factura Nº: {ra.NumeroFactura.ToString()}?", "Atención", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
					Try

						' A separate context keeps this work apart from the form's own bd.
						Dim bd As bdFactu.tscFactu = bdFactu.tscFactu.NuevoContexto("", True, False, True, "FACTURAS")
						Dim Rectificativa As facturas = bd.facturas.First(Function(x) x.idFactura = ra.idFactura)
						Dim idFactura As Integer = ra.idFactura
						NumeroFactura = ra.NumeroFactura
						' Detaching lets the same loaded object be inserted again as a new row.
						' Clearing its lines stops Add from inserting line objects with the
						' header, because the lines are copied below.
						bd.Entry(Rectificativa).State = EntityState.Detached
						Rectificativa.detallesfacturas = Nothing
						' Every amount is negated, so a 100 base with 21 IVA (total 121) becomes
						' -100, -21 and -121. Payment data is cleared.
						Rectificativa.BaseImponible1 *= -1
						Rectificativa.BaseImponible2 *= -1
						Rectificativa.BaseImponible3 *= -1
						Rectificativa.TotalBaseImponible *= -1
						Rectificativa.CuotaIVA1 *= -1
						Rectificativa.CuotaIVA2 *= -1
						Rectificativa.CuotaIVA3 *= -1
						Rectificativa.TotalIVA *= -1
						Rectificativa.ImportePagado = 0
						Rectificativa.TotalFactura *= -1
						Rectificativa.FechaPago = Nothing
						Rectificativa.Observaciones = $"Anulación factura nº {ra.NumeroFactura.ToString()}"
						Rectificativa.FechaFactura = DateOnly.FromDateTime(Date.Today)
						Rectificativa.FechaEmision = Nothing
						' A zero key lets the database assign a new one on insert, and the copy
						' starts with no corrective link of its own.
						Rectificativa.idFactura = 0
						Rectificativa.idFacturaRectificativa = Nothing
						' If the original series has no corrective series, .Value throws before
						' anything is saved, and the catch shows the message.
						Dim fs As seriesfacturas = bd.seriesfacturas.First(Function(x) x.idSerieFactura = ra.idSerieFacturaNavigation.idSerieRectificativa.Value)
						Rectificativa.idSerieFactura = fs.idSerieFactura
						' The number comes from the corrective series and today's date.
						Rectificativa.NumeroFactura = seriesfacturas.ObtieneNumeroFactura(fs.Serie, Rectificativa.FechaFactura)
						Rectificativa.FechaEmision = Now()
						bd.Add(Rectificativa)


						' This first save is needed so Rectificativa.idFactura holds the generated key
						' before the copied lines point to it.
						bd.SaveChanges()

						' The lines are read untracked with the original id saved earlier, so they
						' can be added again as new rows. A quantity of 3 becomes -3.
						Dim ldet As List(Of detallesfacturas) = bd.detallesfacturas.Where(Function(x) x.idFactura = idFactura).AsNoTracking.ToList
						For Each ldf As detallesfacturas In ldet
							ldf.idFactura = Rectificativa.idFactura
							ldf.Cantidad *= -1
							ldf.idDetalle = 0
							bd.detallesfacturas.Add(ldf)
						Next

						bd.SaveChanges()

						' The original is loaded again because Rectificativa, once detached, now holds the
						' corrective invoice.
						Dim Original As facturas = bd.facturas.First(Function(x) x.idFactura = ra.idFactura)

						' Setting idFacturaRectificativa on the original records which invoice
						' cancels it.
						Original.Observaciones = $"Factura anulada en factura nº {Rectificativa.NumeroFactura}"
						Original.idFacturaRectificativa = Rectificativa.idFactura
						bd.SaveChanges()
						' The form is refreshed and the new corrective invoice opens in its own
						' form.
						RefrescaUC(False, False)
						AbrirAP(New ucFacturaEmitida(Rectificativa.idFactura, Nothing), OtrosParametros)
					Catch ex As Exception
						Dim mError As Exception = ex
						DevExpress.Xpf.Core.DXMessageBox.Show(mError.Message, "Error")
					End Try
				End If
		End Select
	End Sub

	''' <summary>
	''' Each call creates a new context and replaces bd with it.
	''' </summary>
	Public Overrides Function ObtieneBD() As renveVik.ItsContexto
		bd = bdFactu.tscFactu.NuevoContexto("", True, False, True, "FACTURAS")
		Return bd
	End Function


	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "facturas"
		End Get
	End Property

	''' <summary>
	''' Returns "Factura Cliente R.C.:" plus idLog when idLog is set. A new record gives "Factura
	''' Cliente.Nuevo", and otherwise the key comes from the facturas bound as DataContext.
	''' </summary>
	Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
		Get
			If idLog.HasValue Then
				Return "Factura Cliente R.C.:" & idLog.ToString
			Else
				If Estado = renveVik.EstadosAplicacion.ESTADO_NUEVO Then
					Return "Factura Cliente.Nuevo"
				Else
					Return "Factura Cliente." & DirectCast(DataContext, facturas).idFactura.ToString
				End If
			End If

		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro() As String
		Get
			Return "Factura Cliente"
		End Get
	End Property

	''' <summary>
	''' Both ids are only stored here. The corrective form is opened with its id and no copy id.
	''' </summary>
	Public Sub New(Optional ByVal idFactura As Integer? = Nothing, Optional ByVal idFacturaCopia As Integer? = Nothing)

		' Llamada necesaria para el diseñador.
		InitializeComponent()
		_idFactura = idFactura
		_idFacturaCopia = idFacturaCopia



		' Agregue cualquier inicialización después de la llamada a InitializeComponent().

	End Sub

	''' <summary>
	''' Uses the same three cases as idRegistroAplicacionActual: idLog set, modifying, or new.
	''' </summary>
	Public Overrides Sub EstableceTitulo()
		If idLog.HasValue Then
			Dim Factura As facturas = DirectCast(DataContext, facturas)
			docpanel.Caption = "R.C. Factura de Cliente " & Factura.NumeroFactura
			Me.docpanel.Tag = "R.C. Factura Emitida." & Factura.NumeroFactura
		Else
			If Estado = renveVik.EstadosAplicacion.ESTADO_MODIFICAR Then
				Dim Factura As facturas = DirectCast(DataContext, facturas)
				docpanel.Caption = "Factura de Cliente " & Factura.NumeroFactura
				Me.docpanel.Tag = "Factura Emitida." & Factura.NumeroFactura

			Else

				docpanel.Caption = "Factura de Cliente Nueva"
				Me.docpanel.Tag = "FacturaEmitida.Nuevo"
			End If

		End If

	End Sub

	Public Overrides Function ObtienePermisos() As renveVik.Permisos
		Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
	End Function

	''' <summary>
	''' The field name comes from the sender's parent. Its earlier error is removed first, so a
	''' value that passes clears it. Any exception becomes a critical ErrorValidacion and marks the
	''' value invalid.
	''' </summary>
	Private Sub ap_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
		Dim propts As PropiedadesTS = sender.parent.propiedadests
		Try
			If Not propts Is Nothing Then
				Me.ErroresValidacion.EliminaError("validando-" & propts.NombreCampo)
				Select Case propts.NombreCampo.ToLower
					' A simplified series prefills "Serie/" and passes False to
					' EstableceSoloLectura for liNumeroFactura. Any other type clears the number
					' and passes True.
					Case "idseriefactura_nulable"
						Dim idnew As Integer = e.Value
						Dim fs As bdFactu.db.seriesfacturas = bd.seriesfacturas.First(Function(x) x.idSerieFactura = idnew)
						Select Case fs.Tipo
							Case seriesfacturas.TipoSerieFacturaEnum.FacturaSimplificada
								ra.NumeroFactura = $"{fs.Serie}/"

							Case Else
								'Reseteamos la serie de factura para obligarnos a elegir correcto
								ra.NumeroFactura = Nothing

						End Select
						Dim lic As New List(Of tsLayoutItem)({liNumeroFactura})
						Select Case fs.Tipo
							Case seriesfacturas.TipoSerieFacturaEnum.FacturaSimplificada
								EstableceSoloLectura(lic, False)
							Case Else
								EstableceSoloLectura(lic, True)
						End Select
					' The client's name, identity document and address fields are copied from
					' entidades.
					Case "idcliente_nulable"
						Dim idnew As Integer = e.Value
						Dim enti As bdFactu.db.entidades = bd.entidades.First(Function(x) x.idEntidad = idnew)
						ra.RazonSocial = enti.RazonSocial
						ra.DocumentoIdentidad = enti.DocumentoIdentidad
						ra.Direccion = enti.Direccion
						ra.CodigoMunicipio = enti.CodigoMunicipio
						ra.CodigoPostal = enti.CodigoPostal
						ra.DocumentoIdentidad = enti.DocumentoIdentidad
						ra.CodigoMunicipioNavigation = enti.CodigoMunicipioNavigation
					' Example: with series A and 5 digits, input "42" or "A/42" becomes "A/00042".
					' The changed value is returned through ValorOriginalCambiado. Input "123456"
					' throws, so the value is marked invalid.
					Case "numerofactura"
						Dim fs As seriesfacturas = bd.seriesfacturas.First(Function(x) x.idSerieFactura = ra.idSerieFactura)
						Select Case fs.Tipo
							Case seriesfacturas.TipoSerieFacturaEnum.FacturaSimplificada

								Dim numf As String = e.Value
								Dim numnew As String = $"{fs.Serie}/"
								Dim numinsertado As String = numf

								If numinsertado.StartsWith($"{fs.Serie}/") Then
									' A count of 2 keeps any further slashes in the second part.
									Dim arr As String() = numf.Split("/", 2)
									numinsertado = arr(1).Trim
								End If
								If numinsertado.Length > fs.NumeroDigitos Then Throw New Exception("La numeración de la factura excede los dígitos permitidos")
								numinsertado = numinsertado.PadLeft(fs.NumeroDigitos, "0"c)
								numnew &= numinsertado

								If numnew <> numf Then
									ValorOriginalCambiado = numnew
									ra.NumeroFactura = numnew
								End If

							Case Else
								'No es necesario validar nada

						End Select

					Case Else

				End Select
			End If
		Catch ex As Exception
			ev = New ErrorValidacion("validando-" & If(propts Is Nothing, "", propts.NombreCampo), sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
			e.IsValid = False
		End Try

	End Sub

	''' <summary>
	''' After saving, the id is kept, the receipts and the "FACTURAS" logs for this invoice are
	''' rebound, and the form refreshes only when Refrescar is set.
	''' </summary>
	Private Sub ap_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
		_idFactura = ra.idFactura
		gcRecibos.ItemsSource = ra.movimientoscaja
		gcLogs.ItemsSource = bd.logs.Where(Function(x) x.id = ra.idFactura AndAlso x.Aplicacion = "FACTURAS").ToList
		If Me.Refrescar Then Me.RefrescaUC(False, False)
	End Sub


End Class
