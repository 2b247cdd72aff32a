' Lists bank statement extracts, each with its caja, in a DevExpress grid filtered by a date range
' and search text, and imports fixed-width statement files of 80-column lines into new extract and
' movement records. ObtieneBD creates the shared context in bd, which the permission lookup, the
' list query and the import's lookups all read. Searches go through ObtieneExtractosAsync, which
' reads the filter editors, runs ObtieneExtractos on a worker thread or on the UI thread under a
' splash screen, and binds the result to the grid. The import runs as action 1: it parses the file
' line by line into a second context, checks each extract's balance, saves only if the whole file
' passes, and then refreshes the list.
Imports System.Configuration.ConfigurationManager
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports renveVik
Imports renveVik.Bancos
Imports renveVik.Extensiones
Imports zalveVik
Imports zalveVik.Utilidades
Imports bdFactu
Imports System.IO
Imports Microsoft.Win32
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports Microsoft.EntityFrameworkCore
Imports System.Linq.Dynamic.Core

Public Class ucExtractosBancarios
    Inherits quataLio


    ''' <summary>
    ''' Context shared by the permission lookup, the list query and the import's caja and overlap
    ''' checks; it is set only in ObtieneBD, so those paths depend on ObtieneBD having run first.
    ''' </summary>
    Dim bd As tscFactu

    Public Overrides Sub EstableceTitulo()              '###
        docpanel.Caption = "Extractos Bancarios"
    End Sub

    ''' <summary>
    ''' The three read-only overrides return fixed identifiers and labels for this screen: its
    ''' registry id, its record description and its base table name.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String       '###
        Get
            Return "ExtractosBancarios"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String          '###
        Get
            Return "Extracto Bancario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase() As String              '###
        Get
            Return "extractosbancarios"
        End Get
    End Property

    ''' <summary>
    ''' Offers a single action with id 1 and preselects it; ucExtractosBancarios_EjecutarAccion
    ''' matches on that id, so the two must stay in step.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)            '###

        Dim l = New List(Of Accion)
        l.Add(New Accion With {.idAccion = 1, .Descripcion = "LEE FICHERO DE EXTRACTO"})
        ContenedorAplicacion.cbAcciones.ItemsSource = l

        If l.Count > 0 Then ContenedorAplicacion.beAcciones.EditValue = l.First.idAccion

    End Sub
    '+++++++++++++++++++++++++++++++++++++
    Public Overrides Sub Cargado()          '###
        ' The default range starts six months back, rounded down to day 1 of that month, so any
        ' day of a month gives day 1 of the month six months earlier; the end is the current date
        ' and time.
        HabilitarRefresco = True
        'PONEMOS EL VALOR INICIAL (6 MESES ANTES)
        deFechaInicio.EditValue = New Date(DateAndTime.Now.AddMonths(-6).Year, DateAndTime.Now.AddMonths(-6).Month, 1)
        deFechaFin.EditValue = DateAndTime.Now

        ' Hands the grid to the base class as its search grid.
        GridBusqueda = gc

    End Sub

    '+++++++++++++++++++++++++++++++++++++
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' The list is loaded only on a refresh or a background request; otherwise nothing is
        ' queried. ObtieneExtractosAsync is an Async Sub and is not awaited, so Activa comes back
        ' before the grid is filled.
        If Refrescar OrElse Background Then
            ObtieneExtractosAsync(bd, Background)
        End If

        Return EstadosAplicacion.Activa

    End Function

    '+++++++++++++++++++++++++++++++++++++
    Public Overrides Function ObtieneBD() As ItsContexto                             '###
        ' Stores the new context in the field as well as returning it, because the other methods
        ' read bd rather than the returned value.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd

    End Function
    '+++++++++++++++++++++++++++++++++++++
    Public Overrides Function ObtienePermisos() As Permisos                             '###
        ' Permissions come from the AP.ADMINISTRATIVOS entry for the current user and are read
        ' through bd. Nuevos is then cleared whatever that lookup returned, so creating records is
        ' switched off on this screen.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)
        ObtienePermisos.Nuevos = False
    End Function

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Builds the filtered query over extracts with their caja loaded and returns it as a list.
    ''' Null dates mean that bound is not applied, and empty search text means no text filter.
    ''' </summary>
    Public Function ObtieneExtractos(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String, FechaInicio As DateOnly?, FechaFin As DateOnly?) As List(Of db.extractosbancarios)

        Dim Extractos As IQueryable(Of db.extractosbancarios)
        Dim Contador As Integer = 0
        ' This builds the query, retrying up to four times (Contador > 3 stops it), and passes
        ' the exception on to the caller when every attempt fails.
        Do
            Try
                ' The Include loads each extract's caja, so the grid and the text filter can use
                ' its Descripcion and IBAN.
                Extractos = From x In bd.extractosbancarios.Include(Function(f) f.idCajaNavigation)
                            Select x


                If TextoBusqueda <> "" Then
                    ' GeneraExpresionBusqueda turns the search text into a string expression over
                    ' idExtracto and the caja's Descripcion and IBAN. It joins the terms with
                    ' "and", and System.Linq.Dynamic.Core's string overload of Where applies it.
                    Dim Busqueda As String = GeneraExpresionBusqueda(TextoBusqueda, New String() {"idExtracto"}, New String() {"idCajaNavigation.Descripcion", "idCajaNavigation.IBAN"}, Nothing, Nothing, "and")
                    Extractos = Extractos.Where(Busqueda)
                End If

                If FechaInicio IsNot Nothing Then
                    Dim Inicio As DateOnly = FechaInicio.Value
                    ' The date is copied into a local first, so the lambda captures a plain
                    ' DateOnly rather than the nullable parameter.
                    Extractos = Extractos.Where(Function(x) x.FechaInicial >= Inicio)
                End If

                If FechaFin IsNot Nothing Then
                    Dim Fin As DateOnly = FechaFin.Value
                    ' The end bound is exclusive and compares the extract's start date. With an
                    ' end date of today, an extract whose FechaInicial is today is left out.
                    Extractos = Extractos.Where(Function(x) x.FechaInicial < Fin)
                End If

                Exit Do

            Catch ex As Exception
                Contador += 1
                If Contador > 3 Then
                    Throw
                End If
            End Try
        Loop

        ' The query reaches the database only here, when ToList enumerates it.
        Return Extractos.ToList

    End Function

    ' +++++++++++++++++++++++++++++++++++++++++
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The extract to open is taken from the grid's current item, not from the cell passed in,
        ' and its idExtracto keys the detail view.
        Dim Clave As Integer = DirectCast(gc.CurrentItem, db.extractosbancarios).idExtracto

        FuncionesDinamicas.AbrirAP(New ucExtractoBancario(Clave), OtrosParametros)          '###

    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' A manual search runs in the foreground path, so a splash screen is shown while the query
        ' runs.
        ObtieneExtractosAsync(bd, False)
    End Sub

    Private Sub ucExtractosBancarios_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case 1                      ' LEER EXTRACTO
                    ' New extracts and movements go into this separate context, while caja lookups
                    ' and overlap checks use bd. Nothing is written until GuardarCambios, so any
                    ' exception while reading the file leaves the database untouched.
                    Dim bdNuevo As tscFactu = tscFactu.NuevoContexto("", True, False, False, "")
                    Dim Lineas As Integer
                    Dim TextReader As TextReader = Nothing
                    Try
                        Dim ofd As New Microsoft.Win32.OpenFileDialog
                        ofd.CheckPathExists = True
                        ofd.Filter = "Archivos|*.*"
                        ' ShowDialog returns a nullable Boolean; a cancelled dialog does nothing.
                        If ofd.ShowDialog Then
                            DXSplashScreen.Show(Of SplashScreenJalberen)()
                            DXSplashScreen.SetState($"Leyendo Extractos ...")

                            Dim Extracto As db.extractosbancarios = Nothing
                            Dim m As db.movimientosbancarios = Nothing

                            TextReader = New StreamReader(ofd.FileName)

                            Dim linea As String = TextReader.ReadLine()
                            Lineas = 1
                            Dim ImporteMovimientos As Double = 0
                            Dim CodigoEntidad As String = ""
                            ' The import is accepted only if each extract's final balance equals its
                            ' opening balance plus its movement amounts, both rounded to 2 decimals.
                            ' For example, opening 1000.00 with movements +250.50 and -100.25 needs
                            ' a final balance of 1150.25.
                            Dim CompruebaSaldo = Sub()
                                                     If Math.Round(Extracto.SaldoFinal, 2) <> Math.Round(Extracto.SaldoAnterior + ImporteMovimientos, 2) Then
                                                         Throw New Exception("El saldo final no corresponde con las suma de los apuntes en el fichero y el saldo anterior")
                                                     End If
                                                 End Sub
                            While linea IsNot Nothing
                                If linea.Trim <> "" Then
                                    ' The first two characters give the record type: 11 starts an
                                    ' account extract, 22 is a movement, 23 adds text to the last
                                    ' movement and 33 holds the final balance. Other codes are
                                    ' skipped. A non-blank line shorter than two characters throws
                                    ' here and aborts the import.
                                    Select Case linea.Substring(0, 2)
                                        Case "11"
                                            ' Cabecera Cuenta
                                            Dim IBAN As String

                                            ' Padding to 80 characters lets the fixed-position
                                            ' Substring calls below work on lines whose trailing
                                            ' spaces were cut.
                                            linea = linea.PadRight(80, " ")

                                            ' The entity code outlives this record; it chooses the
                                            ' column layout for the 22 and 23 lines that follow.
                                            ' For example, "182" becomes "0182".
                                            CodigoEntidad = linea.Substring(2, 4).Trim.PadLeft(4, "0")      ' CGC
                                            Dim ido As String = linea.Substring(6, 4).Trim.PadLeft(4, "0")            ' Oficina Cuenta
                                            Dim cta As String = linea.Substring(10, 10).Trim.PadLeft(10, "0")          ' Numero Cuenta
                                            Dim fi As String = linea.Substring(20, 6)                   ' Fecha Primer Apunte
                                            Dim ff As String = linea.Substring(26, 6)                   ' Fecha Ultimo Apunte
                                            ' The six-character date field gets "20" prepended to
                                            ' give an eight-character string for FechaStringADate.
                                            Dim FechaInicial As DateOnly = DateOnly.FromDateTime(FechaStringADate("20" & fi, True).Value)
                                            Dim FechaFinal As DateOnly = DateOnly.FromDateTime(FechaStringADate("20" & ff, True).Value)
                                            Dim sa As String = linea.Substring(32, 1)           ' Signo Saldo Anterior
                                            Dim importe As String = linea.Substring(33, 14)                 ' Importe SAldo Anterior
                                            Dim SegCliente As String = linea.Substring(47, 3)                     '003
                                            Dim isaldo As String = linea.Substring(50, 1)
                                            Dim cuenta As String = linea.Substring(51, 26)
                                            Dim Moneda As String = linea.Substring(77, 3)

                                            ' The check digits come from entity, office and
                                            ' account, and the IBAN is built as a Spanish one. The
                                            ' caja must then match that IBAN string exactly.
                                            Dim DC As String = Genericas.CalcularDigitoControlBancario(CInt(CodigoEntidad), CInt(ido), CDbl(cta))
                                            IBAN = Genericas.CalcularIBAN("ES", CodigoEntidad, ido, DC, cta)

                                            Dim Caja As db.cajas = bd.cajas.FirstOrDefault(Function(x) x.IBAN = IBAN)

                                            If Caja Is Nothing Then
                                                Throw New Exception($"La caja con el IBAN {IBAN} no está dada de alta.")
                                            End If

                                            ' The file is rejected if any saved movement of a caja
                                            ' with this IBAN has an operation date inside the
                                            ' header's first-to-last date range, ends included.
                                            ' Only bd is searched, so movements added earlier from
                                            ' the same file are not counted.
                                            If bd.movimientosbancarios.Any(Function(x) x.FechaOperacion >= FechaInicial AndAlso x.FechaOperacion <= FechaFinal AndAlso
                                                        x.idExtractoBancarioNavigation.idCajaNavigation.IBAN = IBAN) Then

                                                Throw New Exception($"Ya existen extractos bancarios entre las fechas de inicio y fin del fichero seleccionado")
                                            End If

                                            Dim xCaja As Integer = Caja.idCaja

                                            ' A new header closes the previous extract: its
                                            ' balance is checked against its own movements, and
                                            ' the sum starts again for this one.
                                            If Extracto IsNot Nothing Then CompruebaSaldo()
                                            ImporteMovimientos = 0

                                            Extracto = New db.extractosbancarios
                                            bdNuevo.extractosbancarios.Add(Extracto)
                                            With Extracto
                                                .idCaja = xCaja
                                                .FechaInicial = FechaInicial
                                                .FechaFinal = FechaFinal
                                                .FechaLectura = Now
                                                ' Amounts are 14 digits in cents with a separate
                                                ' sign field, where "1" means negative and any other
                                                ' value positive. "00000000123456" with sign "1"
                                                ' gives -1234.56.
                                                .SaldoAnterior = Math.Round((Double.Parse(importe) / 100), 2) * If(sa = "1", -1, 1)
                                                .idUsuario = db.Utilidades.idUsuario
                                            End With

                                        Case "22"
                                            linea = linea.PadRight(80, " ")
                                            ' Entity 0182 uses a layout where everything from
                                            ' column 52 to the end is the bank reference and
                                            ' Detalle starts empty. Other entities split that area
                                            ' into a 12-character ReferenciaBanco and a
                                            ' 16-character Detalle.
                                            Select Case CodigoEntidad
                                                Case "0182"
                                                    Dim CGC As String = linea.Substring(2, 4)
                                                    Dim i710 As String = linea.Substring(6, 4)
                                                    Dim FechaOperacion As String = linea.Substring(10, 6)
                                                    Dim FechaValor As String = linea.Substring(16, 6)
                                                    Dim CodigoConcepto As String = linea.Substring(22, 2)
                                                    Dim ConceptoPropio As String = linea.Substring(24, 3)
                                                    Dim sa As String = linea.Substring(27, 1)
                                                    Dim importe As String = linea.Substring(28, 14)
                                                    Dim NumeroDocumento As String = linea.Substring(42, 10)
                                                    Dim Referenica2 As String = linea.Substring(52).Trim

                                                    m = New db.movimientosbancarios
                                                    ' The movement joins the current extract. A 22 line
                                                    ' before any 11 header finds Extracto as Nothing and
                                                    ' aborts the import.
                                                    Extracto.movimientosbancarios.Add(m)
                                                    With m
                                                        .FechaOperacion = DateOnly.FromDateTime(FechaStringADate("20" & FechaOperacion, True).Value)
                                                        .FechaValor = DateOnly.FromDateTime(FechaStringADate("20" & FechaValor, True).Value)
                                                        .CodigoConcepto = CodigoConcepto
                                                        .ConceptoPropio = ConceptoPropio
                                                        .Importe = Math.Round(Double.Parse(importe) / 100, 2) * If(sa = "1", -1, 1)
                                                        ' The rounded amount is added to the running total
                                                        ' that CompruebaSaldo compares against the final
                                                        ' balance.
                                                        ImporteMovimientos += .Importe
                                                        .NumeroDocumento = NumeroDocumento
                                                        .Detalle = ""
                                                        .ReferenciaBanco = Referenica2
                                                    End With

                                                Case Else
                                                    Dim CGC As String = linea.Substring(2, 4)
                                                    Dim i710 As String = linea.Substring(6, 4)
                                                    Dim FechaOperacion As String = linea.Substring(10, 6)
                                                    Dim FechaValor As String = linea.Substring(16, 6)
                                                    Dim CodigoConcepto As String = linea.Substring(22, 2)
                                                    Dim ConceptoPropio As String = linea.Substring(24, 3)
                                                    Dim sa As String = linea.Substring(27, 1)
                                                    Dim importe As String = linea.Substring(28, 14)
                                                    Dim NumeroDocumento As String = linea.Substring(42, 10)
                                                    Dim Referenica As String = linea.Substring(52, 12)
                                                    Dim Referenica2 As String = linea.Substring(64, 16)

                                                    m = New db.movimientosbancarios
                                                    Extracto.movimientosbancarios.Add(m)
                                                    With m
                                                        .FechaOperacion = DateOnly.FromDateTime(FechaStringADate("20" & FechaOperacion, True).Value)
                                                        .FechaValor = DateOnly.FromDateTime(FechaStringADate("20" & FechaValor, True).Value)
                                                        .CodigoConcepto = CodigoConcepto
                                                        .ConceptoPropio = ConceptoPropio
                                                        .Importe = Math.Round(Double.Parse(importe) / 100, 2) * If(sa = "1", -1, 1)
                                                        ImporteMovimientos += .Importe
                                                        .NumeroDocumento = NumeroDocumento
                                                        .Detalle = Referenica2.Trim
                                                        .ReferenciaBanco = Referenica

                                                    End With
                                            End Select

                                        ' A 23 line adds its two 38-character text fields to the
                                        ' most recent movement, m, and several 23 lines append in
                                        ' turn.
                                        Case "23"
                                            linea = linea.PadRight(80, " ")
                                            Select Case CodigoEntidad
                                                Case "0182"
                                                    Dim CodigoInterno As String = linea.Substring(2, 2)
                                                    Dim Literal1 As String = linea.Substring(4, 38).Trim
                                                    Dim Literal2 As String = linea.Substring(42, 38).Trim
                                                    With m
                                                        ' Only the pair of literals is trimmed before it is
                                                        ' appended to the existing Detalle.
                                                        .Detalle &= $" {Literal1} {Literal2}".Trim
                                                        ' For 0182, a movement whose text lines are all
                                                        ' blank falls back to its bank reference as Detalle.
                                                        If .Detalle = "" Then
                                                            .Detalle = .ReferenciaBanco
                                                        End If
                                                    End With
                                                Case Else
                                                    Dim CodigoInterno As String = linea.Substring(2, 2)
                                                    Dim Literal1 As String = linea.Substring(4, 38).Trim
                                                    Dim Literal2 As String = linea.Substring(42, 38).Trim

                                                    With m
                                                        .Detalle &= $" {Literal1} {Literal2}".Trim
                                                    End With
                                            End Select


                                        ' Unlike the other records this line is not padded, so it
                                        ' must be at least 73 characters long. The sign is at
                                        ' column 58 and the 14-digit amount in cents follows.
                                        Case "33"
                                            ' Saldo Final
                                            Dim sa As String = linea.Substring(58, 1)
                                            Dim importe As String = linea.Substring(59, 14)
                                            Dim SaldoFinal = Math.Round((Double.Parse(importe) / 100), 2) * If(sa = "1", -1, 1)

                                            With Extracto
                                                ' The final balance belongs to the current extract
                                                ' and is checked when the next header arrives or the
                                                ' file ends.
                                                .SaldoFinal = SaldoFinal
                                            End With
                                    End Select
                                End If

                                linea = TextReader.ReadLine
                                Lineas += 1
                            End While

                            ' Headers check only the extract before them, so the last one is
                            ' checked here. A file with no header reaches this with Extracto as
                            ' Nothing, fails, and nothing is saved.
                            CompruebaSaldo()
                            ' A single save stores every extract and movement in the file, so a
                            ' file is imported either entirely or not at all.
                            bdNuevo.GuardarCambios()

                            TextReader.Close()

                            ' Reloads the list through bd with the current filters so the new
                            ' extracts appear.
                            ObtieneExtractosAsync(bd, False)

                            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

                        End If

                    Catch ex As Exception
                        ' Errors while reading or checking the file end here. The splash is closed
                        ' and the reader is closed if it was opened; the inner Try ignores a
                        ' reader that is still Nothing. The message is then shown.
                        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                        Try
                            TextReader.Close()
                        Catch

                        End Try

                        DXMessageBox.Show(ex.Message, "Error")
                    End Try

                Case Else
                    Exit Sub

            End Select

        Catch ex As Exception
            ' Only errors outside the inner Try, such as creating the second context, reach this
            ' handler and its error reporting.
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    '+++++++++++++++++++++++++++++++++++++
    Public Async Sub ObtieneExtractosAsync(bd As tscFactu, Background As Boolean)

        Try
            Dim l As New List(Of db.extractosbancarios)

            ' An empty date editor gives a null bound, so ObtieneExtractos leaves that side of the
            ' range open.
            Dim FechaInicio As DateOnly? = If(deFechaInicio.EditValue Is Nothing, CType(Nothing, DateOnly?), DateOnly.FromDateTime(CDate(deFechaInicio.EditValue)))
            Dim FechaFIn As DateOnly? = If(deFechaFin.EditValue Is Nothing, CType(Nothing, DateOnly?), DateOnly.FromDateTime(CDate(deFechaFin.EditValue)))
            Dim Texto As String = teBusqueda.Text.Trim

            If Background Then
                ' The background path disables the container and runs the query on a worker
                ' thread. The lambda writes the result into the captured list l, which is bound
                ' after the Await resumes on the UI thread.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() l = ObtieneExtractos(bd, Background, Texto, FechaInicio, FechaFIn))
            Else
                'PARA EVITAR QUE CUANDO SE ESTÁ EN DATOS DE CONTROL A LA HORA DE CARGAR SE BLOQUEE TODA LA APLICACIÓN
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState($"Buscando Extractos ...")

                l = ObtieneExtractos(bd, Background, Texto, FechaInicio, FechaFIn)
            End If

            ' The same list is set as the grid's ItemsSource and as the control's DataContext.
            gc.ItemsSource = l

            MyBase.DataContext = l
            '+++++++++++++++++++++++

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Both paths pass through here, so the container is re-enabled and any splash closed
            ' whether the query succeeded or failed.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        End Try

    End Sub

End Class
