/*
 * Holds one user's permission flags (query, create, modify, delete, print, export, other) for one
 * permission entry, with navigations to that permission and user; setters raise change
 * notifications.
 */
using PropertyChanged;

namespace bdFactu.db;

[global::PropertyChanged.AddINotifyPropertyChangedInterface]
public partial class autorizacionesusuarios
{
    public int idAutorizaciones { get; set; }

    /// <summary>
    /// Nullable, unlike idPermiso, so an entry may exist without a user.
    /// </summary>
    public int? idUsuario { get; set; }

    public int idPermiso { get; set; }

    public bool PermitirConsultas { get; set; }

    public bool PermitirNuevos { get; set; }

    public bool PermitirModificaciones { get; set; }

    public bool PermitirEliminaciones { get; set; }

    public bool PermitirImpresiones { get; set; }

    public bool PermitirExportar { get; set; }

    public bool OtrosPermisos { get; set; }

    public virtual permisos? idPermisoNavigation { get; set; }

    public virtual usuarios? idUsuarioNavigation { get; set; }
}
