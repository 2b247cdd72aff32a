/*
 * Holds named connection settings and turns one of them into a semicolon-separated key=value
 * connection string. ObtieneConexionDefecto looks the name up in ListaConexiones, picks the host,
 * and runs the stored password through renveVik.crypt.FEncS before inserting it.
 */
using System.Collections.Generic;
using System.Linq;
using System;
 
namespace bdFactu.dbcontext
{
    public class Conexion
    {
        public string Nombre { get; set; }
        public string Servidor { get; set; }
        public int Puerto { get; set; }
        public string Database { get; set; }
        public string Usuario { get; set; }
        public string Contraseña { get; set; }
        public static List<Conexion> ListaConexiones()
        {
            var items = new List<Conexion>();

            items.Add(new Conexion() { Nombre = "Producción", Puerto = 13306, Servidor = "192.168.41.25", Usuario = "usuario_app", Contraseña = "îéÂj,íçLÑ0*B", Database = "lanveDex" });

            return items;
        }

        internal static string ObtieneConexionDefecto(string NombreConexion= "Producción")
        {
            string Conexion;

            try
            {
                Conexion = "";


                var Conexiones = ListaConexiones();

                // First throws if no entry has this name; with the current list, any name other
                // than "Producción" fails, and the catch below rethrows with the same message.
                var Datosconexion = Conexiones.First(x => x.Nombre == NombreConexion);

                var Servidor = "";
                // On the machine named SERVIDOR-TS, compared case-insensitively through ToUpper,
                // the database is reached via localhost instead of the configured server.
                if (Environment.MachineName.ToUpper() == "SERVIDOR-TS")
                    Servidor = "localhost";
                else
                {
                    Servidor = Datosconexion.Servidor;
                }
                // The trailing Conexion is still empty here, so the string ends with the database
                // name.
                Conexion = "server=" + Servidor + ";pwd=" + renveVik.crypt.FEncS(Datosconexion.Contraseña, "[JO1]", "[JD1]", -875421649L) + ";port=" + Datosconexion.Puerto.ToString() + ";uid=" + Datosconexion.Usuario + ";database=" + Datosconexion.Database + Conexion;

            }
            catch (Exception e)
            {

                throw new Exception(e.Message, e);
            }

            return Conexion;
        }


    }
}
