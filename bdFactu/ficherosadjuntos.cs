/*
 * Links one ficheros row to one correos row through two required integer keys and their
 * references.
 */
using System.ComponentModel;

namespace bdFactu.db;

public partial class ficherosadjuntos : INotifyPropertyChanged
{
    public int idFicheroAdjunto { get; set; }

    public int idFichero { get; set; }

    public int idCorreo { get; set; }

    /// <summary>
    /// Despite null!, this starts as null until it is loaded or assigned.
    /// </summary>
    public virtual correos idCorreoNavigation { get; set; } = null!;

    public virtual ficheros idFicheroNavigation { get; set; } = null!;
}
