/*
 * Records application events in monthly text files and, for errors and warnings, also mails them
 * to a support address before writing them. AñadeLog builds the subject and message and picks the
 * file; it then hands the final text to Anadelogtxt, which appends one timestamped line. Both
 * methods read the shared static DirectorioLogs and the SMTP setting, and AñadeLog also reads
 * VersionPrograma and el. Failures in either method are turned into another file entry or mail
 * rather than thrown to the caller.
 */
using System;
using System.IO;
using renveVik.Correo;
using renveVik.Enumeraciones;
using System.Diagnostics;

namespace bdFactu.db
{
    public class Utilidades
    {
        /// <summary>
        /// Inserted into every error and warning subject and body, so it should be set before
        /// logging starts.
        /// </summary>
        public static String VersionPrograma { get; set; }
        //Propiedad con la empresa que actualmente está activa en la aplicación
        public static bdFactu.db.empresas EmpresaActual;
        //Usuario de la aplicación
        public static String Usuario;
        //Id del usuario actual
        public static int idUsuario;
        //Usuario actual con su información asociada
        public static bdFactu.db.usuarios UsuarioActual;

        /// <summary>
        /// Serializes every AñadeLog call, so concurrent threads never interleave writes or collide
        /// while opening the same monthly file.
        /// </summary>
        static object oBloqueoLog = new object();
        /// <summary>
        /// Optional; exception entries go to the event log only when this has been assigned.
        /// </summary>
        public static EventLog el;
        /// <summary>
        /// Concatenated directly with file names, so it needs a trailing separator.
        /// </summary>
        public static string DirectorioLogs;
        // Server of the error mail as "servidor:puerto[:ssl]"; LANVEDEX_SMTP points it elsewhere, such as this machine.
        static String[] ServidorErrores => (Environment.GetEnvironmentVariable("LANVEDEX_SMTP") ?? "smtp.gmail.com:587:ssl").Split(':');



        public static void AñadeLog(TipoLog Tipo, String Asunto, String Mensaje, Exception e = null)
        {
            lock (oBloqueoLog)
            {
                String FicheroLog = DirectorioLogs + "Log-" + DateTime.Now.Year.ToString() + DateTime.Now.Month.ToString() + ".txt";

                try
                {
                    if (e != null)
                    {
                        // The event log gets only the outer exception's message and stack trace.
                        if (el != null) el.WriteEntry(e.Message + "\r\n" + e.StackTrace, EventLogEntryType.Error);
                        String trazaExc = "Tipo excepción: " + e.ToString() + "\r\n";
                        Exception tr = e;
                        // Walks the whole InnerException chain so nested stack traces are kept,
                        // appending one per level.
                        do
                        {
                            trazaExc += tr.StackTrace + "\r\n";
                            tr = tr.InnerException;
                        } while (tr != null);
                        if (!String.IsNullOrEmpty(trazaExc))
                            Mensaje += "\r\nStackTrace: " + trazaExc;
                    }
                    switch (Tipo)
                    {
                        case TipoLog.Error:
                        case TipoLog.Advertencia:
                            // Errors and warnings share the mail step below; only errors switch to
                            // the Errores- file.
                            if (Tipo == TipoLog.Error)
                            {
                                FicheroLog = DirectorioLogs + "Errores-" + DateTime.Now.Year.ToString() + DateTime.Now.Month.ToString().PadLeft(2, '0') + ".txt";
                                Asunto = "Error lanveDex. . Version:" + VersionPrograma + ". " + Asunto;
                                Mensaje = "Error lanveDex. " + System.DateTime.Now.ToString("yyyy-MM-dd hh:mm:ss") + " Enviado desde " + System.Environment.MachineName + ". Version:" + VersionPrograma + ". Mensaje: " + Mensaje;
                            }
                            else
                            {
                                Asunto = "Advertencia lanveDex. . Version:" + VersionPrograma + ". " + Asunto;
                                Mensaje = "Advertencia lanveDex. " + System.DateTime.Now.ToString("yyyy-MM-dd hh:mm:ss") + " Enviado desde " + System.Environment.MachineName + ". Version:" + VersionPrograma + ". " + Mensaje;
                            }
                            String correoDestinoErrores = "soporte@errores.example";
                            String servidorCorreoErrores = ServidorErrores[0];
                            String usuarioCorreoErrores = "alertas@avisos.example";
                            // A send failure throws here, before the entry is written, so the
                            // message ends up in the catch branch's file instead.
                            Funciones.EnviaCorreo(servidorCorreoErrores, usuarioCorreoErrores, correoDestinoErrores, Asunto, Mensaje, null, "", "", usuarioCorreoErrores, "<SMTP_PASSWORD>", int.Parse(ServidorErrores[1]), ServidorErrores.Length > 2);
                            break;

                        // Other log types skip mail and go only to the text file.
                        default:
                            break;
                    }
                    Anadelogtxt(Mensaje + " --- " + e?.StackTrace, FicheroLog);
                }
                catch (Exception er)
                {
                    // Falls back to an Errores subfolder, recording both the original message and
                    // why logging failed.
                    FicheroLog = DirectorioLogs + "Errores\\" + "Errores-" + DateTime.Now.Year.ToString() + DateTime.Now.Month.ToString().PadLeft(2, '0') + ".txt";
                    if (e != null)
                        Mensaje += " --- " + e.StackTrace;
                    Anadelogtxt(Mensaje + " ---" + er.Message + " --- " + er.StackTrace, FicheroLog);
                }
            }

        }

