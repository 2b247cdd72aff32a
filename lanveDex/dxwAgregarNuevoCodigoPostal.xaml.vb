' Dialog that stores a new postal code under a municipality the user picks. The constructor keeps
' the code and the caller's context, and Loaded uses the code's first two characters to show the
' province name and fill the municipality combo with that province's municipalities, sorted by
' name. Accept adds a codigospostales row to the same context and saves, closing with DialogResult
' True. Cancel closes with False. Errors are logged and shown, and the window stays open.
Imports System.Windows
Imports bdFactu

Public Class dxwAgregarNuevoCodigoPostal
    Friend _CodigoPostal As String
    Private _bd As tscFactu


    Private Sub dxwAgregarNuevoCodigoPostal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teCodigoPostal.EditValue = _CodigoPostal
        ' The postal code must have at least two characters; for example "28001" gives the
        ' province prefix "28".
        Dim CodigoProvincia As String = _CodigoPostal.Substring(0, 2)
        ' First requires a matching province, so a prefix with no province makes loading throw.
        teProvincia.EditValue = _bd.provincias.First(Function(x) x.CodigoProvincia = CodigoProvincia).Nombre
        Me.cbMunicipio.ItemsSource = _bd.municipios.Where(Function(x) x.CodigoProvincia = CodigoProvincia).OrderBy(Function(x) x.Nombre).ToList
        Me.cbMunicipio.Focus()
    End Sub

    Public Sub New(ByVal CodigoPostal As String, ByVal bd As tscFactu)

        _CodigoPostal = CodigoPostal
        _bd = bd

        ' Llamada necesaria para inicializar el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        EscalaVentana(Me, Me.grid.LayoutTransform)

    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Me.cbMunicipio.EditValue Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El municipio es obligatorio")
                Exit Sub
            End If
            Dim CodigoMunicipio As String = ""
            ' The combo's edit value is taken as the municipality code that the new row links to.
            If Me.cbMunicipio.EditValue IsNot Nothing Then CodigoMunicipio = CType(Me.cbMunicipio.EditValue, String)
            Dim DescripcionAdicional As String = ""
            If Me.teDescripcionAdicional.EditValue IsNot Nothing Then DescripcionAdicional = CType(Me.teDescripcionAdicional.EditValue, String)

            Dim x As New db.codigospostales
            With x
                .CodigoMunicipio = CodigoMunicipio
                .CodigoPostal = _CodigoPostal
                .DescripcionAdicional = DescripcionAdicional
            End With
            _bd.codigospostales.Add(x)
            ' Saving goes through the context passed in by the caller, so the new row is also
            ' tracked there.
            _bd.GuardarCambios()
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            ' On any failure DialogResult is never set, so the user can correct the input and try
            ' again.
            GeneraRegistroCorreoExcepcion(Nothing, ex, "dxwAgregarNuevoCodigoPostal.btAceptar_Click", Nothing)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
