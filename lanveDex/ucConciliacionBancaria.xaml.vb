' Reconciles a company's cash-book movements against imported bank statement lines over a date
' range. EstableceDCPrincipal fills the box combo, then creates or loads the reconciliation and
' binds it as DataContext. ObtieneExtractosYApuntes then fills both grids with rows whose box
' shares the chosen IBAN. Editing year, month or box reloads the grids, and the automatic action
' ticks matching rows as Conciliado in memory and refreshes the two totals stored on the
' reconciliation, which AntesGuardar compares before saving. bd is only assigned in ObtieneBD, so
' that call has to happen before any query here.
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports System.Windows.Data
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Editors
Imports renveVik
Imports DevExpress.Xpf.Core
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports zalveVik
Imports DevExpress.Spreadsheet
Imports Microsoft.EntityFrameworkCore

Public Class ucConciliacionBancaria
    Inherits quataLio
    ''' <summary>
    ''' Context behind every query and entity edit in this class; assigned only by ObtieneBD.
    ''' </summary>
    Private bd As bdFactu.tscFactu

    ''' <summary>
    ''' Nothing means a new reconciliation. It is set by the constructor, cleared when a new record
    ''' is built, and set to the saved id by DespuesGuardar.
    ''' </summary>
    Friend _idConciliacion As Integer? 'Es un número cuyo registro debemos obtener
    ''' <summary>
    ''' Returns Nuevo when it builds a fresh record and Modificacion when it loads the stored one,
    ''' and in both cases binds the record and loads its grids.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        'Hay que rellenar DC con un objeto que contenga la primera y última fecha de la conciliación
        Dim cajas As List(Of bdFactu.db.cajas) = (From x As bdFactu.db.cajas In bd.cajas
                                                  Where x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa _
                                                      AndAlso x.FechaBaja Is Nothing _
                                                      AndAlso x.IBAN IsNot Nothing
                                                  Order By x.Descripcion).ToList

        ' Only active boxes of the current company that have an IBAN are offered, sorted by
        ' description, and the same list supplies the default box below.
        Me.cbCaja.ItemsSource = cajas

        Dim resultado As EstadosAplicacion
        Dim concilia As bdFactu.db.conciliacionesbancarias
        ' A new record is built when the state is Nuevo, when no id is known, or when FuerzaNuevo
        ' is set. Otherwise the stored record with that id is loaded, and First throws if it no
        ' longer exists.
        If Not (Me.Estado <> EstadosAplicacion.Nuevo AndAlso Me._idConciliacion IsNot Nothing) OrElse FuerzaNuevo Then
            concilia = New bdFactu.db.conciliacionesbancarias
            Me.DataContext = concilia
            concilia.FechaConciliacion = Now
            Dim tipo As Integer = bdFactu.db.cajas.TipoCajaEnum.BANCO
            ' This requires at least one active cash box with an IBAN and Tipo BANCO. First throws if
            ' there is none, and the box is taken in description order.
            concilia.idCaja = (From x As bdFactu.db.cajas In cajas
                               Where x.IBAN IsNot Nothing AndAlso x.Tipo = tipo).First().idCaja
            ' The current user is attached through the navigation property, so First throws if
            ' that user id has no row.
            concilia.idUsuarioNavigation = (From x As bdFactu.db.usuarios In bd.usuarios
                                            Where x.idUsuario = bdFactu.db.Utilidades.idUsuario).First
            ' A forced new record must not keep the id of the record shown before; DespuesGuardar
            ' sets the saved id later.
            _idConciliacion = Nothing
            resultado = EstadosAplicacion.Nuevo
        Else
            concilia = (From x As bdFactu.db.conciliacionesbancarias In bd.conciliacionesbancarias
                        Where x.idConciliacion = Me._idConciliacion.Value).First
            resultado = EstadosAplicacion.Modificacion
        End If
        ' Binds the record for both branches before the grids are loaded, so later handlers that
        ' read DataContext see this same record.
        Me.DataContext = concilia

        ' While FechaInicio still holds the default date, ObtieneExtractosYApuntes skips its
        ' queries and the grids keep their current source.
        ObtieneExtractosYApuntes(concilia)
        Return resultado
    End Function
    ''' <summary>
    ''' Creates the context for this form and keeps it in bd for all later queries.
    ''' </summary>
    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        bd = bdFactu.tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "conciliacionesbancarias"
        End Get
    End Property
    ''' <summary>
    ''' Key of the open record, for example "ConciliacionBancaria.15" for record 15, or a fixed
    ''' ".Nuevo" key while the state is Nuevo.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then
                Return $"ConciliacionBancaria.Nuevo"
            Else
                Return $"ConciliacionBancaria.{CType(Me.DataContext, bdFactu.db.conciliacionesbancarias).idConciliacion.ToString}"
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Conciliación Bancaria"
        End Get
    End Property
    ''' <summary>
    ''' Passing an id opens that reconciliation; Enlazar uses this to open the reconciliation a grid
    ''' row belongs to.
    ''' </summary>
    Public Sub New(Optional ByVal idConciliacion As Integer? = Nothing)
        Me.InitializeComponent()
        Me._idConciliacion = idConciliacion
    End Sub

    ''' <summary>
    ''' Offers a single action, id 1, which EjecutarAccion maps to ConciliacionAutomatica; the list
    ''' is never empty, so that action is always preselected.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim lista = New List(Of Accion)

        lista.Add(New Accion With {.idAccion = 1, .Descripcion = "CONCILIACIÓN AUTOMÁTICA"})

        Me.ContenedorAplicacion.cbAcciones.ItemsSource = lista

        If lista.Count > 0 Then Me.ContenedorAplicacion.beAcciones.EditValue = lista.First.idAccion
    End Sub
    ''' <summary>
    ''' Any state other than Modificacion is titled as a new reconciliation.
    ''' </summary>
    Public Overrides Sub EstableceTitulo()
        'Estudio titulo
        If Estado = EstadosAplicacion.Modificacion Then
            Dim ra = CType(Me.DataContext, bdFactu.db.conciliacionesbancarias)
            Me.docpanel.Caption = $"Conciliación Bancaria {ra.idConciliacion.ToString}"
            Me.docpanel.Tag = $"Conciliacion Bancaria.{ra.idConciliacion.ToString}"
        Else
            Me.docpanel.Caption = "Conciliación Bancaria Nueva"
            Me.docpanel.Tag = "Conciliacion Bancaria.Nueva"
        End If
    End Sub
    ''' <summary>
    ''' Access depends on the AP.SUPERADMINISTRATIVOS permission of the current user.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.SUPERADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
    End Function
    Public Overrides Sub Cargado()
        Me.Tipo_ucControlBusqueda = GetType(ucExtractosBancarios)

        Me.cbMes.ItemsSource = renveVik.Utilidades.Meses()
    End Sub
    ''' <summary>
    ''' Both lists are matched by the IBAN of the chosen box, not by box id, so movements of every
    ''' box that shares that IBAN appear. Both ranges end one day after FechaFin with an exclusive
    ''' bound: for 1 to 31 March, rows from 1 March up to, but not including, 1 April are loaded.
    ''' </summary>
    Private Sub ObtieneExtractosYApuntes(ra As bdFactu.db.conciliacionesbancarias)
        'Los extractos son los apuntes bancarios de la caja seleccionada en el primer combox y dentro de las fechas desde al hasta de la conciliación
        'Los apuntes son los movimientos de caja desde y hasta de la conciliación
        Try
            ' Nothing here is the default Date, so a record without a start date loads no lists.
            If ra.FechaInicio <> Nothing Then
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(owner:=Nothing)
                DXSplashScreen.SetState("Obteniendo Extractos Bancarios y Movimientos de caja, por favor espere ...")

                ' First throws if the box id has no row, and the Catch below reports it.
                Dim IbanCaja = (From x As bdFactu.db.cajas In Me.bd.cajas
                            Where x.idCaja = ra.idCaja).First.IBAN
                Dim fechainicio = ra.FechaInicio
                ' Adding one day and filtering with < keeps movements on the end date even when
                ' they carry a time of day.
                Dim fechafin = ra.FechaFin.AddDays(1)

                ' Cash dates are compared against midnight bounds, while bank lines use the raw
                ' start date and end date plus one day.
                Dim fechainicio2 = New Date(fechainicio.Year, fechainicio.Month, fechainicio.Day)
                Dim fechafin2 = New Date(fechafin.Year, fechafin.Month, fechafin.Day)
                ' Cash closings and regularisations are left out. The conciliation, issued-invoice
                ' and received-invoice navigations are included so the grid columns can show them.
                Dim apuntes = (From x As bdFactu.db.movimientoscaja In bd.movimientoscaja.Include(Function(x) x.idConciliacionNavigation).
                                                                                          Include(Function(x) x.idFacturaNavigation).
                                                                                          Include(Function(x) x.idFacturaRecibidaNavigation)
                               Where x.Fecha >= fechainicio2 _
                               AndAlso x.Fecha < fechafin2 _
                               AndAlso x.Tipo <> TipoMovimientoEnum.CIERRE_CAJA _
                               AndAlso x.Tipo <> TipoMovimientoEnum.REGULARIZACION_CAJA _
                               AndAlso x.idCajaNavigation.IBAN = IbanCaja).ToList
                ' Bank lines reach the IBAN through their statement's box, and only their
                ' conciliation navigation is included.
                Dim extractos = (From x As bdFactu.db.movimientosbancarios In bd.movimientosbancarios.Include(Function(x) x.idConciliacionNavigation)
                                 Where x.idExtractoBancarioNavigation.idCajaNavigation.IBAN = IbanCaja _
                                     AndAlso x.FechaOperacion >= fechainicio _
                                     AndAlso x.FechaOperacion < fechafin
                                 ).ToList

                'Asociamos los apuntes y extractos bancarios con la conciliacion que estamos tratando para que sepan sus importes en apuntes o extractos
                'Necesitamos hacer esto porque no sabría cual es la conciliación de la que son apunte o extracto
                For Each x In apuntes
                    x.ConciliacionActual_TMP = ra
                Next
                For Each x In extractos
                    x.ConciliacionActual_TMP = ra
                Next
                ' These List instances are what ConciliacionAutomatica and the total methods cast
                ' ItemsSource back to, so the sources must stay lists of these entity types.
                Me.gcApuntes.ItemsSource = apuntes
                Me.gcMovimientos.ItemsSource = extractos
            End If
        Catch ex As Exception
            ' The splash is closed before the error box appears; Finally closes it on the normal
            ' path as well.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
    ''' <summary>
    ''' A change to year, month or box reloads both grids, with field names compared in lower case.
    ''' sender is late-bound, so its parent must expose propiedadests.
    ''' </summary>
    Private Sub ucConciliacionBancaria_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles Me.CampoActualizado
        Dim prop As PropiedadesTS = sender.parent.propiedadests
        If prop IsNot Nothing Then
            Dim ap As bdFactu.db.conciliacionesbancarias = Me.DataContext
            Select Case prop.NombreCampo.ToLower
                Case "anno", "mes", "idcaja"
                    ObtieneExtractosYApuntes(ap)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Works only on the lists already in the grids and only sets Conciliado; nothing is saved
    ''' here. If the pending totals of the period agree to two decimals, every pending row is
    ''' ticked. Otherwise three pairing passes run: per day, then over the whole period, then
    ''' several cash entries of one amount against one bank line.
    ''' </summary>
    Private Sub ConciliacionAutomatica()
        'Agrupamos los apuntes y movimientos
        Try
            ' Both sources stay Nothing until ObtieneExtractosYApuntes has run with a start date.
            If Me.gcApuntes.ItemsSource IsNot Nothing AndAlso Me.gcMovimientos.ItemsSource IsNot Nothing Then
                Dim ra = CType(Me.DataContext, bdFactu.db.conciliacionesbancarias)

                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(owner:=Nothing)
                DXSplashScreen.SetState("Conciliando automáticamente extractos bancarios y movimientos de caja, por favor espere ...")

                Dim apuntes As List(Of bdFactu.db.movimientoscaja) = Me.gcApuntes.ItemsSource
                Dim movimientos As List(Of bdFactu.db.movimientosbancarios) = Me.gcMovimientos.ItemsSource
                ' The date bounds mirror the ones used when the lists were loaded: midnight for
                ' cash entries, the raw start date for bank lines.
                Dim fechainicio2 = New Date(ra.FechaInicio.Year, ra.FechaInicio.Month, ra.FechaInicio.Day)
                Dim fechafin2 = New Date(ra.FechaFin.Year, ra.FechaFin.Month, ra.FechaFin.Day).AddDays(1)
                Dim fechafin = ra.FechaFin.AddDays(1)

                'Conciliación 100% por totales
                'Comprobamos, primeramente, si los totales de apuntes y movimientos coinciden. 
                'En todo caso, la conciliación no tiene que se 100%, sino que tiene que ser exacta
                Dim apuntes2 = (From x As bdFactu.db.movimientoscaja In apuntes
                                Where x.Conciliado = False _
                                    AndAlso x.Fecha >= fechainicio2 _
                                    AndAlso x.Fecha < fechafin2).ToList
                Dim movimientos2 = (From x As bdFactu.db.movimientosbancarios In movimientos
                                    Where x.Conciliado = False _
                                        AndAlso x.FechaOperacion >= ra.FechaInicio _
                                        AndAlso x.FechaOperacion < fechafin).ToList

                ' Both sides are rounded half away from zero to two decimals before comparing. An
                ' empty list sums to zero, so when nothing is pending on either side everything
                ' counts as matched.
                If Math.Round(((From x In apuntes2 Select x.Importe).Sum), 2, MidpointRounding.AwayFromZero) = Math.Round(((From x In movimientos2 Select x.Importe).Sum), 2, MidpointRounding.AwayFromZero) Then
                    'Conciliamos todos los apuntes
                    For Each x In movimientos2
                        x.Conciliado = True
                    Next
                    For Each x In apuntes2
                        x.Conciliado = True
                    Next
                    ' Refreshing the totals lets AntesGuardar compare the sums of the newly ticked
                    ' rows.
                    CalculaTotalesApuntes()
                    CalculaTotalesMovimientos()
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    DXMessageBox.Show("Se han conciliado todos los movimientos del mes de apuntes y movimientos bancarios", "Conciliación Automática")
                Else
                    'Se para día a día
                    Dim dia = ra.FechaInicio
                    ' cont adds only the cash entries of each matched group, so the final message
                    ' counts cash entries, not bank lines.
                    Dim cont As Integer = 0
                    ' Visits each day from FechaInicio up to the day before FechaFin. For 1 to 31
                    ' March, days 1 to 30 are paired here, and rows of 31 March can only be paired
                    ' by the passes that follow.
                    While dia <> ra.FechaFin
                        Dim fechainicial = New Date(dia.Year, dia.Month, dia.Day)
                        ' Only rows still pending are taken, so rows ticked on an earlier day or
                        ' by another group are never paired twice.
                        Dim apuntesdia = (From x As bdFactu.db.movimientoscaja In apuntes
                                          Where x.Conciliado = False AndAlso x.Fecha = fechainicial).ToList
                        Dim movimientosdia = (From x As bdFactu.db.movimientosbancarios In movimientos
                                              Where x.Conciliado = False AndAlso x.FechaOperacion = dia).ToList

                        'Agrupamos los apuntes y movimientos por importe. Calculamos todas las combinaciones posibles agrupando por importe
                        Dim apuntesdiaporimporte = apuntesdia.GroupBy(Function(x) x.Importe)
                        Dim movimientosdiaporimporte = movimientosdia.GroupBy(Function(x) x.Importe)

                        'Tenemos ya los apuntes y movimientos agrupados por importe. Vamos a proceder a su emparejamiento perfecto.
                        For Each clave In apuntesdiaporimporte
                            ' A cash group pairs with a bank group of the same size and the same
                            ' sum, which, since both are keyed by amount, means the same amount.
                            ' Two cash entries of 50 and two bank lines of 50 on one day are all
                            ' ticked, but two against three are left pending.
                            Dim pareja = movimientosdiaporimporte.FirstOrDefault(Function(x) x.Count = clave.Count AndAlso x.Sum(Function(y) y.Importe) = clave.Sum(Function(z) z.Importe))
                            If pareja IsNot Nothing Then
                                cont += clave.Count
                                For Each z In pareja
                                    z.Conciliado = True
                                Next
                                For Each z In clave
                                    z.Conciliado = True
                                Next
                            End If
                        Next

                        dia = dia.AddDays(1)
                    End While

                    '¡Pasamos al segundo tipo de aplicación!
                    'determinados movimientos de caja se han conciliado con dos o mas movimientos bancarios 
                    'Eso pasa, por ejemplo, cuando hay devoluciones. Un movimiento de pago bancario seguido de su devolución.
                    Dim apuntespendientes = (From x As movimientoscaja In apuntes
                                             Where x.Conciliado = False _
                                                 AndAlso x.Fecha >= fechainicio2 _
                                                 AndAlso x.Fecha < fechafin2).ToList
                    ' Pass two repeats the equal-amount, equal-count pairing over all pending rows
                    ' of the period, so a cash entry of 50 on the 3rd can pair with a bank line of
                    ' 50 on the 5th.
                    Dim movimientospendientes = (From x As movimientosbancarios In movimientos
                                                 Where x.Conciliado = False _
                                                     AndAlso x.FechaOperacion >= ra.FechaInicio _
                                                     AndAlso x.FechaOperacion < fechafin).ToList
                    'Agrupamos los apuntes y movimientos por importe. Calculamos todas las combinaciones posibles agrupando por importe
                    Dim apuntesdiaporimporte2 = (From x In apuntespendientes Where x.Conciliado = False).GroupBy(Function(x) x.Importe)
                    Dim movimientosdiaporimporte2 = (From x In movimientospendientes Where x.Conciliado = False).GroupBy(Function(x) x.Importe)

                    'Tenemos ya los apuntes y movimientos agrupados por importe. Vamos a proceder a su emparejamiento perfecto.
                    For Each clave In apuntesdiaporimporte2
                        ' Both sides are keyed by amount and a match needs equal sums and counts,
                        ' so each bank group can pair with at most one cash group.
                        Dim pareja = movimientosdiaporimporte2.FirstOrDefault(Function(x) x.Count = clave.Count AndAlso x.Sum(Function(y) y.Importe) = clave.Sum(Function(z) z.Importe))
                        If pareja IsNot Nothing Then
                            cont += clave.Count
                            For Each z In pareja
                                z.Conciliado = True
                            Next
                            For Each z In clave
                                z.Conciliado = True
                            Next
                        End If
                    Next

                    '¡Pasamos al tercer tipo de aplicación!
                    'determinados movimientos de caja se han conciliado con otros tantos movimientos bancarios 
                    'Eso pasa, por ejemplo en los pagos a proveedores por transferencia. Se considera que cuando haya vencimientos al proveedor de varios plazos pueden conciliarse a una sola vez.
                    Dim apuntespendientes2 = (From x As movimientoscaja In apuntespendientes Where x.Conciliado = False)
                    Dim movimientospendientes2 = (From x As movimientosbancarios In movimientospendientes Where x.Conciliado = False)
                    'Agrupamos los apuntes y movimientos por importe. Calculamos todas las combinaciones posibles agrupando por importe
                    Dim apuntesdiaporimporte3 = apuntespendientes2.GroupBy(Function(x) x.Importe)
                    ' These groupings are not materialised. Each time FirstOrDefault enumerates
                    ' the bank grouping it is rebuilt, so bank lines ticked by an earlier
                    ' iteration of this loop are no longer offered.
                    Dim movimientosdiaporimporte3 = movimientospendientes2.GroupBy(Function(x) x.Importe)

                    'Tenemos ya los apuntes y movimientos agrupados por importe. Vamos a proceder a su emparejamiento perfecto.
                    For Each clave In apuntesdiaporimporte3
                        ' Pairs a single pending bank line with several cash entries of one amount
                        ' that add up to it. For example, three cash entries of 100 are ticked
                        ' together with one bank line of 300. The opposite case, one cash entry
                        ' against several bank lines, is not tried here.
                        Dim pareja = movimientosdiaporimporte3.FirstOrDefault(Function(x) x.Count = 1 AndAlso clave.Count > 1 AndAlso x.Sum(Function(y) y.Importe) = clave.Sum(Function(z) z.Importe))
                        If pareja IsNot Nothing Then
                            cont += clave.Count
                            For Each z In pareja
                                z.Conciliado = True
                            Next
                            For Each z In clave
                                z.Conciliado = True
                            Next
                        End If
                    Next

                    ' Recomputes the stored totals from the flags set by the three passes.
                    CalculaTotalesApuntes()
                    CalculaTotalesMovimientos()
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    DXMessageBox.Show($"Se han conciliado {cont.ToString} apuntes y movimientos bancarios", "Conciliación Automática")
                End If
                ' Redraws the grids so they show the Conciliado flags that were set directly on
                ' the entities.
                Me.gcApuntes.RefreshData()
                Me.gcMovimientos.RefreshData()
            Else
                DXMessageBox.Show("No existen movimientos caja o bancarios que conciliar", "Atención")
            End If
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches the action id chosen in the container's action combo; only id 1 does anything.
    ''' </summary>
    Private Sub ucConciliacionBancaria_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                ConciliacionAutomatica()
        End Select
    End Sub
    ''' <summary>
    ''' Recomputes the cash total each time a cash row is validated.
    ''' </summary>
    Private Sub tvApuntes_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvApuntes.ValidateRow
        CalculaTotalesApuntes()
    End Sub
    ''' <summary>
    ''' Adds up Importe of the ticked cash rows into TotalMovimientosCaja; an empty list gives 0,
    ''' and a grid with no source makes the query throw.
    ''' </summary>
    Private Sub CalculaTotalesApuntes()
        Dim ra = CType(Me.DataContext, bdFactu.db.conciliacionesbancarias)
        Dim apuntes As List(Of bdFactu.db.movimientoscaja) = Me.gcApuntes.ItemsSource
        ra.TotalMovimientosCaja = (From x As bdFactu.db.movimientoscaja In apuntes Where x.Conciliado Select x.Importe).Sum()
    End Sub
    ''' <summary>
    ''' Same sum for the ticked bank lines, stored in TotalMovimientosBancarios.
    ''' </summary>
    Private Sub CalculaTotalesMovimientos()
        Dim ra = CType(Me.DataContext, bdFactu.db.conciliacionesbancarias)
        Dim movimientos As List(Of bdFactu.db.movimientosbancarios) = Me.gcMovimientos.ItemsSource
        ra.TotalMovimientosBancarios = (From x As bdFactu.db.movimientosbancarios In movimientos Where x.Conciliado Select x.Importe).Sum()
    End Sub

    ''' <summary>
    ''' CommitEditing writes the edited value into the entity first; otherwise the total would still
    ''' use the value from before this edit.
    ''' </summary>
    Private Sub tvApuntes_CellValueChanging(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvApuntes.CellValueChanging
        tvApuntes.CommitEditing()
        CalculaTotalesApuntes()
    End Sub

    ''' <summary>
    ''' As for the cash grid, the edit is committed before the bank total is recomputed.
    ''' </summary>
    Private Sub tvMovimientos_CellValueChanging(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvMovimientos.CellValueChanging
        tvMovimientos.CommitEditing()
        CalculaTotalesMovimientos()
    End Sub

    ''' <summary>
    ''' Clears any earlier error for the field, then checks only the year. A value outside 2019 to
    ''' 2100, or one that CInt cannot convert, raises an exception. The Catch turns it into a
    ''' critical ErrorValidacion keyed "validando-" plus the field name and marks the input invalid.
    ''' </summary>
    Private Sub ap_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As zalveVik.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        Dim prop As PropiedadesTS = sender.parent.propiedadests
        Try
            If prop IsNot Nothing Then
                Me.ErroresValidacion.EliminaError($"validando-{prop.NombreCampo}")
                Dim ap As bdFactu.db.conciliacionesbancarias = Me.DataContext
                Select Case prop.NombreCampo.ToLower
                    Case "anno"
                        If Not e.Value Is Nothing Then
                            Dim año As Integer = CInt(e.Value)
                            If año < 2019 OrElse año > 2100 Then
                                Throw New Exception("Valor del año incorrecto")
                            End If
                        End If
                    Case Else
                End Select
            End If
        Catch ex As Exception
            ev = New ErrorValidacion($"validando-{If(prop Is Nothing, "", prop.NombreCampo)}", sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try
    End Sub
    ''' <summary>
    ''' Blocks editing of the Conciliado cell for a bank line that has any ConciliadoEn text, and
    ''' leaves every other column editable.
    ''' </summary>
    Private Sub tvMovimientos_ShowingEditor(sender As Object, e As ShowingEditorEventArgs)
        'Si se trata de la casilla de conciliacion, no se puede modificar
        Dim mov As bdFactu.db.movimientosbancarios = Me.gcMovimientos.GetRow(e.RowHandle)
        Select Case e.Column.FieldName.ToLower
            Case "conciliado"
                If mov.ConciliadoEn <> "" Then
                    e.Cancel = True
                    e.Handled = True
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Any view not named tvApuntes is treated as the bank grid, and the focused row of that grid
    ''' decides which reconciliation opens.
    ''' </summary>
    Private Sub ucConciliacionBancaria_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Select Case Celda.View.Name.ToLower
            Case "tvapuntes"
                'Obtenemos la fila en la que está el foco
                Dim mov As bdFactu.db.movimientoscaja = Me.gcApuntes.CurrentItem
                ' A row linked to a reconciliation opens it in a new panel; any other row opens
                ' nothing.
                If mov IsNot Nothing AndAlso mov.idConciliacionNavigation IsNot Nothing Then
                    Dim idConciliacion As Integer = mov.idConciliacionNavigation.idConciliacion
                    ' Opens the linked reconciliation as another instance of this form and passes
                    ' on OtrosParametros.
                    FuncionesDinamicas.AbrirAP(New ucConciliacionBancaria(idConciliacion), Me.OtrosParametros)
                End If
            Case Else
                'Hemos pulsado el botón de editar en los extractos de movimientos
                Dim mov As bdFactu.db.movimientosbancarios = Me.gcMovimientos.CurrentItem
                ' As in the cash grid, only a bank line that belongs to a reconciliation opens it.
                If mov IsNot Nothing AndAlso mov.idConciliacionNavigation IsNot Nothing Then
                    Dim idConciliacion As Integer = mov.idConciliacionNavigation.idConciliacion
                    FuncionesDinamicas.AbrirAP(New ucConciliacionBancaria(idConciliacion), Me.OtrosParametros)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Unequal totals block the save only if the user answers No. The error is then keyed
    ''' "Almacenar-SUMA" and returned through MensajesError with Cancelar set. Totals are compared
    ''' after rounding to two decimals, so values that differ only beyond the second decimal pass.
    ''' </summary>
    Private Sub ucConciliacionBancaria_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim Conciliacion = CType(Me.DataContext, bdFactu.db.conciliacionesbancarias)
        Dim err As New Hashtable
        'Comprobamos si coincide la suma de movimientos bancarios y apuntes
        If Math.Round(Conciliacion.TotalMovimientosCaja, 2, MidpointRounding.AwayFromZero) <> Math.Round(Conciliacion.TotalMovimientosBancarios, 2, MidpointRounding.AwayFromZero) Then
            If DXMessageBox.Show("La suma de los movimientos de caja no coincide con la de los extractos bancarios. ¿Desea continuar?", "Atención", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.No Then
                err.Add("Almacenar-SUMA", "La suma de los movimientos de caja debe coincidir con la de los extractos bancarios")
            End If
        End If

        If err.Count > 0 Then
            MensajesError = err
            Cancelar = True
        End If
    End Sub
    ''' <summary>
    ''' After a delete, the panel showing this record is removed from the dock manager when both
    ''' exist.
    ''' </summary>
    Private Sub ucConciliacionBancaria_DespuesEliminar(sender As Object) Handles Me.DespuesEliminar
        If Me.docpanel IsNot Nothing AndAlso zalveVik.Comun.dm IsNot Nothing Then
            zalveVik.Comun.dm.DockController.RemovePanel(Me.docpanel)
        End If
    End Sub
    ''' <summary>
    ''' Keeping the saved id lets a later EstableceDCPrincipal call without FuerzaNuevo reload this
    ''' record, provided the state is no longer Nuevo.
    ''' </summary>
    Private Sub ucConciliacionBancaria_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim Conciliacion = CType(Me.DataContext, bdFactu.db.conciliacionesbancarias)
        Me._idConciliacion = Conciliacion.idConciliacion
    End Sub
End Class
