' Provides the editor for one almacenes record and the grid of its stocks, plugged into the
' quataLio base through overrides and handled events. ObtieneBD creates the shared context bd, and
' EstableceDCPrincipal uses it to load an existing row or start a new one; it then binds the
' control and grid. Field validation checks email and postal code, and may open dialogs that pick
' or add codigospostales rows and set CodigoMunicipio. Before a save the current company is
' stamped on the record, and after a save the new id is kept so later loads edit that row.
Imports System.Linq.Dynamic.Core
Imports bdFactu
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports Permisos = renveVik.Permisos
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.Xpf.Grid
Imports renveVik
Imports renveVik.Extensiones
Imports System.Windows.Threading
Imports bdFactu.dbcontext
Imports DevExpress.Xpf.Docking
Imports System.Windows
Imports renveVik.tsXMLsitun
Imports System.Xml.Serialization
Imports zalveVik
Imports System.IO.Packaging
Imports DevExpress
Imports DevExpress.Pdf
Imports DevExpress.Spreadsheet

Public Class ucAlmacen
    Inherits quataLio
    ''' <summary>
    ''' Assigned only in ObtieneBD, so every method that queries bd relies on that call having run
    ''' first.
    ''' </summary>
    Private bd As tscFactu
    Friend _idAlmacen As Integer?
    Private ra As almacenes

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim resultado As EstadosAplicacion
        ' Starts a blank record when the state is Nuevo, when no id is known, or when FuerzaNuevo
        ' is set; otherwise it loads the row for _idAlmacen.
        If Not (Estado <> EstadosAplicacion.Nuevo AndAlso _idAlmacen IsNot Nothing) OrElse FuerzaNuevo Then
            Me.ra = New almacenes
            Me.DataContext = ra
            _idAlmacen = Nothing
            resultado = EstadosAplicacion.Nuevo
        Else
            ' First throws if no row has that id, so a stale _idAlmacen fails here rather than
            ' returning an empty record.
            Me.ra = bd.almacenes.First(Function(x) x.idAlmacen = _idAlmacen.Value)
            resultado = EstadosAplicacion.Editando
        End If
        Me.DataContext = ra
        ' The stocks grid shows the record's own collection, so a new record shows whatever its
        ' stocks collection starts with.
        gcProductos.ItemsSource = ra.stocks
        Return resultado
    End Function

    Public Overrides Function ObtieneBD() As renveVik.ItsContexto
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "almacenes"
        End Get
    End Property

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then
                Return "Almacen.Nuevo"
            Else
                ' Produces the same "Almacen.<id>" key that EstableceTitulo writes to the panel
                ' Tag, e.g. id 7 gives "Almacen.7".
                Return "Almacen" & "." & DirectCast(DataContext, almacenes).idAlmacen.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Almacén"
        End Get
    End Property
    Public Sub New(Optional idAlmacen As Integer? = Nothing)
        InitializeComponent()
        _idAlmacen = idAlmacen
    End Sub
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        cbTipo.ItemsSource = renveVik.DescripcionValor.EnumADescripcionValor(GetType(almacenes.TipoAlmacenEnum))
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = renveVik.EstadosAplicacion.Editando Then
            With DirectCast(DataContext, almacenes)
                docpanel.Caption = "Almacen " & .Descripcion
                docpanel.Tag = "Almacen" & "." & .idAlmacen.ToString
            End With
        Else
            docpanel.Caption = "Almacen Nuevo"
            docpanel.Tag = "Almacen.Nuevo"
        End If
    End Sub
    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the logged-in user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.idUsuario)
    End Function
    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucAlmacenes)
    End Sub

    Private Sub ucAlmacen_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' FieldName is lower-cased, so the match on "producto" does not depend on the column's
        ' casing.
        Dim Columna As String = Celda.Column.FieldName.ToLower
        Select Case Columna
            Case "producto"
                With DirectCast(gcProductos.CurrentItem, stocks)
                    ' Opens the product editor for the stock row currently selected in the grid.
                    FuncionesDinamicas.AbrirAP(New ucProducto(.idProducto), OtrosParametros)
                End With
        End Select
    End Sub
    Private Sub ucAlmacen_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' Keeping the saved id makes the next EstableceDCPrincipal call reload this row instead of
        ' starting a new one.
        _idAlmacen = ra.idAlmacen
    End Sub

    Private Sub ap_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        Dim pr As PropiedadesTS = sender.parent().propiedadests
        Try
            If pr IsNot Nothing Then
                ' Each field's error is keyed "validando-<NombreCampo>", so the previous error is
                ' cleared before the field is checked again; any exception below re-adds one under
                ' the same key.
                ErroresValidacion.EliminaError("validando-" & pr.NombreCampo)
                Select Case pr.NombreCampo.ToLower
                    Case "calle"

                    Case "email"
                        ' An empty email is accepted; only non-empty values are checked, after
                        ' trimming and lower-casing.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.Trim.ToLower.EsEmailValido Then
                                Throw New Exception("El email es incorrecto")
                            End If

                        End If
                    Case "codigopostal"
                        ' Skips the check when the value is empty or unchanged from the stored
                        ' CodigoPostal, so an existing value is not re-validated and does not
                        ' reopen the dialogs.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> ra.CodigoPostal Then
                            Dim codigo As String = e.Value.ToString
                            If codigo.Length() <> 5 Then
                                Throw New Exception("El código postal no es correcto")
                            End If
                            ' The first two characters must match a provincias code, e.g. "28001"
                            ' is looked up as "28".
                            Dim prvincia As String = codigo.Substring(0, 2)
                            If Not bd.provincias.Any(Function(x) x.CodigoProvincia = prvincia) Then
                                Throw New Exception("El código postal no es correcto")
                            End If
                            Dim ncps = bd.codigospostales.Where(Function(x) x.CodigoPostal = codigo).Count()
                            Select Case ncps
                                Case 0
                                    ' No known row for this code: the user may add one, and the
                                    ' new row is read back to set the municipality. On cancel,
                                    ' ValorOriginalCambiado restores the stored code.
                                    Dim dxw As New dxwAgregarNuevoCodigoPostal(codigo, bd)
                                    If dxw.ShowDialog Then
                                        Dim cp As codigospostales = bd.codigospostales.First(Function(x) x.CodigoPostal = codigo)
                                        ra.CodigoMunicipio = cp.CodigoMunicipio
                                    Else
                                        ValorOriginalCambiado = ra.CodigoPostal
                                        Throw New Exception("El código postal no es correcto")
                                    End If
                                Case 1
                                    Dim cp As codigospostales = bd.codigospostales.First(Function(x) x.CodigoPostal = codigo)
                                    ra.CodigoMunicipio = cp.CodigoMunicipio
                                Case Else
                                    ' Several municipalities share this code, so the user picks
                                    ' one in a dialog.
                                    Dim dcp As New dxwCodigosPostales(bd, codigo)
                                    If dcp.ShowDialog() Then
                                        ra.CodigoMunicipio = dcp.CodigoMunicipio
                                    Else
                                        Throw New Exception("El código postal no es correcto")
                                    End If
                            End Select


                        End If

                End Select


            End If

        Catch ex As Exception
            ' When the field has no properties, the error key is just "validando-".
            ev = New ErrorValidacion("validando-" & If(pr IsNot Nothing, pr.NombreCampo, ""), sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False

        End Try

    End Sub
    Private Sub BeCodigoPostal_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        ' An empty filter opens the picker unfiltered; accepting sets both the municipality and
        ' the postal code.
        Dim dcp As New dxwCodigosPostales(bd, "")
        If dcp.ShowDialog() Then
            ra.CodigoMunicipio = dcp.CodigoMunicipio
            ra.CodigoPostal = dcp.CodigoPostal

        End If
    End Sub

    Private Sub BtCancelarCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        ' Only the municipality is cleared; CodigoPostal keeps its value.
        ra.CodigoMunicipio = ""
    End Sub
    Private Sub ucAlmacen_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        Dim pr As PropiedadesTS = sender.parent().propiedadests
        If pr IsNot Nothing Then
            Select Case pr.NombreCampo.ToLower
                Case "calle"

                Case "email"

                Case "codigopostal"

                    ' After a postal-code edit commits, the record's read-only fields are
                    ' refreshed. The calle and email cases do nothing here.
                    ra.RefrescaCamposSoloLectura()
            End Select
        End If
    End Sub

    Private Sub beCodigoPostal_LostFocus(sender As Object, e As RoutedEventArgs) Handles beCodigoPostal.LostFocus
        ' The key must match NombreCampo spelled "CodigoPostal". The pending error is dropped once
        ' the typed code exists in codigospostales, for example after one of the dialogs added it.
        If ErroresValidacion.Errores.Any(Function(x) x.id = "validando-CodigoPostal") Then
            Dim codigo As String = beCodigoPostal.EditText.ToString
            Dim ExisteCodigo = bd.codigospostales.Any(Function(x) x.CodigoPostal = codigo)
            If ExisteCodigo Then
                ErroresValidacion.EliminaError("validando-CodigoPostal")
            End If

        End If
    End Sub

    Private Sub ucAlmacen_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        ' Runs before every save, so the record always carries the current company's id whatever
        ' was set before.
        ra.idEmpresa = Utilidades.EmpresaActual.idEmpresa
    End Sub


End Class
