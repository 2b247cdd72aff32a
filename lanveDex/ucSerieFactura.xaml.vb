' Form for creating and editing one invoice series, driven by the overrides its base class calls.
' ObtieneBD creates the context stored in bd, and every query here reads bd, so that call must
' come first. The constructor stores an optional series id. EstableceDCPrincipal uses that id to
' either build a new record for the current company or load the existing one, and binds it as
' DataContext. Save is vetoed when the series code repeats within the company or the digit count
' is out of range. After a save, the saved id is kept so the next load edits that record. Delete
' is vetoed while invoices use the series.
Imports DevExpress.Xpf.Bars
Imports bdFactu
Imports zalveVik
Imports renveVik
Imports bdFactu.db
Imports Permisos = renveVik.Permisos

Public Class ucSerieFactura
    Inherits quataLio
    Private bd As tscFactu
    ''' <summary>
    ''' Nothing means the form works on a new record; it is set by the constructor and again after
    ''' each save.
    ''' </summary>
    Private _idSerie As Integer?
    Private ra As db.seriesfacturas

    Public Overrides Sub Cargado()
        Me.Tipo_ucControlBusqueda = GetType(ucSeriesFacturas)
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' A new record is bound to the current company, and _idSerie is cleared so reloads stay in
        ' new mode until a save.
        If FuerzaNuevo OrElse Not _idSerie.HasValue Then
            ra = New db.seriesfacturas
            ra.idEmpresa = db.Utilidades.EmpresaActual.idEmpresa
            Me.DataContext = ra
            _idSerie = Nothing
            EstableceDCPrincipal = EstadosAplicacion.Nuevo
        Else
            ' First throws if no series has this id.
            ra = bd.seriesfacturas.First(Function(x) x.idSerieFactura = _idSerie.Value)
            EstableceDCPrincipal = EstadosAplicacion.Editando
        End If
        Me.DataContext = ra
    End Function
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Each combo lists enumeraciones rows of one group code, while cbTipo lists the series
        ' type enum sorted by description.
        cbTipo.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(db.seriesfacturas.TipoSerieFacturaEnum)).OrderBy(Function(x) x.Descripcion)
        cbTVF.ItemsSource = bd.enumeraciones.Where(Function(x) x.idGrupoEnumeracionNavigation.Grupo = "TFVF").ToList
        cbTT.ItemsSource = bd.enumeraciones.Where(Function(x) x.idGrupoEnumeracionNavigation.Grupo = "TTVF").ToList
        cbCOE.ItemsSource = bd.enumeraciones.Where(Function(x) x.idGrupoEnumeracionNavigation.Grupo = "COOEVF").ToList
        ' ToList loads every series before sorting, so the ordering by CodigoDescripcion runs in
        ' memory; the list is not filtered by company.
        cbSerieR.ItemsSource = bd.seriesfacturas.ToList.OrderBy(Function(x) x.CodigoDescripcion).ToList
    End Sub
    Public Overrides Sub EstableceTitulo()
        ' The tag "Serie.<code>" matches the value returned by idRegistroAplicacionActual.
        If Estado = EstadosAplicacion.Editando Then
            Me.docpanel.Caption = "Serie " & ra.Serie
            Me.docpanel.Tag = "Serie." & ra.Serie.ToString
        Else
            Me.docpanel.Caption = "Serie nueva"
            Me.docpanel.Tag = "Serie.Nuevo"
        End If
    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Select Case Estado
                Case EstadosAplicacion.Nuevo
                    Return "Serie.Nuevo"
                Case Else
                    Return "Serie." & ra.Serie.ToString
            End Select
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "seriesfacturas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Serie"
        End Get
    End Property
    Public Overrides Function ObtieneBD() As ItsContexto
        ' A fresh context is created on each call and replaces bd.
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As Permisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", db.Utilidades.idUsuario)
    End Function
    Public Sub New(Optional idSerie As Integer? = Nothing)
        InitializeComponent()
        _idSerie = idSerie
    End Sub
    Private Sub ucSerie_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles MyBase.AntesGuardar
        Dim mensajes As New Hashtable
        If Estado = EstadosAplicacion.Editando OrElse Estado = EstadosAplicacion.Nuevo Then
            ' The record's own id is excluded, so re-saving it unchanged passes. For example, if
            ' series "A" has id 5 in this company, saving id 5 as "A" is allowed, but any other
            ' record using "A" fails.
            If bd.seriesfacturas.Any(Function(x) x.idSerieFactura <> Me.ra.idSerieFactura AndAlso x.idEmpresa = db.Utilidades.EmpresaActual.idEmpresa AndAlso x.Serie = Me.ra.Serie) Then
                mensajes.Add("ALMACENAR-SERIE_YA_EXISTENTE", "Ya existe esa serie de factura.")
            End If
            ' The range is inclusive: 3 and 18 pass, while 2 and 19 fail. Both errors can be
            ' reported together.
            If ra.NumeroDigitos > 18 Or ra.NumeroDigitos < 3 Then
                mensajes.Add("ALMACENAR-NUMERO_DIGITOS_INVÁLIDOS", "Los nº de dígitos deben estar entre 3 y 18")
            End If
        End If
        If mensajes.Count > 0 Then
            MensajesError = mensajes
            Cancelar = True
        End If
    End Sub

    Private Sub ucSerie_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles MyBase.DespuesGuardar
        Dim s As seriesfacturas = Me.DataContext
        ' Reads the id back from the bound record, so the next EstableceDCPrincipal takes the edit
        ' branch.
        _idSerie = s.idSerieFactura
    End Sub
    Private Sub ucSerieFactura_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByRef OmitirPreguntaContinuar As Boolean) Handles MyBase.AntesEliminar
        Dim mensajes As New Hashtable
        ' Any invoice referencing this series blocks deletion.
        If bd.facturas.Any(Function(x) x.idSerieFactura = Me.ra.idSerieFactura) Then
            mensajes.Add("ALMACENAR-SERIE_CON_FACTURAS", "No se puede eliminar una serie si ya tiene facturas.")
        End If
        If mensajes.Count > 0 Then
            MensajesError = mensajes
            Cancelar = True
        End If
    End Sub
End Class
