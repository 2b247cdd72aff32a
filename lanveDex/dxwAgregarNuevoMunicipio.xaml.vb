' Dialog that turns a postal code and a typed municipality name into a municipality code. It opens
' its own context in the constructor. Typing a five-character code shows the matching province
' name. Accept checks the length again, looks up the province and requires a name, then asks
' db.municipios.ObtieneCodigoMunicipioMasCoincidente for the closest code. The validated postal
' code and the result are left in the Friend fields for the caller after DialogResult True. Failed
' checks throw, are logged and shown, and leave the dialog open. Nothing is saved here.
Imports System.Windows
Imports bdFactu
Imports renveVik.Extensiones

Public Class dxwAgregarNuevoMunicipio
    Friend _CodigoPostal As String
    Friend _CodigoMunicipio As String
    Dim bd As tscFactu

    Private Sub dxwAgregarNuevoMunicipio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teCodigoPostal.Focus()
    End Sub

    Public Sub New(ByVal CodigoPostal As String)

        ' Llamada necesaria para inicializar el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        bd = tscFactu.NuevoContexto("", True, False, False, "")
        _CodigoPostal = CodigoPostal
        ' bd is created before this assignment because the value-changed handler reads
        ' bd.provincias.
        teCodigoPostal.EditValue = CodigoPostal

    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Me.teMunicipio.EditValue IsNot Nothing AndAlso teCodigoPostal.EditValue IsNot Nothing Then
                ' The edited code replaces the one passed in, so the caller reads the value the
                ' user confirmed.
                _CodigoPostal = CType(Me.teCodigoPostal.EditValue, String)

                ' Only the length is checked: "2800" is rejected, but any five characters pass on
                ' to the province lookup.
                If _CodigoPostal.Length <> 5 Then Throw New Exception("El código postal es erróneo")

                Dim CodigoProvincia As String = _CodigoPostal.Substring(0, 2)

                Dim Provincia As db.provincias = bd.provincias.FirstOrDefault(Function(x) x.CodigoProvincia = CodigoProvincia)
                If Provincia Is Nothing Then Throw New Exception("El código postal no pertenece a ninguna provincia")

                Dim NombreMunicipio As String = CType(Me.teMunicipio.EditValue, String)
                If NombreMunicipio.NothingAVacio = "" Then Throw New Exception("El municipio es obligatorio")

                ' The result is stored for the caller to read once the dialog closes with True.
                _CodigoMunicipio = db.municipios.ObtieneCodigoMunicipioMasCoincidente(bd, _CodigoPostal, NombreMunicipio)

                Me.DialogResult = True
                Me.Close()
            Else
                ' This path is taken when either field has no value, and the dialog stays open.
                DevExpress.Xpf.Core.DXMessageBox.Show("El codigo postal y el municipio son obligatorios", "Atención")
            End If
        Catch ex As Exception
            ErrorNoControladoAp("dxwagregarnuevomunicipio_aceptar_click", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub teCodigoPostal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teCodigoPostal.EditValueChanged
        Dim s As String = CType(teCodigoPostal.EditValue, String)

        ' Only a five-character value looks up a province; shorter or longer input clears the
        ' province field.
        If s IsNot Nothing AndAlso s.Length = 5 Then
            Dim CodigoProvincia As String = s.Substring(0, 2)
            Dim Provincia As db.provincias = bd.provincias.FirstOrDefault(Function(x) x.CodigoProvincia = CodigoProvincia)
            If Provincia IsNot Nothing Then
                cbProvincia.EditValue = Provincia.Nombre
            Else
                cbProvincia.EditValue = ""
            End If
        Else
            cbProvincia.EditValue = ""
        End If
    End Sub
End Class
