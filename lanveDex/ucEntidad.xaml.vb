' A WPF editor for a single entity record, shown as "Cliente/Proveedor", built on the quataLio
' base class and DevExpress grids over an Entity Framework Core context. ObtieneBD creates the
' context held in bd. EstableceDCPrincipal then fills ra in one of three ways: a blank new record,
' a stored row found by _idEntidad, or a snapshot deserialized from a change log when idLog is
' set. It binds ra as DataContext and loads the related grids. The event handlers share bd and ra
' and cover field validation, checks before saving, refresh after saving, link cells that open
' other records or attachments, expediente file uploads, and six batch actions over the selected
' issued invoices.
Imports renveVik
Imports renveVik.Extensiones
Imports zalveVik
Imports System.Windows.Controls
Imports System.Xaml
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.Win32
Imports System.Windows
Imports System.Data
Imports bdFactu.db
Imports Permisos = renveVik.Permisos
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports bdFactu.dbcontext
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports System.IO
Imports System.IO.Compression
Imports GalvoLia
Imports DevExpress.Spreadsheet
Imports bdFactu

Partial Public Class ucEntidad
    Inherits quataLio

    ''' <summary>
    ''' Context created in ObtieneBD; every query in this control goes through it, so ObtieneBD must
    ''' have run before EstableceDCPrincipal or any handler.
    ''' </summary>
    Private bd As tscFactu
    ''' <summary>
    ''' Id of the entity to load; Nothing means a new record. The constructor sets it, a forced new
    ''' record clears it, and DespuesGuardar refreshes it so a later reload finds the saved row.
    ''' </summary>
    Friend _idEntidad As Integer?
    ''' <summary>
    ''' When set, the control shows a logged snapshot instead of live data and stays read-only; it
    ''' takes precedence over _idEntidad in every branch that tests it.
    ''' </summary>
    Friend idLog As Integer?
    ''' <summary>
    ''' Record being edited; the same instance becomes DataContext, so handlers that use ra and
    ''' those that cast DataContext work on one object.
    ''' </summary>
    Private ra As entidades

    Public Overrides Sub Cargado()
        Me.Tipo_ucControlBusqueda = GetType(ucEntidades)
    End Sub

    ''' <summary>
    ''' Chooses the record source in priority order (log id, then forced new or missing id, then
    ''' stored id), binds the related lists, and returns the state the control should open in.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim EstadoInicial As EstadosAplicacion

        If idLog IsNot Nothing Then
            'SI se ha establecido un id de log
            Try
                ' First throws if no log has this id; the Catch below rewraps the failure with the
                ' id in the message.
                Dim RegistroLog As bdFactu.db.logs = bd.logs.First(Function(x) x.idLog = idLog)
                ' The snapshot is a detached entidades object built from the stored log text, so
                ' its user navigations are looked up separately below for display.
                ra = renveVik.Utilidades.DeserializarSinErrores(RegistroLog.Log, GetType(entidades))
                If ra.idUsuarioCreador IsNot Nothing Then
                    ' FirstOrDefault leaves the navigation as Nothing when the user row no longer
                    ' exists, instead of failing the whole load.
                    ra.idUsuarioCreadorNavigation = bd.usuarios.FirstOrDefault(Function(x) x.idUsuario = ra.idUsuarioCreador.Value)
                End If
                If ra.idUsuarioModificador IsNot Nothing Then
                    ra.idUsuarioModificadorNavigation = bd.usuarios.FirstOrDefault(Function(x) x.idUsuario = ra.idUsuarioModificador.Value)
                End If

                ' A log tagged "OBRAS" whose idRelacionado points at this entry holds the eventos
                ' list saved with the same change; its items are appended to the snapshot's
                ' eventos. If several such logs exist, only the first is read.
                If bd.logs.Any(Function(x) x.idRelacionado = RegistroLog.idLog AndAlso x.Aplicacion = "OBRAS") Then
                    Dim RegistroLogRelacionado As bdFactu.db.logs = bd.logs.First(Function(x) x.idRelacionado = RegistroLog.idLog AndAlso x.Aplicacion = "OBRAS")
                    Dim EventosRelacionados = renveVik.Utilidades.DeserializarSinErrores(RegistroLogRelacionado.Log, GetType(System.Collections.Generic.List(Of eventos)))
                    For Each ev In EventosRelacionados
                        ra.eventos.Add(ev)
                    Next
                End If

                ' Snapshots always open read-only, whatever the caller asked for.
                EstadoInicial = EstadosAplicacion.SoloLectura
            Catch ex As Exception
                Throw New Exception("No ha sido posible mostrar el registro del cambio (id " & idLog.Value.ToString & ").", ex)
            End Try
        Else
            'No se ha establecido un id de log, me han pasado el id de entidad (mirar si lo hay)
            If FuerzaNuevo OrElse _idEntidad Is Nothing Then
                ' A new record gets the current company and today's date; DateOnly.FromDateTime
                ' drops the time part.
                ra = New entidades With {.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa, .FechaAlta = DateOnly.FromDateTime(Now)}
                ' Cleared so that FuerzaNuevo does not leave a stale id behind, since
                ' DespuesGuardar and later reloads read this field.
                Me._idEntidad = Nothing
                EstadoInicial = EstadosAplicacion.Agregar
            Else
                ' First throws if the id no longer exists; this branch has no Catch, so the
                ' exception reaches the caller.
                ra = bd.entidades.First(Function(x) x.idEntidad = Me._idEntidad)

                EstadoInicial = EstadosAplicacion.SoloLectura
            End If
        End If

        ' Every record that has no country, whether new, stored or snapshot, is shown with the
        ' Spain default.
        If ra.idPais Is Nothing Then ra.idPais = enumeraciones.idPaisEspaña

        ' Issued invoices for this entity as customer. The Include chain loads event, municipality
        ' and province, plus cash movements, for the grid columns. Rows are sorted newest date
        ' first, with invoice number descending within the same date. ToList fixes the rows at
        ' load time.
        gcFacturasEmitidas.ItemsSource = bd.facturas.Include(Function(x) x.idEventoNavigation.CodigoMunicipioNavigation.CodigoProvinciaNavigation).Include(Function(x) x.movimientoscaja).Where(Function(x) x.idCliente = ra.idEntidad).OrderByDescending(Function(x) x.FechaFactura).ThenByDescending(Function(x) x.NumeroFactura).ToList
        ' Received invoices where this entity is the supplier, newest first.
        gcFacturasRecibidas.ItemsSource = bd.facturasrecibidas.Where(Function(x) x.idProveedor = ra.idEntidad).OrderByDescending(Function(x) x.FechaFactura).ToList
        ' Bound to the entity's own collection rather than a query copy, so rows added in this
        ' grid go into ra.expedientesentidades.
        gcExpediente.ItemsSource = ra.expedientesentidades
        ' Only top-level "ENTIDADES" logs for this id (idRelacionado Nothing), so related entries
        ' such as the OBRAS ones are left out. The list is newest first by log id. DespuesGuardar
        ' repeats the same query.
        gcLogs.ItemsSource = bd.logs.Where(Function(x) x.id = ra.idEntidad AndAlso x.Aplicacion = "ENTIDADES" AndAlso x.idRelacionado Is Nothing).OrderByDescending(Function(x) x.idLog).ToList
        gcCorreos.ItemsSource = bd.correos.Where(Function(x) x.idEntidad = ra.idEntidad).OrderByDescending(Function(x) x.FechaCreacion).ToList

        cbTipoDI.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(facturas.TipoDocumentoEnum))
        cbPais.ItemsSource = enumeraciones.ListaPaises

        ' DataContext is assigned after the grid sources are set, so the bindings read the fully
        ' prepared record.
        DataContext = ra
        ' The same hook also runs when the CbSoloProductosPE editor value changes.
        EstableceItemsSourceProductos()

        Return EstadoInicial
    End Function

    Private Sub EstableceItemsSourceProductos()

    End Sub

    Public Overrides Function ObtieneBD() As ItsContexto
        ' The application tag "ENTIDADES" matches the Aplicacion value that the log grid filters
        ' on.
        bd = tscFactu.NuevoContexto("", True, False, True, "ENTIDADES")
        Return bd
    End Function

#Region "Propiedades"

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "entidades"
        End Get
    End Property

    ''' <summary>
    ''' Key for the open record: "Entidad. R.C.:&lt;idLog&gt;" in log mode, "Entidad.Nuevo" while
    ''' adding, otherwise "Entidad.&lt;id&gt;". For example, entity 42 in read-only mode gives
    ''' "Entidad.42".
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If idLog IsNot Nothing Then
                Return "Entidad. R.C.:" & idLog.ToString
            Else
                If Estado = EstadosAplicacion.Agregar Then
                    Return "Entidad.Nuevo"
                Else
                    ' DirectCast throws if DataContext has not yet been set to an entidades
                    ' record.
                    Return "Entidad." & DirectCast(DataContext, entidades).idEntidad.ToString
                End If
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Cliente/Proveedor"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Passing no id opens the control for a new record; log mode is chosen by setting idLog after
    ''' construction.
    ''' </summary>
    Public Sub New(Optional idEntidad As Integer? = Nothing)
        ' Llamada al diseñador.
        InitializeComponent()
        Me._idEntidad = idEntidad
    End Sub

    ''' <summary>
    ''' Loads the payment-type list (enumeration group "TIPP") and fills the host's action selector
    ''' with the batch actions this control supports.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Try
            cbTipoPago.ItemsSource = bd.enumeraciones.Where(Function(x) x.idGrupoEnumeracionNavigation.Grupo = "TIPP").ToList
            Dim ListaEnumeracionesTiposDireccion = bd.enumeraciones.Where(Function(x) x.idGrupoEnumeracionNavigation.Grupo = "TIPDIR").ToList
            Dim ListaAcciones As New List(Of Accion)
            ' The idAccion values 1 to 6 must match the Select Case in ucEntidad_EjecutarAccion,
            ' which dispatches on them.
            ListaAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "ENVIA FACTURAS SELECCIONADAS Y SUS ALBARANES POR EMAIL"})
            ListaAcciones.Add(New Accion With {.idAccion = 2, .Descripcion = "ENVIA FACTURAS SELECCIONADAS POR EMAIL"})
            ListaAcciones.Add(New Accion With {.idAccion = 3, .Descripcion = "GENERA EXCEL DE FACTURAS SELECCIONADAS"})
            ListaAcciones.Add(New Accion With {.idAccion = 4, .Descripcion = "ENVIA EXCEL DE FACTURAS SELECCIONADAS POR EMAIL"})
            ListaAcciones.Add(New Accion With {.idAccion = 5, .Descripcion = "GENERA UN PDF DE FACTURAS SELECCIONADAS"})
            ListaAcciones.Add(New Accion With {.idAccion = 6, .Descripcion = "GENERA FACTURAS SELECCIONADAS Y SUS ALBARANES EN PDF"})
            ContenedorAplicacion.cbAcciones.ItemsSource = ListaAcciones
            ' Preselects the first action so the selector never starts empty.
            ContenedorAplicacion.beAcciones.EditValue = ListaAcciones.First.idAccion
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The caption carries the company name ("R.C." prefix in log mode). Outside log mode only
    ''' SoloLectura shows the record's name and id tag; every other state gets the new-record
    ''' caption and the tag "Entidad.Nueva".
    ''' </summary>
    Public Overrides Sub EstableceTitulo()
        If idLog IsNot Nothing Then
            Dim Registro As entidades = DataContext
            docpanel.Caption = "R.C. Cliente/Proveedor " & Registro.RazonSocial
        Else
            If Estado = EstadosAplicacion.SoloLectura Then
                Dim Registro As entidades = DataContext
                docpanel.Caption = "Cliente/Proveedor " & Registro.RazonSocial
                docpanel.Tag = "Entidad." & Registro.idEntidad
            Else
                docpanel.Caption = "Cliente/Proveedor Nuevo"
                docpanel.Tag = "Entidad.Nueva"
            End If
        End If
    End Sub

    Public Overrides Function ObtienePermisos() As Permisos
        ' Rights are read for the "AP.ADMINISTRATIVOS" area and the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdFactu.db.Utilidades.idUsuario)
    End Function

    ''' <summary>
    ''' Per-field validation. The field is identified through the PropiedadesTS attached to the
    ''' editor's parent. Any exception thrown inside becomes a critical ErrorValidacion keyed
    ''' "validando-&lt;campo&gt;" and marks the value invalid. Some branches also write derived
    ''' values into the record.
    ''' </summary>
    Private Sub ap_ValidarControl(ByVal sender As Object, ByVal e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        ' Late-bound access; a parent without these properties yields Nothing, and then no field
        ' check runs.
        Dim pr As PropiedadesTS = sender.parent.propiedadests
        Try
            If pr IsNot Nothing Then
                ' Removes the previous error for this field first, so a corrected value is no
                ' longer flagged.
                Me.ErroresValidacion.EliminaError($"validando-{pr.NombreCampo}")
                Dim Registro As entidades = DataContext

                Select Case pr.NombreCampo.ToLower
                    ' A blank email is accepted; a filled one is checked after trimming and
                    ' lower-casing.
                    Case "email", "email2"
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.Trim.ToLower.EsEmailValido Then
                                Throw New Exception("El email es incorrecto")
                            End If
                        End If
                    Case "codigopostal"
                        ' Runs only when the entered value differs from the stored postcode, so
                        ' re-validating an unchanged value does not reopen the lookup dialogs.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> Registro.CodigoPostal Then
                            Dim CodigoPostalE As String = e.Value.ToString
                            ' The value needs exactly 5 characters, and its first two must be an
                            ' existing province code. For example, "28001" is checked against
                            ' province "28".
                            If CodigoPostalE.Length <> 5 Then Throw New Exception("El código postal no es correcto")
                            Dim CodigoProvincia As String = CodigoPostalE.Substring(0, 2)
                            If Not bd.provincias.Any(Function(x) x.CodigoProvincia = CodigoProvincia) Then
                                Throw New Exception("El código postal no es correcto")
                            End If
                            ' The number of rows with this postcode picks the path. With 0, the
                            ' user may add it through a dialog. With 1, its municipality is taken
                            ' directly. With more than one, the user picks from a list. Cancelling
                            ' either dialog rejects the value.
                            Select Case bd.codigospostales.Where(Function(x) x.CodigoPostal = CodigoPostalE).Count
                                Case 0
                                    Dim wacodigopostal As New dxwAgregarNuevoCodigoPostal(CodigoPostalE, bd)
                                    If wacodigopostal.ShowDialog = True Then
                                        ' This relies on the add dialog having stored the new
                                        ' postcode through the same bd when it returned True;
                                        ' otherwise First throws and the value is rejected.
                                        Dim cod As codigospostales = bd.codigospostales.First(Function(x) x.CodigoPostal = CodigoPostalE)
                                        Registro.CodigoMunicipio = cod.CodigoMunicipio
                                    Else
                                        Throw New Exception("El código postal no es correcto")
                                    End If
                                Case 1
                                    Dim cod As codigospostales = bd.codigospostales.First(Function(x) x.CodigoPostal = CodigoPostalE)
                                    Registro.CodigoMunicipio = cod.CodigoMunicipio
                                Case Else
                                    Dim wListado As New dxwCodigosPostales(bd, CodigoPostalE)
                                    If wListado.ShowDialog = True Then
                                        Registro.CodigoMunicipio = wListado.CodigoMunicipio
                                    Else
                                        Throw New Exception("El código postal no es correcto")
                                    End If
                            End Select

                        End If
                    ' IBAN check. A 24-character value is checked as a full Spanish-layout IBAN. A
                    ' 20-character value is treated as a bare account number and converted to an
                    ' IBAN. Any other non-blank length is rejected with the message below.
                    Case "iban"
                        If e.Value IsNot Nothing AndAlso e.Value <> "" Then
                            Dim ValorIban As String = e.Value
                            Select Case ValorIban
                                Case "" 'El ibar no tiene por que estar informado
                                Case Else
                                    'Comprobación
                                    If ValorIban.Length = 24 Then
                                        'Se comprueba el dígito de control bancario y los dígitos del IBAN
                                        Dim DigitoControlIban As String = renveVik.Bancos.Genericas.CalcularDigitoControlBancario(ValorIban.Substring(4, 4), ValorIban.Substring(8, 4), ValorIban.Substring(14, 10))
                                        ' In the 24-character layout, positions 0–1 are the
                                        ' country, 2–3 the IBAN check digits, 4–7 the bank, 8–11
                                        ' the branch, 12–13 the account control digits and 14–23
                                        ' the account. The control digits are recomputed from
                                        ' bank, branch and account and compared here.
                                        If DigitoControlIban <> ValorIban.Substring(12, 2) Then
                                            Throw New Exception("El dígito de control bancario es erroneo.")
                                        End If
                                        Dim IbanCalculado As String = renveVik.Bancos.Genericas.CalcularIBAN(ValorIban.Substring(0, 2), ValorIban.Substring(4, 4), ValorIban.Substring(8, 4), ValorIban.Substring(12, 2), ValorIban.Substring(14, 10))
                                        ' The IBAN is rebuilt from the entered country and parts,
                                        ' and only its check digits (positions 2–3) are compared
                                        ' with the ones entered.
                                        If IbanCalculado.Substring(2, 2) <> ValorIban.Substring(2, 2) Then
                                            Throw New Exception("Los digitos bancarios no son válidos.")
                                        End If
                                    Else
                                        ' In a 20-character account number, positions 0–3 are the
                                        ' bank, 4–7 the branch, 8–9 the control digits and 10–19
                                        ' the account; the control digits are checked before the
                                        ' IBAN is built.
                                        If ValorIban.Length = 20 Then
                                            'Se sabe el digito bancario , se calcula el IBAN
                                            Dim DigitoControl As String = renveVik.Bancos.Genericas.CalcularDigitoControlBancario(ValorIban.Substring(0, 4), ValorIban.Substring(4, 4), ValorIban.Substring(10, 10))
                                            'Tengo el digito de control me lo han suministrado?
                                            If DigitoControl <> ValorIban.Substring(8, 2) Then
                                                Throw New Exception("El dígito de control bancario es erroneo.")
                                            Else
                                                ' The IBAN is built with country "ES", so 20 digits
                                                ' become a 24-character value ("ES", two check
                                                ' digits, then the 20 digits). It is written to the
                                                ' record, and ValorOriginalCambiado tells the caller
                                                ' that the typed value was replaced.
                                                Dim Iban As String = renveVik.Bancos.Genericas.CalcularIBAN("ES", ValorIban.Substring(0, 4), ValorIban.Substring(4, 4), ValorIban.Substring(8, 2), ValorIban.Substring(10, 10))
                                                Registro.IBAN = Iban
                                                ValorOriginalCambiado = True
                                            End If
                                        Else
                                            Throw New Exception("La longitud del codigo IBAN debe ser 24 caracteres (o 20 y se calculará el IBAN).")
                                        End If
                                    End If
                            End Select
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Same key as the one removed at the start, so the next validation of this field
            ' clears this error.
            Dim NombreCampo As String = "validando-"
            If pr IsNot Nothing Then NombreCampo &= pr.NombreCampo
            ev = New ErrorValidacion(NombreCampo, sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try
    End Sub

    ''' <summary>
    ''' After a save, the new id is kept so later reloads use the stored row. When the control is
    ''' docked (docpanel present), the log grid is reloaded to include the new entry. Otherwise the
    ''' control is hosted in a dialog window, which is closed with DialogResult True.
    ''' </summary>
    Private Sub ap_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idEntidad = DirectCast(DataContext, entidades).idEntidad
        If docpanel IsNot Nothing Then
            Dim Registro As entidades = DataContext
            gcLogs.ItemsSource = bd.logs.Where(Function(x) x.id = Registro.idEntidad AndAlso x.Aplicacion = "ENTIDADES" AndAlso x.idRelacionado Is Nothing).OrderByDescending(Function(x) x.idLog).ToList
        Else
            Dim w As Window = Window.GetWindow(Me)
            w.DialogResult = True
            w.Close()
        End If
    End Sub

    ''' <summary>
    ''' Link-cell handler shared by several grids. The column's field name picks the action, and the
    ''' row comes from that grid's CurrentItem, so the clicked row must be the current one.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim Registro As entidades = DataContext
        Dim NombreVista As String = Celda.View.Name.ToLower
        Dim NombreCampo As String = Celda.Column.FieldName.ToLower
        Select Case NombreCampo
            Case "idlog"
                Dim RegistroLog As logs = DirectCast(gcLogs.CurrentItem, logs)

                ' A second ucEntidad is opened with idLog set before AbrirAP, so its
                ' EstableceDCPrincipal takes the snapshot branch and it opens read-only.
                Dim w As New ucEntidad
                w.idLog = RegistroLog.idLog
                AbrirAP(w, OtrosParametros)
            Case "contineficheroadjunto"
                Dim RegistroCorreo As correos = DirectCast(gcCorreos.CurrentItem, correos)
                ' The attachment is written under a fresh random folder with its original file
                ' name and then opened with the program associated with that file type.
                Dim tempfol As String = renveVik.Utilidades.ObtieneDirectorioAleatorio("lanveDex")
                Dim Fichero As String = tempfol & "\" & RegistroCorreo.idFicheroAdjuntoNavigation.NombreFichero
                renveVik.Utilidades.ByteArrayAFichero(RegistroCorreo.idFicheroAdjuntoNavigation.Fichero, Fichero, True)
                Sistema.EjecutaFichero(Fichero)
            Case "numerofactura"
                Dim RegistroFactura As facturas = DirectCast(gcFacturasEmitidas.CurrentItem, facturas)
                Dim idFactura As Integer = RegistroFactura.idFactura
                ' "numerofactura" exists in the issued-invoices grid and opens that invoice;
                ' "idfactura" below belongs to the received-invoices grid.
                AbrirAP(New ucFacturaEmitida(idFactura), OtrosParametros)
            Case "idfactura"
                Dim RegistroFactura As facturasrecibidas = DirectCast(gcFacturasRecibidas.CurrentItem, facturasrecibidas)
                Dim idFactura As Integer = RegistroFactura.idFactura
                Dim w1 As New ucFacturaRecibida(idFactura)
                AbrirAP(w1, OtrosParametros)
            Case "ficheroadjunto"
                Dim RegistroCorreo As correos = DirectCast(gcCorreos.CurrentItem, correos)
                Dim bc As Byte() = RegistroCorreo.idFicheroAdjuntoNavigation.Fichero
                ' Unlike "contineficheroadjunto", this path keeps only the extension and writes to
                ' a random file name, which is enough for the system to choose the program that
                ' opens it.
                Dim fich As String = renveVik.Utilidades.ObtieneFicheroAleatorio(Path.GetExtension(RegistroCorreo.idFicheroAdjuntoNavigation.NombreFichero))
                File.WriteAllBytes(fich, bc)
                Sistema.EjecutaFichero(fich)

        End Select
    End Sub

    ''' <summary>
    ''' Postcode picker with no filter. It copies both municipality and postcode into the record,
    ''' refreshes the derived read-only fields, and sets the editor text so the display matches the
    ''' record.
    ''' </summary>
    Private Sub BeCodigoPostal_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim Registro As entidades = Me.DataContext
        Dim wCodigosPostales As New dxwCodigosPostales(bd, "")
        If wCodigosPostales.ShowDialog Then
            Registro.CodigoMunicipio = wCodigosPostales.CodigoMunicipio
            Registro.CodigoPostal = wCodigosPostales.CodigoPostal
            Registro.RefrescaCamposSoloLectura()
            beCodigoPostal.Text = Registro.CodigoPostal
        End If
    End Sub

    Private Sub BtCancelarCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        Dim Registro As entidades = Me.DataContext
        ' Only the municipality is cleared; the postcode value is left as it was.
        Registro.CodigoMunicipio = ""
    End Sub

    ''' <summary>
    ''' In log mode the editors are locked for every state change. For a stored record entering
    ''' SoloLectura, delete is disabled when it has issued or received invoices or budgets.
    ''' </summary>
    Private Sub ap_EstadoCambiado(ByVal EstadoAnterior As EstadosAplicacion, ByVal EstadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosAplicacion.SoloLectura
                If idLog IsNot Nothing Then
                    EstableceSoloLectura(False)

                Else
                    'Obtengo el elemento
                    Dim Registro As entidades = Me.DataContext
                    'Si tiene facturas emitidas o recibidas no se puede eliminar
                    If Registro.facturas.Any OrElse Registro.facturasrecibidas.Any OrElse Registro.presupuestos.Any Then
                        ContenedorAplicacion.btEliminar.IsEnabled = False
                    End If
                End If
        End Select
        ' Repeated outside the Select so that any state reached in log mode, not only SoloLectura,
        ' stays locked.
        If idLog IsNot Nothing Then
            EstableceSoloLectura(False)
        End If
    End Sub

    Private Sub CbSoloProductosPE_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)
        EstableceItemsSourceProductos()
    End Sub

    ''' <summary>
    ''' An expediente row saved without a user is stamped with the current user.
    ''' </summary>
    Private Sub tvExpediente_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvExpediente.ValidateRow
        Dim Registro As expedientesentidades = gcExpediente.CurrentItem
        If Registro.idUsuario Is Nothing Then
            Registro.idUsuario = bdFactu.db.Utilidades.idUsuario
        End If

    End Sub

    ''' <summary>
    ''' Opens the current expediente file only when the row, the file, its name and its content are
    ''' all present; errors are shown instead of propagated.
    ''' </summary>
    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            Dim Registro As expedientesentidades = gcExpediente.CurrentItem
            If Registro IsNot Nothing AndAlso Registro.idFicheroNavigation IsNot Nothing AndAlso Registro.idFicheroNavigation.NombreFichero IsNot Nothing AndAlso Registro.idFicheroNavigation.Fichero IsNot Nothing Then
                Dim Fichero As String = renveVik.Utilidades.ObtieneDirectorioAleatorio("lanveDex") & "\" & Registro.idFicheroNavigation.NombreFichero
                renveVik.Utilidades.ByteArrayAFichero(Registro.idFicheroNavigation.Fichero, Fichero, True)
                Sistema.EjecutaFichero(Fichero)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Attaches a chosen file to the current expediente row, adding a row first if none is current.
    ''' The content, name, date, a description cut to 80 characters and the "TIPFIC.EXPENT" type go
    ''' into the row's ficheros record, which is created if the row has none. The row is then
    ''' stamped with the date and current user.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        'SI NO HAY LINEA LA DOY DE ALTA
        Try
            If gcExpediente.CurrentItem Is Nothing Then tvExpediente.AddNewRow(False)
            Dim Registro As expedientesentidades = gcExpediente.CurrentItem
            Dim wop As New OpenFileDialog

            If wop.ShowDialog Then
                Dim FI As New FileInfo(wop.FileName)
                ' The limit is 52428800 bytes, which is 50 × 1024 × 1024, matching the 50 MB
                ' message.
                If FI.Length > 52428800 Then
                    DXMessageBox.Show("El fichero no puede ser mayor de 50 Mb", "Atención")
                Else
                    Dim FileContent As Byte() = File.ReadAllBytes(wop.FileName)

                    ' First throws if the "TIPFIC.EXPENT" enumeration is missing; the Catch shows
                    ' it as a message.
                    Dim idEnumeracionTipologiaExpediente As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.EXPENT").idEnumeracion

                    If Registro.idFicheroNavigation Is Nothing Then
                        Dim rfich As New ficheros
                        Registro.idFicheroNavigation = rfich
                    End If
                    Registro.idFicheroNavigation.NombreFichero = Path.GetFileName(wop.FileName)
                    Registro.idFicheroNavigation.Fichero = FileContent
                    Registro.idFicheroNavigation.Fecha = Now
                    Registro.idFicheroNavigation.Descripcion = Registro.Descripcion.Acortar(80)
                    Registro.idFicheroNavigation.idTipo = idEnumeracionTipologiaExpediente

                    Registro.Fecha = Now
                    Dim u As usuarios = bd.usuarios.First(Function(x) x.idUsuario = bdFactu.db.Utilidades.idUsuario)
                    Registro.idUsuario = bdFactu.db.Utilidades.idUsuario
                    Registro.idUsuarioNavigation = u

                    ' The focus moves on and the focused row is refreshed so the grid shows the
                    ' new file name, date and user.
                    tvExpediente.MoveNextCell()

                    gcExpediente.RefreshRow(tvExpediente.FocusedRowHandle)
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub TvExpediente_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs)
        If e.Key = Input.Key.F6 Then
            ' F6 on the file-name column opens the same file picker as the editor button.
            If gcExpediente.CurrentColumn.FieldName.ToLower = "ficheros.nombrefichero" Then
                Examinar(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub tvExpediente_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvExpediente.InitNewRow
        ' New expediente rows start with today's date.
        gcExpediente.SetCellValue(e.RowHandle, "Fecha", Date.Today)
    End Sub

    ''' <summary>
    ''' Runs the chosen batch action on the selected issued invoices. It stops with a message when
    ''' nothing is selected. Any error is logged, the splash screen is closed and the message is
    ''' shown.
    ''' </summary>
    Private Sub ucEntidad_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Dim Registro As entidades = DataContext
            Dim ListaFacturasSeleccionadas As List(Of facturas) = gcFacturasEmitidas.ElementosSeleccionados.Cast(Of facturas).ToList
            If ListaFacturasSeleccionadas.Count = 0 Then
                DXMessageBox.Show("Antes debe seleccionar alguna factura emitida", "Atención")
                Exit Sub
            End If
            ' This is only a warning; the action still runs on invoices with zero VAT.
            If ListaFacturasSeleccionadas.Any(Function(x) x.TotalIVA = 0) Then
                DXMessageBox.Show("Atención alguna de las facturas seleccionadas no tienen IVA", "Atención")
            End If

            Select Case idAccion
                ' Both ids build the same attachment: one PDF per selected invoice from
                ' PdfFactura, zipped together; only the subject and body text differ.
                Case 1, 2
                    'ENVIA FACTURAS SELECCIONADAS Y SUS ALBARANES POR EMAIL
                    If Not Guardar(Nothing, Nothing, False, True, 0) Then
                        ' Invoice numbers are listed one per line in the email body.
                        Dim cfact As String = ""
                        For Each f As facturas In ListaFacturasSeleccionadas
                            cfact &= f.NumeroFactura & vbCrLf
                        Next
                        Dim wenv As dxwEnvioCorreo
                        If idAccion = 2 Then
                            wenv = New dxwEnvioCorreo(Registro.Email, Registro.Email2.NothingAVacio, "", bdFactu.db.Utilidades.EmpresaActual.RazonSocial & " - Adjunto le remitimos facturas solicitadas", "Distinguidos Sres., " & vbCrLf & "Adjunto le remitimos las siguientes facturas:" & vbCrLf & cfact, "Facturas.zip")
                        Else
                            wenv = New dxwEnvioCorreo(Registro.Email, Registro.Email2.NothingAVacio, "", bdFactu.db.Utilidades.EmpresaActual.RazonSocial & " - Adjunto le remitimos facturas y albaranes solicitados", "Distinguidos Sres., " & vbCrLf & "Adjunto le remitimos las siguientes facturas y sus albaranes relacionados:" & vbCrLf & cfact, "Facturas.zip")
                        End If
                        If wenv.ShowDialog Then
                            'wenv._Adjunto en este campo tengo uno o mas ficheros separados por VBCrlf
                            DXSplashScreen.Show(Of zalveVik.SplashScreenJalberen)()
                            DXSplashScreen.SetState("Generando correo, por favor espere ...")
                            ' The sender is the "DEFECTO" mail account of the current company;
                            ' First throws if none exists, and the outer handler shows it.
                            Dim CuentaRemitente As cuentascorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "DEFECTO" AndAlso x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa)

                            Dim dicAdjuntos As New Dictionary(Of String, Byte())

                            For Each d As facturas In ListaFacturasSeleccionadas
                                DXSplashScreen.SetState($"Generando archivos de la factura {d.NumeroFactura}, por favor espere ...")
                                ' Each entry is named from NumeroFacturaSinSignos; Dictionary.Add
                                ' throws if two selected invoices give the same name.
                                dicAdjuntos.Add($"Factura {d.NumeroFacturaSinSignos}.pdf", PdfFactura(d))
                            Next
                            DXSplashScreen.SetState("Comprimiendo Archivos, por favor espere ...")
                            ' The zip bytes and the dialog's addresses are passed to
                            ' GeneraRegistroCorreon, which links the email to this entity with the
                            ' tag "ENTIDAD".
                            Dim ficherozip As Byte() = zip.ComprimirArchivos(dicAdjuntos)
                            correos.GeneraRegistroCorreon(bd, wenv._Asunto, wenv._Cuerpo, CuentaRemitente, wenv._Destinatarios, wenv._CC, wenv._BCC, ficherozip, wenv._Adjunto, Registro.idEntidad, "ENTIDAD", Registro.idEntidad)

                        End If
                    End If
                ' For the export, the grid is temporarily bound to the selected invoices only, so
                ' the view writes just those rows. The Finally below rebinds all of the entity's
                ' invoices from its navigation collection, sorted by date.
                Case 3
                    'GENERA EXCEL DE FACTURAS SELECCIONADAS
                    Try
                        Dim SaveExcel As New SaveFileDialog
                        SaveExcel.FileName = Path.GetDirectoryName("Exportacion") & "Facturas.xlsx".Trim
                        SaveExcel.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
                        SaveExcel.DefaultExt = ".xlsx"
                        If SaveExcel.ShowDialog Then
                            gcFacturasEmitidas.ItemsSource = ListaFacturasSeleccionadas

                            Dim ms As New MemoryStream

                            Dim Archivo As Byte() = Nothing
                            ' The file extension picks both the grid exporter and the format
                            ' InsertaLogoEnXLSX reloads with; CSV passes through that function
                            ' unchanged.
                            Select Case Path.GetExtension(SaveExcel.FileName).ToLower
                                Case ".xls"
                                    tvFacturasEmitidas.ExportToXls(ms)
                                    Archivo = InsertaLogoEnXLSX(ms, DevExpress.Spreadsheet.DocumentFormat.Xls)
                                Case ".xlsx"
                                    tvFacturasEmitidas.ExportToXlsx(ms)
                                    Archivo = InsertaLogoEnXLSX(ms, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                                Case ".csv"
                                    tvFacturasEmitidas.ExportToCsv(ms)
                                    Archivo = InsertaLogoEnXLSX(ms, DevExpress.Spreadsheet.DocumentFormat.Csv)
                                Case Else
                                    Throw New Exception("Formato no soportado")
                            End Select
                            File.WriteAllBytes(SaveExcel.FileName, Archivo)
                            Sistema.EjecutaFichero(SaveExcel.FileName)
                        End If
                    Catch ex As Exception
                        Throw New Exception(ex.Message, ex)
                    Finally
                        'Devuelvo todas las facturas
                        gcFacturasEmitidas.ItemsSource = Registro.facturas.OrderByDescending(Function(x) x.FechaFactura).ToList
                    End Try

                ' Like action 3, but always XLSX, and the file goes into an email record instead
                ' of to disk.
                Case 4
                    'ENVIA EXCEL DE FACTURAS SELECCIONADAS POR EMAIL
                    If Not Guardar(Nothing, Nothing, False, True, 0) Then
                        Try
                            'wenv._Adjunto en este campo tengo uno o mas ficheros separados por VBCrlf
                            Dim wenv As New dxwEnvioCorreo(Registro.Email, Registro.Email2.NothingAVacio, "", bdFactu.db.Utilidades.EmpresaActual.RazonSocial & " - Adjunto le remitimos listado de facturas solicitadas", "Distinguidos Sres., " & vbCrLf & "Adjunto le remitimos listado de facturas solicitadas", "Facturas.xlsx")

                            If wenv.ShowDialog Then

                                Dim CuentaRemitente As cuentascorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "DEFECTO" AndAlso x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa)

                                gcFacturasEmitidas.ItemsSource = ListaFacturasSeleccionadas

                                Dim ms As New MemoryStream

                                tvFacturasEmitidas.ExportToXlsx(ms)
                                Dim Archivo As Byte() = InsertaLogoEnXLSX(ms, DevExpress.Spreadsheet.DocumentFormat.Xlsx)

                                gcFacturasEmitidas.ItemsSource = Registro.facturas.OrderByDescending(Function(x) x.FechaFactura).ToList

                                correos.GeneraRegistroCorreon(bd, wenv._Asunto, wenv._Cuerpo, CuentaRemitente, wenv._Destinatarios, wenv._CC, wenv._BCC, Archivo, wenv._Adjunto, Registro.idEntidad, "ENTIDAD", Registro.idEntidad)
                            End If
                        Catch ex As Exception
                            Throw New Exception(ex.Message, ex)
                        Finally
                            gcFacturasEmitidas.ItemsSource = Registro.facturas.OrderByDescending(Function(x) x.FechaFactura).ToList
                        End Try
                    End If
                ' Builds one PDF per selected invoice in invoice-number order and merges them into
                ' the chosen file. The template rule matches PdfFactura: with PorcentajeIVA1
                ' Nothing the comparison below is not True, so NOTENT is used.
                Case 5
                    'GENERA UN PDF DE FACTURAS SELECCIONADAS
                    Dim SavePdf As New SaveFileDialog
                    SavePdf.FileName = "Facturas " & Registro.RazonSocial.Trim & ".pdf"

                    SavePdf.Filter = "Fichero PDF (*.pdf)|*.pdf"
                    SavePdf.DefaultExt = ".pdf"
                    If SavePdf.ShowDialog Then

                        DXSplashScreen.Show(Of zalveVik.SplashScreenJalberen)()
                        DXSplashScreen.SetState("Generando PDF, por favor espere ...")

                        Dim lpdf As New List(Of Byte())
                        For Each r As facturas In ListaFacturasSeleccionadas.OrderBy(Function(x) x.NumeroFactura).ToList
                            DXSplashScreen.SetState($"Procesando factura {r.NumeroFactura}, por favor espere ...")
                            Dim lireg As New List(Of facturas)
                            Dim idPlantilla As Integer
                            If r.PorcentajeIVA1 > 0 Then
                                idPlantilla = bd.plantillas.First(Function(x) x.Codigo = "FACEMI").idPlantilla
                            Else
                                idPlantilla = bd.plantillas.First(Function(x) x.Codigo = "NOTENT").idPlantilla
                            End If

                            lireg.Add(r)
                            lpdf.Add(Informes.GuardaInformeEnPdf(bd, idPlantilla, lireg))
                        Next

                        ' Each PDF is wrapped in a MemoryStream because UnePdfs takes streams.
                        Dim tmppdf As MemoryStream() = lpdf.Select(Function(x) New MemoryStream(x)).ToArray
                        pdf.UnePdfs(tmppdf, SavePdf.FileName, True, True, Nothing, True)

                        Sistema.EjecutaFichero(SavePdf.FileName)
                    End If

                ' Same merge as action 5, but the PDFs come from PdfFactura in selection order.
                ' The dictionary key is NumeroFacturaSinSignos, so duplicate keys throw.
                Case 6
                    'FACTURAS SELECCIONADAS Y LOS ALBARANES EN PDF
                    Dim SavePdf As New SaveFileDialog
                    SavePdf.FileName = "Facturas y Albaranes " & Registro.RazonSocial.Trim & ".pdf"
                    SavePdf.Filter = "Fichero Pdf (*.pdf|*.pdf"
                    SavePdf.DefaultExt = ".pdf"
                    If SavePdf.ShowDialog Then

                        DXSplashScreen.Show(Of zalveVik.SplashScreenJalberen)()
                        DXSplashScreen.SetState("Generando PDF, por favor espere ...")

                        Dim dicfac As New Dictionary(Of String, Byte())
                        For Each fac As facturas In ListaFacturasSeleccionadas
                            DXSplashScreen.SetState($"Generando archivos de la factura {fac.NumeroFactura}, por favor espere ...")
                            dicfac.Add(fac.NumeroFacturaSinSignos, PdfFactura(fac))
                        Next

                        Dim lpdf As Byte()() = dicfac.Select(Function(x) x.Value).ToArray
                        Dim tmppdf As MemoryStream() = lpdf.Select(Function(x) New MemoryStream(x)).ToArray
                        pdf.UnePdfs(tmppdf, SavePdf.FileName, True, True, Nothing, True)

                        Sistema.EjecutaFichero(SavePdf.FileName)
                    End If
            End Select

        Catch ex As Exception
            ' The splash is closed before the message box so it does not hide the error; the
            ' Finally closes it again if it is still open.
            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show("Error " & ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' PDF of one issued invoice with the template action 5 uses: FACEMI with VAT, NOTENT without.
    ''' </summary>
    Private Function PdfFactura(r As facturas) As Byte()
        Dim Codigo As String = If(r.PorcentajeIVA1.GetValueOrDefault > 0, "FACEMI", "NOTENT")
        ' GuardaInformeEnPdf takes a list, so the single invoice is wrapped in a one-item list.
        Return Informes.GuardaInformeEnPdf(bd, bd.plantillas.First(Function(x) x.Codigo = Codigo).idPlantilla, New List(Of facturas) From {r})
    End Function

    ''' <summary>
    ''' Reloads an exported grid from the stream, adds a header block and returns the workbook bytes
    ''' in the same format. The stream is rewound first because the export left its position at the
    ''' end. CSV files are reloaded and saved without changes.
    ''' </summary>
    Private Function InsertaLogoEnXLSX(ms As MemoryStream, Formato As DevExpress.Spreadsheet.DocumentFormat) As Byte()
        ms.Position = 0
        Using wb As New Workbook
            wb.LoadDocument(ms, Formato)
            If Formato <> DevExpress.Spreadsheet.DocumentFormat.Csv Then
                ' Six rows are inserted: rows 1–4 hold the logo, row 5 the IBAN and row 6 is left
                ' blank, so the exported header moves from row 1 to row 7.
                wb.Worksheets(0).Rows.Insert(0, 6)

                wb.Worksheets(0).MergeCells(wb.Worksheets(0).Range("A1:C4"))
                ' The logo bytes come from the "LOGO" entry in ficherosconfiguracion; First throws
                ' if it is missing.
                Dim Logo As New MemoryStream(bd.ficherosconfiguracion.First(Function(x) x.Codigo = "LOGO").Configuracion)
                Dim LogoImageSource As DevExpress.Spreadsheet.SpreadsheetImageSource = SpreadsheetImageSource.FromStream(Logo)
                wb.Worksheets(0).Pictures.AddPicture(LogoImageSource, wb.Worksheets(0).Range("A1:C4"), True)
                wb.Worksheets(0).Cells("A5").Value = "IBAN: "
                wb.Worksheets(0).Cells("A5").FillColor = System.Drawing.Color.LightGray
                wb.Worksheets(0).Cells("A5").Font.Bold = True
                ' The IBAN comes from the first active cash box (no FechaBaja) with a non-empty
                ' IBAN; when no box matches, ?. and If leave the cell as "".
                wb.Worksheets(0).Cells("B5").Value = If(bd.cajas.FirstOrDefault(Function(x) x.FechaBaja.HasValue = False AndAlso x.IBAN IsNot Nothing AndAlso x.IBAN <> "")?.IBAN, "")
                wb.Worksheets(0).Cells("B5").Font.Color = System.Drawing.Color.Orange
            End If
            InsertaLogoEnXLSX = wb.SaveDocument(Formato)
        End Using
    End Function

    Private Sub ucEntidad_CampoActualizado(ByVal sender As Object, ByVal e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        Dim pr As PropiedadesTS = sender.parent.propiedadests
        If pr IsNot Nothing Then
            Select Case pr.NombreCampo.ToLower
                Case "codigopostal"
                    ' After a postcode change, the derived read-only fields of the record are
                    ' refreshed so the bound labels update.
                    ra.RefrescaCamposSoloLectura()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Collects all save errors before deciding. The record must be marked as customer, supplier or
    ''' both, and its identity document must pass ValidarDocumentoIdentidad. Cancelar and
    ''' MensajesError are set only when at least one error was found.
    ''' </summary>
    Private Sub ucEntidad_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim htmensajeserror As New Hashtable
        If Not ra.EsCliente AndAlso Not ra.EsProveedor Then
            htmensajeserror.Add("ALMACENAR-CLIENTE_O_PROVEEDOR_OBLIGATORIO", "Debe seleccionar al menos alguna opción de si es cliente o proveedor")
        End If

        Dim vdi As New ValidarDocumentoIdentidad(ra.DocumentoIdentidad)
        If Not vdi.EsCorrecto Then
            htmensajeserror.Add("ALMACENAR-NIF INCORRECTO", "El documento de identidad es inválido")
        End If


        ' The duplicate check runs only when the other checks passed, so the user is not asked
        ' about branches for a record that cannot be saved anyway.
        If htmensajeserror.Count = 0 Then
            ' Looks for another entity in the current company with the same identity document.
            ' Excluding ra.idEntidad keeps the record from matching itself. Only the first match
            ' is used.
            Dim entidad As entidades = bd.entidades.FirstOrDefault(Function(x) x.idEntidad <> ra.idEntidad AndAlso x.DocumentoIdentidad = ra.DocumentoIdentidad AndAlso x.idEmpresa = bdFactu.db.Utilidades.EmpresaActual.idEmpresa)
            ' The same document with the same company name is always a duplicate. With a different
            ' name the user may confirm it as a branch, and answering No blocks the save.
            If entidad IsNot Nothing AndAlso entidad.RazonSocial = ra.RazonSocial Then
                htmensajeserror.Add("ALMACENAR-ENTIDAD_DUPLICADA", "Entidad Duplicada")
            ElseIf entidad IsNot Nothing Then
                If DXMessageBox.Show("Ya existe una entidad con el mismo NIF (" & entidad.RazonSocial & ") ¿Desea añadir de todas formas ya que es una sucursal?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                    htmensajeserror.Add("ALMACENAR-ENTIDAD_DUPLICADA", "Entidad Duplicada")
                End If
            End If
        End If

        If htmensajeserror.Count > 0 Then
            MensajesError = htmensajeserror
            Cancelar = True
        End If
    End Sub
End Class
