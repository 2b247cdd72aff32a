' A modal dialog for editing the fields of an outgoing mail, prefilled from the constructor
' arguments. Loaded copies the stored values into the editors. On accept, the recipient and
' subject are checked, and the edited values are written back to the Friend fields so the caller
' can read them after DialogResult True.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports renveVik.Extensiones

Public Class dxwEnvioCorreo
   Friend _Destinatarios As String
   Friend _CC As String
   Friend _BCC As String
   Friend _Asunto As String
   Friend _Cuerpo As String
   Friend _Adjunto As String

   Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      teDestinatario.Text = _Destinatarios
      teCuerpo.Text = _Cuerpo
      teAdjunto.Text = _Adjunto
      teCopia.Text = _CC
      teCopiaOculta.Text = _BCC
      teAsunto.Text = _Asunto
      teDestinatario.Focus()
   End Sub

   ''' <summary>
   ''' The values are stored before InitializeComponent and shown only when Loaded runs.
   ''' </summary>
   Public Sub New(ByVal Destinatarios As String, CC As String, BCC As String, Asunto As String, Cuerpo As String, Adjunto As String)
      ' Llamada necesaria para diseñador.
      _Destinatarios = Destinatarios
      _CC = CC
      _BCC = BCC
      _Asunto = Asunto
      _Cuerpo = Cuerpo
      _Adjunto = Adjunto

      InitializeComponent()
      EscalaVentana(Me, grid.LayoutTransform)

      ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

   End Sub

   Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
      DialogResult = False
      Close()
   End Sub

   Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
      Try
         ' The recipient, trimmed and lowercased, must pass EsEmailValido as a whole. The subject
         ' must be non-blank after trimming. Copy fields are not checked. On failure the window
         ' stays open.
         If Not teDestinatario.Text.Trim.ToLower.EsEmailValido OrElse teAsunto.Text.Trim = "" Then
            DXMessageBox.Show("El asunto y el destinatario son campos obligatorios")
            Exit Sub
         End If
         ' Only the recipient is normalized; the other fields are kept exactly as typed.
         _Destinatarios = teDestinatario.Text.Trim.ToLower
         _Cuerpo = teCuerpo.Text
         _Adjunto = teAdjunto.Text
         _CC = teCopia.Text
         _BCC = teCopiaOculta.Text
         _Asunto = teAsunto.Text

         DialogResult = True
         Close()
      Catch ex As Exception
         ' The exception is logged with the handler's name before it is shown, and the dialog
         ' stays open.
         GeneraRegistroCorreoExcepcion(Nothing, ex, "dxwEnvioCorreo.btAceptar_Click", Nothing)
         DXMessageBox.Show(ex.Message, "Error")
      End Try
   End Sub
End Class