        /// <summary>
        /// Método que crea un log con el nombre en FicheroLog;
        /// </summary>
        /// <param name="Mensaje">Mensaje a escribir en el log</param>
        public static void Anadelogtxt(String Mensaje, String FicheroLog)
        {
            StreamWriter swFlujo = null;
            try
            {
                // Flattens line breaks so each entry stays on one line of the file.
                Mensaje = Mensaje.Replace("\r\n", "---");
                if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(FicheroLog)))
                    renveVik.Utilidades.CreaEstructuraDirectorio(System.IO.Path.GetDirectoryName(FicheroLog));

                if (System.IO.File.Exists(FicheroLog))
                {
                    swFlujo = System.IO.File.AppendText(FicheroLog);
                }
                else
                {
                    swFlujo = System.IO.File.CreateText(FicheroLog);
                }
                // Prefixes each line with the time, working set and private memory, each padded to
                // 20 characters so the columns line up.
                Mensaje = DateTime.Now.ToString() + "|Ws: " + System.Diagnostics.Process.GetCurrentProcess().WorkingSet64.ToString().PadLeft(20) +
                " PMS: " + System.Diagnostics.Process.GetCurrentProcess().PrivateMemorySize64.ToString().PadLeft(20) + "|" + Mensaje;
                swFlujo.WriteLine(Mensaje);
            }
            catch (Exception ex)
            {
                // When the file cannot be written, the failure is mailed instead; the empty inner
                // catch drops any mail error, so logging never throws.
                try
                {
                    String correoDestinoErrores = "soporte@errores.example";
                    String servidorCorreoErrores = ServidorErrores[0];
                    String usuarioCorreoErrores = "alertas@avisos.example";
                    Funciones.EnviaCorreo(servidorCorreoErrores, usuarioCorreoErrores, correoDestinoErrores, "Error Anadelogtxt. " + Mensaje, Environment.MachineName + ".- " + ex.Message + "\r\n" + ex.StackTrace + "\r\n" + ex.Source, null, "", "", usuarioCorreoErrores, "<SMTP_PASSWORD>", int.Parse(ServidorErrores[1]), ServidorErrores.Length > 2);
                }
                catch (Exception ecorreo) { }
            }
            finally
            {
                try
                {
                    // If opening failed, swFlujo is still null; the empty catch absorbs the
                    // resulting exception.
                    swFlujo.Close();
                }
                catch { }
            }
        }
    }
}
