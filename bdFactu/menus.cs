/*
 * Entity for one menu entry: display text, help text, an action string, an optional order, an
 * optional parent id, a panel flag and an optional permission.
 */
using PropertyChanged;

namespace bdFactu.db;

[AddINotifyPropertyChangedInterface]
public class menus
{
    public int idMenus { get; set; }

    public string Texto { get; set; }

    public string Ayuda { get; set; }

    public string Accion { get; set; }

    public int? Orden { get; set; }

    public int? idMenuPadre { get; set; }

    public bool MostrarEnPanel { get; set; }

    public int? idPermiso { get; set; }

    public virtual permisos idPermisoNavigation { get; set; }
}
