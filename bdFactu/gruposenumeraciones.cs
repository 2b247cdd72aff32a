/*
 * Entity for one group of enumeration entries, with a hidden flag; the attribute makes its
 * property setters raise change notifications.
 */
using System.Collections.Generic;
using PropertyChanged;

namespace bdFactu.db;

[AddINotifyPropertyChangedInterface]
public class gruposenumeraciones
{
    public int idGrupoEnumeracion { get; set; }

    public string Grupo { get; set; } = null;

    public string Descripcion { get; set; }

    public bool Oculto { get; set; }

    /// <summary>
    /// Starts as an empty list on each new instance.
    /// </summary>
    public virtual ICollection<enumeraciones> enumeraciones { get; set; } = new List<enumeraciones>();
}
