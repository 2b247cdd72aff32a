' Dialog that asks for a single value: the constructor sets the label, default text, optional
' length limit, width and mask, and Accept copies the edited value into Valor.
Imports System.Windows

Public Class tsInputBox
    Public Property Valor
    Private Sub tsInputBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        Me.DialogResult = True
        ' Still runs after setting DialogResult, so a caller reading Valor once the dialog closes
        ' gets the edited value.
        Valor = teValor.EditValue

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)

        Me.DialogResult = False
        Me.Close()

    End Sub

    Public Sub New(Rotulo As String, ValorDefecto As String, Optional LongitudMaxima As Integer = 0, Optional AnchoVentana As Integer = 0, Optional TipoNumerico As Boolean = False, Optional Mascara As String = "")
        InitializeComponent()
        liRotulo.Label = Rotulo
        teValor.EditValue = ValorDefecto
        If LongitudMaxima > 0 Then
            teValor.MaxLength = LongitudMaxima
        End If
        If AnchoVentana > 0 Then
            Width = AnchoVentana
        End If
        If TipoNumerico Then
            teValor.MaskType = DevExpress.Xpf.Editors.MaskType.Numeric
        End If
        teValor.Mask = Mascara
    End Sub

End Class
