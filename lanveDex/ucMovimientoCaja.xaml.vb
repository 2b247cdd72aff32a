' Shows one cash-box movement for viewing or entry, or a past snapshot of it rebuilt from the
' change log. EstableceDCPrincipal chooses the mode from idLog and _idMovimiento and fills ra,
' which is also the DataContext. The save, state-change, print and attachment handlers then all
' work on that same ra and the context bd. AntesGuardar validates before saving. DespuesGuardar
' stores the new id so later reloads find the saved record. Log rows in gcLogs open further
' instances of this control in snapshot mode.
Imports Microsoft.EntityFrameworkCore
Imports bdFactu
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports renveVik
Imports renveVik.Extensiones
Imports zalveVik
Imports rennoNo8.Extensiones
Imports System.IO
Imports System.Windows
Imports System.Windows.Markup
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Printing

Public Class ucMovimientoCaja
	Inherits quataLio

	''' <summary>
	''' Assigned only in ObtieneBD; every query in this control relies on that context.
	''' </summary>
	Dim bd As tscFactu
	''' <summary>
	''' Stays Nothing for a new movement and gets the saved id in DespuesGuardar.
	''' </summary>
	Friend _idMovimiento As Integer?
	''' <summary>
	''' When set, the control shows a log snapshot instead of a live row, and everything is
	''' read-only.
	''' </summary>
	Friend idLog As Integer?

	''' <summary>
	''' The movement being edited or shown; the handlers below read and change this instance.
	''' </summary>
	Private ra As movimientoscaja

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

		If idLog IsNot Nothing Then
			Try
				Dim Log = bd.Logs.First(Function(x) x.idLog = idLog)
				' The snapshot is rebuilt from the serialized log text, and its linked user and
				' invoices are then looked up again by their stored ids.
				ra = RenveVik.Utilidades.DeserializarSinErrores(Log.Log, GetType(movimientoscaja))

				If ra.idUsuario IsNot Nothing Then ra.idUsuarioNavigation = bd.usuarios.FirstOrDefault(Function(x) x.idUsuario = ra.idUsuario)
				If ra.idFactura IsNot Nothing Then ra.idFacturaNavigation = bd.facturas.FirstOrDefault(Function(x) x.idFactura = ra.idFactura)
				If ra.idFacturaRecibida IsNot Nothing Then ra.idFacturaRecibidaNavigation = bd.facturasrecibidas.FirstOrDefault(Function(x) x.idFactura = ra.idFacturaRecibida)

				' An attachment saved with the change is found as a FICHEROS log entry whose
				' idRelacionado points at this log.
				Dim LogFichero = bd.Logs.FirstOrDefault(Function(x) x.idRelacionado = idLog And x.Aplicacion = "FICHEROS")
				If LogFichero IsNot Nothing Then
					Dim Fichero As ficheros = RenveVik.Utilidades.DeserializarSinErrores(LogFichero.Log, GetType(ficheros))
					ra.idFicheroNavigation = Fichero
				End If

				EstableceDCPrincipal = EstadosAplicacion.SoloLectura

			Catch ex As Exception
				' Wraps any failure with the log id; idLog.Value is set here because this branch
				' runs only when idLog is not Nothing.
				Throw New Exception("No ha sido posible mostrar el registro del cambio (id " & idLog.Value.ToString & ").", ex)
			End Try
		Else
			If _idMovimiento IsNot Nothing Then
				ra = bd.movimientoscaja.FirstOrDefault(Function(x) x.idMovimiento = _idMovimiento)
			End If

			' An existing record is shown read-only only if an id was given, the row was found,
			' and neither a new state nor FuerzaNuevo asks for a blank one; otherwise it falls
			' through to a new movement.
			If Estado <> EstadosAplicacion.Nuevo AndAlso (_idMovimiento IsNot Nothing) AndAlso (FuerzaNuevo = False) AndAlso ra IsNot Nothing Then
				Select Case CType(ra.Tipo, TipoMovimientoEnum)
					Case TipoMovimientoEnum.Recibo
						' Receipts and closings each offer one template with id 0, preselected;
						' ap_ImprimirPlantilla ignores that id and chooses what to print by Tipo.
						Dim lp = New List(Of Plantilla) From {
						  New Plantilla() With {.idPlantilla = 0, .Descripcion = "RECIBO"}
									 }
						ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = lp
						ContenedorAplicacion.bePlantilla.EditValue = lp.First.idPlantilla

					Case TipoMovimientoEnum.CierreCaja
						Dim lp = New List(Of Plantilla) From {
						  New Plantilla() With {.idPlantilla = 0, .Descripcion = "IMPRIMIR CIERRE CAJA"}
									 }
						ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = lp
						ContenedorAplicacion.bePlantilla.EditValue = lp.First.idPlantilla

					Case Else
						ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = Nothing
				End Select
				EstableceDCPrincipal = EstadosAplicacion.SoloLectura

			Else
				' New movements default to Descapitalizacion, the current user and the database
				' server's time for both dates.
				ra = New movimientoscaja
				ra.Tipo = TipoMovimientoEnum.Descapitalizacion
				DataContext = ra

				_idMovimiento = Nothing

				ra.idUsuarioNavigation = bd.usuarios.First(Function(x) x.idUsuario = bdFactu.db.Utilidades.idUsuario)
				ra.FechaCreacion = bd.AhoraMySql
				ra.Fecha = ra.FechaCreacion

				' The box is preset only when the company has exactly one box without FechaBaja.
				' With two active boxes, for example, idCaja is left for the user to choose.
				If bd.cajas.Count(Function(x) x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa And x.FechaBaja.HasValue = False) = 1 Then
					ra.idCaja = bd.cajas.First(Function(x) x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa And x.FechaBaja.HasValue = False).idCaja
				End If

				EstableceDCPrincipal = EstadosAplicacion.Nuevo
			End If
		End If

		' Loads this movement's change history; DespuesGuardar reloads it after each save.
		gcLogs.ItemsSource = bd.Logs.Where(Function(x) x.id = ra.idMovimiento And x.Aplicacion = "MOVIMIENTOSCAJA").ToList

		DataContext = ra
	End Function

	Public Overrides Function ObtieneBD() As ItsContexto
		bd = tscFactu.NuevoContexto("", True, False, True, "MOVIMIENTOSCAJA")
		Return bd
	End Function

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "movimientoscaja"
		End Get
	End Property

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			If idLog IsNot Nothing Then
				Return "MovimientosCaja R.C.:" & idLog.ToString
			Else
				' Reads the id from DataContext, so EstableceDCPrincipal must have run first.
				Return If(Estado = EstadosAplicacion.Nuevo, "MovimientosCaja.Nuevo", "MovimientosCaja." & CType(DataContext, movimientoscaja).idMovimiento.ToString)
			End If
		End Get
	End Property
	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Movimiento Caja"
		End Get
	End Property

	Public Sub New(Optional idMovimiento? As Integer = Nothing)
		' Llamada necesaria para el diseñador..
		InitializeComponent()

		' Agregue cualquier inicialización después de la llamada a InitializeComponent().
		_idMovimiento = idMovimiento
	End Sub

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
		cbTipo.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(TipoMovimientoEnum))
		' And binds tighter than Or, so the list holds the company's active boxes plus the
		' movement's own box, even if that box has since been closed.
		cbCaja.ItemsSource = bd.cajas.Where(Function(x) (x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa And (x.FechaBaja.HasValue = False) Or x.idCaja = ra.idCaja)).OrderBy(Function(x) x.Descripcion).ToList
	End Sub

	Public Overrides Sub EstableceTitulo()
		If idLog IsNot Nothing Then
			Dim r = CType(DataContext, movimientoscaja)
			docpanel.Caption = "R.C. Movimiento Caja " & r.idMovimiento.ToString
			docpanel.Tag = "R.C. Movimiento Caja." & r.idMovimiento.ToString
		Else
			If Estado = EstadosAplicacion.SoloLectura Then
				Dim r = CType(DataContext, movimientoscaja)
				docpanel.Caption = "Movimiento Caja " & r.idMovimiento.ToString
				docpanel.Tag = "MovimientoCaja." & r.idMovimiento.ToString
			Else
				docpanel.Caption = "Movimiento Caja Nuevo"
				docpanel.Tag = "MovimientoCaja.Nuevo"
			End If
		End If
	End Sub

	Public Overrides Function ObtienePermisos() As Permisos
		ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
		' Deletion is switched off whatever the user's rights.
		ObtienePermisos.Eliminar = False
	End Function

	Public Overrides Sub Cargado()
		Tipo_ucControlBusqueda = GetType(ucCajas)
	End Sub

	Private Sub HlMovimientoCierre_Click(sender As Object, e As RoutedEventArgs)
		' Opens the linked closing movement in a new instance of this control.
		FuncionesDinamicas.AbrirAP(New ucMovimientoCaja(ra.idMovimientoCierre), OtrosParametros)
	End Sub

	Private Sub HlAlbaranEntrega_Click(sender As Object, e As RoutedEventArgs)

	End Sub

	Private Sub HlFacturaRecibida_Click(sender As Object, e As RoutedEventArgs)
		FuncionesDinamicas.AbrirAP(New ucFacturaRecibida(ra.idFacturaRecibida), OtrosParametros)
	End Sub

	Private Sub HlFacturaEmitida_Click(sender As Object, e As RoutedEventArgs)
		FuncionesDinamicas.AbrirAP(New ucFacturaEmitida(ra.idFactura), OtrosParametros)
	End Sub

	Private Sub ucMovimientoCaja_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
		Dim Errores As New Hashtable

		' Observations are required only when creating; a zero amount is refused in every state.
		' The error codes are keys in the Hashtable handed back through MensajesError.
		If ra.Observaciones.NothingAVacio = "" And Estado = EstadosAplicacion.Nuevo Then Errores.Add("ALMACENAR-OBSERVACIONES_OBLIGATORIAS", "Las observaciones son obligatorias en caso de Movimientos Nuevos")
		If ra.Importe = 0 Then Errores.Add("ALMACENAR-IMPORTE_DISTINTO_0", "El importe no puede ser 0")

		If Errores.Count > 0 Then
			MensajesError = Errores
			Cancelar = True
		End If
	End Sub

	Private Sub ap_EstadoCambiado(EstadoAnterior As EstadosAplicacion, EstadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado
		Select Case EstadoNuevo
			Case EstadosAplicacion.SoloLectura
				' A movement that is supervised, linked to a closing, or is itself a closing stays
				' editable only for users who may modify AP.SUPERADMINISTRATIVOS.
				If ObtienePermisos.Modificar Then
					If ra.FechaSupervision Is Nothing And ra.idMovimientoCierre Is Nothing And ra.Tipo <> TipoMovimientoEnum.CierreCaja Then Exit Select
					Dim Permisos = Comun.ObtienePermisos(bd, "AP.SUPERADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
					If Permisos.Modificar = False Then EstableceSoloLectura(False)
				End If
		End Select

		' Log snapshots are always forced read-only, after the state checks above.
		If idLog IsNot Nothing Then
			EstableceSoloLectura(False)
		End If
	End Sub

	Private Sub ucMovimientoCaja_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
		gcLogs.ItemsSource = bd.Logs.Where(Function(x) x.id = ra.idMovimiento And x.Aplicacion = "MOVIMIENTOSCAJA").ToList
		' Without this, a reload would find _idMovimiento still Nothing and open a blank new
		' movement instead of the saved one.
		_idMovimiento = ra.idMovimiento
	End Sub

	Private Sub ucMovimientoCaja_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
		Select Case Celda.Column.FieldName.ToLower
			Case "idlog"
				Dim r = CType(gcLogs.CurrentItem, Logs)
				Dim idLog As Integer = r.idLog

				' A new instance with idLog set takes the snapshot branch of EstableceDCPrincipal.
				Dim ap = New ucMovimientoCaja(Nothing) With {
					.idLog = r.idLog
				}

				FuncionesDinamicas.AbrirAP(ap, OtrosParametros)
		End Select
	End Sub

	''' <summary>
	''' Prints the two templates EstableceDCPrincipal offers: the closing report of a closing, the
	''' RECIBO template of a receipt.
	''' </summary>
	Private Sub ap_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer, Previsualizar As Boolean) Handles Me.ImprimirPlantilla
		' Both reports take a list, so the single movement is wrapped in one.
		Dim l As New List(Of movimientoscaja) From {ra}
		If ra.Tipo = TipoMovimientoEnum.CierreCaja Then
			Informes.ImprimeInforme(New xrCierreCaja, False, 1, bd.AhoraMySql, l)
		Else
			' Takes the file bytes of the template coded RECIBO without tracking; if no such
			' template exists, nothing is printed.
			Dim p = bd.plantillas.AsNoTracking.Where(Function(x) x.Codigo = "RECIBO").Select(Function(x) x.idFicheroNavigation.Fichero).FirstOrDefault
			If p IsNot Nothing Then Informes.ImprimirPlantilla(bd, p, l, False, 1)
		End If
	End Sub

	Private Sub hlConciliacion_Click(sender As Object, e As RoutedEventArgs)
		FuncionesDinamicas.AbrirAP(New ucConciliacionBancaria(ra.idConciliacion), OtrosParametros)
	End Sub

	Private Sub BeDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs)

		Try
			Dim diag = New Microsoft.Win32.OpenFileDialog
			If diag.ShowDialog Then
				' Reuses the existing file entity if there is one, overwriting its name and bytes,
				' and creates one otherwise.
				If ra.idFicheroNavigation Is Nothing Then ra.idFicheroNavigation = New ficheros
				ra.idFicheroNavigation.NombreFichero = Path.GetFileName(diag.FileName)
				ra.idFicheroNavigation.Fichero = File.ReadAllBytes(diag.FileName)
				' First throws if the TIPFIC.MC enumeration is missing; the Catch below then
				' reports it.
				ra.idFicheroNavigation.idTipo = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.MC").idEnumeracion
				ra.FicheroAdjuntoTMP = ra.idFicheroNavigation.NombreFichero
			End If
		Catch ex As Exception
			FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try

	End Sub

	Private Sub BiEliminar_Click(sender As Object, e As RoutedEventArgs)
		Try
			If ra.idFicheroNavigation Is Nothing OrElse ra.idFicheroNavigation.Fichero Is Nothing Then
				DXMessageBox.Show("La factura actual no tiene ningún documento adjunto.", "Atención")
			Else

				Try
					' A failed Remove is ignored; the link and the shown file name are cleared
					' either way.
					bd.ficheros.Remove(ra.idFicheroNavigation)
				Catch ex As Exception

				End Try
				ra.idFicheroNavigation = Nothing
				ra.FicheroAdjuntoTMP = ""
			End If
		Catch ex As Exception
			FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try

	End Sub

	Private Sub BiVer_Click(sender As Object, e As RoutedEventArgs)
		Try
			If ra.idFicheroNavigation Is Nothing OrElse ra.idFicheroNavigation.Fichero Is Nothing Then
				DXMessageBox.Show("La factura actual no tiene ningún documento adjunto.", "Atención")
			Else
				' The bytes are written under their stored file name in a random directory and
				' opened with the system's handler for that file type.
				Dim strFile As String = renveVik.Utilidades.ObtieneDirectorioAleatorio("lanveDex") & ra.idFicheroNavigation.NombreFichero
				File.WriteAllBytes(strFile, ra.idFicheroNavigation.Fichero)
				renveVik.Sistema.EjecutaFichero(strFile)
			End If
		Catch ex As Exception
			FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub
End Class
