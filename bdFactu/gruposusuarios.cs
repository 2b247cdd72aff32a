/*
 * Entity for a user group, linking it to its users and its authorization records; the attribute
 * makes its setters raise change notifications.
 */
using System.Collections.Generic;
using PropertyChanged;

namespace bdFactu.db;

[AddINotifyPropertyChangedInterface]
public class gruposusuarios
{
    public int idGrupo { get; set; }

    public string Descripcion { get; set; }

    /// <summary>
    /// Both collections start as empty lists on each new instance.
    /// </summary>
    public virtual ICollection<autorizacionesgrupos> autorizacionesgrupos { get; set; } = new List<autorizacionesgrupos>();

    public virtual ICollection<usuarios> usuarios { get; set; } = new List<usuarios>();
}
