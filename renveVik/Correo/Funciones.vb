Imports System.IO
Imports System.Net
Imports System.Net.Mail

Namespace Correo
Public Class Funciones
    ''' <summary>
    ''' Sends an e-mail through SMTP. destino, cc and cco take several addresses separated by ";" or
    ''' ",". The sender is the address shown as the origin; when it is empty the user is used.
    ''' With ssl, STARTTLS is used.
    ''' </summary>
    Public Shared Sub EnviaCorreo(servidor As String, usuario As String, destino As String, asunto As String, mensaje As String, adjuntos As List(Of FicheroAdjunto), cc As String, cco As String, remitente As String, password As String, puerto As Integer, ssl As Boolean)
        Using correo As New MailMessage()
            correo.From = New MailAddress(If(String.IsNullOrWhiteSpace(remitente), usuario, remitente))
            correo.To.Add(destino.Replace(";", ","))
            If Not String.IsNullOrWhiteSpace(cc) Then correo.CC.Add(cc.Replace(";", ","))
            If Not String.IsNullOrWhiteSpace(cco) Then correo.Bcc.Add(cco.Replace(";", ","))
            correo.Subject = asunto
            correo.Body = mensaje
            If adjuntos IsNot Nothing Then
                For Each a In adjuntos
                    ' The bytes are sent when there are any; otherwise the file at Ruta.
                    If a.Fichero IsNot Nothing Then
                        correo.Attachments.Add(New Attachment(New MemoryStream(a.Fichero), a.NombreFichero))
                    Else
                        correo.Attachments.Add(New Attachment(a.Ruta))
                    End If
                Next
            End If
            Using smtp As New SmtpClient(servidor, puerto)
                smtp.EnableSsl = ssl
                If Not String.IsNullOrEmpty(usuario) Then smtp.Credentials = New NetworkCredential(usuario, password)
                smtp.Send(correo)
            End Using
        End Using
    End Sub
End Class
End Namespace
