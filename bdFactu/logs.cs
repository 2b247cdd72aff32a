using System;
using rennoNo8.Extensiones;
using PropertyChanged;

namespace bdFactu.db
{
    /// <summary>
    /// Registros de la aplicación. Con control de usuarios integrado.
    /// </summary>
    [AddINotifyPropertyChangedInterface]
    public class logs
    {
        public int idLog { get; set; }

        public string Tabla { get; set; }

        /// <summary>
        /// Campo de los logs que indica la aplicación que escribe en los logs de la base de datos. Con esto se controla que no se sobreescriben los logs de otros programas
        /// con la misma base de datos.
        /// </summary>
        public string Aplicacion { get; set; } = null;

        public int id { get; set; }

        public string Usuario { get; set; }

        public string ip { get; set; }

        public DateTime? FechaHora { get; set; }

        public string Log { get; set; }

        public int? idConexion { get; set; }

        public double? idTimeStamp { get; set; }

        public string Tipo { get; set; }

        public int? idRelacionado { get; set; }

        public string VersionPrograma { get; set; }

        public bool? SuperUsuario { get; set; }

        /// <summary>
        /// Añade un registro de tipo log en la tabla de logs de la base de datos.
        /// </summary>
        /// <param name="bd">Contexto de la BD FacturaSc.</param>
        /// <param name="Tabla">Tabla que sufre el registro.</param>
        /// <param name="aplicacion">Aplicación que escribe en el registro de logs.</param>
        /// <param name="id">Id del registro afectado por la operación.</param>
        /// <param name="idrelacionado">Id de otra tabla relacionada con la operación (por ejemplo, clientes cuando es una expedición,a veces se designa con -1 
        /// lo cual significa que no es relacionado y no establece la relación).</param>
        /// <param name="Tipo">Tipo de operación desarrollada.</param>
        /// <param name="Log">Log o mensaje descriptivo de la operación.</param>
        /// <param name="SuperUsuario">Indica si la operación la ha hecho un superusuario activando y desactivando el campo en las operaciones correspondientes, de forma que se refleje en este log.</param>
        /// <returns>Id del log generado.</returns>
        public static int GeneraLog(tscFactu bd, string Tabla, string aplicacion, int id, int? idrelacionado, string Tipo, string Log,bool SuperUsuario)
        {
            // FechaHora comes from the database clock while idTimeStamp comes from local machine
            // ticks, so the two can disagree. Usuario and VersionPrograma come from static
            // settings, not from the caller. idrelacionado is stored as given, including -1 or
            // null.
            logs l = new logs
            {
                Aplicacion = aplicacion,
                Tabla = Tabla,
                Log = Log,
                id = id,
                idRelacionado = idrelacionado,
                ip = bd.ip,
                FechaHora =bd.AhoraMySql(),
                Tipo = Tipo,
                Usuario = Utilidades.Usuario,
                idTimeStamp = DateTime.Now.Ticks,
                VersionPrograma = Utilidades.VersionPrograma,
                SuperUsuario= SuperUsuario,
            };
            // SaveChanges writes every pending change tracked by bd, not only this entry. It must
            // run before the return so the database-generated idLog is filled in.
            bd.logs.Add(l);
            bd.SaveChanges();
            // If saving fails, the exception propagates and no id is returned.
            return l.idLog;
        }

    }
}
