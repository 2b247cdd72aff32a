/*
 * Checks two ways the library sends mail: queuing a mail row whose attachment is stored as a file
 * row, and logging an error both to a monthly file and by SMTP. The first test writes through one
 * context and reads back through a second, so the assertions see what reached the database. The
 * second starts an in-process netDumbster SMTP server on a random loopback port and points
 * LANVEDEX_SMTP and a fresh temporary log directory at it.
 */
using bdFactu.db;
using netDumbster.smtp;
using renveVik.Enumeraciones;
using Xunit;

namespace bdFactu.Tests;

public class CorreoTests
{
    /// <summary>GeneraRegistroCorreon queues a mail of the account with its attachment as a file of type TIPFIC.ADJCOR.</summary>
    [Fact]
    public void GeneraRegistroCorreon_ConAdjunto()
    {
        // The random suffix makes the subject unique, so the Single lookup below finds this run's
        // mail in the shared database.
        string asunto = "ASUNTO " + Datos.Sufijo();
        using (var bd = tscFactu.NuevoContexto())
        {
            var cuenta = bd.cuentascorreo.First(x => x.Codigo == "DEFECTO");
            correos.GeneraRegistroCorreon(bd, asunto, "Cuerpo", cuenta, "cliente@destino.example", "", "", new byte[] { 1, 2, 3 }, "adjunto.pdf", null, "PRUEBAS");
        }
        using var otro = tscFactu.NuevoContexto();
        var c = otro.correos.Single(x => x.Asunto == asunto);
        Assert.Equal(("facturacion@lanvedex.example", "cliente@destino.example", "PRUEBAS"), (c.Remitente, c.Destinatario, c.CodigoAplicacion));
        Assert.Equal(new byte[] { 1, 2, 3 }, c.idFicheroAdjuntoNavigation.Fichero);
        Assert.Equal("adjunto.pdf", c.FicheroAdjunto);
        Assert.Equal("TIPFIC.ADJCOR", c.idFicheroAdjuntoNavigation.idTipoNavigation.Codigo);
    }

    /// <summary>
    /// An error goes to the monthly Errores file and by mail to the server that LANVEDEX_SMTP names;
    /// an information entry goes only to the Log file.
    /// </summary>
    [Fact]
    public void AñadeLog_FicheroYCorreoDeErrores()
    {
        // A random port on loopback keeps the server from clashing with anything else listening on
        // the machine.
        using var servidor = Configuration.Configure().WithAddress(System.Net.IPAddress.Loopback).WithRandomPort().Build();
        // LANVEDEX_SMTP takes host:port, so the error mail goes to this test server.
        Environment.SetEnvironmentVariable("LANVEDEX_SMTP", "127.0.0.1:" + servidor.Configuration.Port);
        // A directory unique to this run, so the Single file lookups below see only the files this
        // test wrote.
        Utilidades.DirectorioLogs = Path.Combine(Path.GetTempPath(), "lanvedex-logs-" + Datos.Sufijo()) + Path.DirectorySeparatorChar;
        Utilidades.VersionPrograma = "1.0-test";
        try
        {
            Utilidades.AñadeLog(TipoLog.Error, "Fallo al guardar", "No se pudo guardar", new InvalidOperationException("detalle"));
            Utilidades.AñadeLog(TipoLog.Informacion, "Inicio", "Programa iniciado");
            // Assert.Single fails if the information entry also sent a mail.
            var m = Assert.Single(servidor.ReceivedEmail);
            Assert.Equal("Error lanveDex. . Version:1.0-test. Fallo al guardar", m.Subject);
            Assert.Equal("soporte@errores.example", Assert.Single(m.ToAddresses).Address);
            string errores = File.ReadAllText(Directory.GetFiles(Utilidades.DirectorioLogs, "Errores-*.txt").Single());
            Assert.Contains("No se pudo guardar", errores);
            Assert.Contains("detalle", errores);
            Assert.Contains("Programa iniciado", File.ReadAllText(Directory.GetFiles(Utilidades.DirectorioLogs, "Log-*.txt").Single()));
        }
        finally
        {
            // Cleared in finally so that later tests in the same process don't send to this server
            // after it is disposed.
            Environment.SetEnvironmentVariable("LANVEDEX_SMTP", null);
        }
    }
}
