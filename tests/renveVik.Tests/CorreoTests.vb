Imports netDumbster.smtp

Public Class CorreoTests

    <Fact>
    Public Sub EnviaCorreo_entrega_al_servidor_SMTP()
        ' netDumbster runs an SMTP server on a free loopback port. Its port is passed to
        ' EnviaCorreo so that the message stays on this machine.
        Using servidor = Configuration.Configure().WithAddress(Net.IPAddress.Loopback).WithRandomPort().Build()
            Dim adjunto As New Correo.FicheroAdjunto With {.NombreFichero = "factura.txt", .Fichero = Text.Encoding.UTF8.GetBytes("contenido")}
            ' Recipients separated by "; " must arrive as two separate To addresses.
            Correo.Funciones.EnviaCorreo("127.0.0.1", "", "cliente@destino.example; otro@destino.example", "Factura 1", "Adjunto factura", New List(Of Correo.FicheroAdjunto) From {adjunto}, "copia@destino.example", "", "avisos@empresa.example", "", servidor.Configuration.Port, False)
            Dim m = Assert.Single(servidor.ReceivedEmail)
            Assert.Equal("Factura 1", m.Subject)
            Assert.Equal({"cliente@destino.example", "otro@destino.example"}, m.ToAddresses.Select(Function(x) x.Address))
            Assert.Equal("copia@destino.example", Assert.Single(m.CcAddresses).Address)
            Assert.Equal("avisos@empresa.example", m.FromAddress.Address)
            ' The attachment's file name must appear in the header of one of the message parts.
            Assert.Contains(m.MessageParts, Function(p) p.HeaderData.Contains("factura.txt"))
        End Using
    End Sub

End Class
