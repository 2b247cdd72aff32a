/*
 * Stores a configuration byte array under a required code.
 */
using System.ComponentModel;

namespace bdFactu.db;

public partial class ficherosconfiguracion : INotifyPropertyChanged
{
    public int idFicheroConfiguracion { get; set; }

    /// <summary>
    /// This is nullable, so a row may have no idUsuario.
    /// </summary>
    public int? idUsuario { get; set; }

    public string Codigo { get; set; } = null!;

    public byte[]? Configuracion { get; set; }

    public string? Descripcion { get; set; }
}
