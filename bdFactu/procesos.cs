/*
 * Holds one process record as observable properties: description and action text, optional ids for
 * type, subtype, permission and file, and a navigation reference for each of those four ids. Each
 * setter stores a value only when it differs from its backing field, then raises PropertyChanged
 * with the property's name, so listeners get one notification per real change. Type and subtype
 * both refer to enumeraciones, through two separate ids and references.
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class procesos : INotifyPropertyChanged
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int _idProceso;

    /// <summary>
    /// ID numérico único.
    /// </summary>
    public int idProceso { get => _idProceso; set { if (_idProceso != value) { _idProceso = value; OnPropertyChanged(); } } }

    /// <summary>
    /// Descripcion and Accion are non-nullable strings, but there is no initializer or constructor,
    /// so they hold null until assigned. The != comparison checks string contents, not instances.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    string _Descripcion;

    public string Descripcion { get => _Descripcion; set { if (_Descripcion != value) { _Descripcion = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    string _Accion;

    public string Accion { get => _Accion; set { if (_Accion != value) { _Accion = value; OnPropertyChanged(); } } }

    /// <summary>
    /// A null id means no related row. Nothing here links these ids to their navigation properties,
    /// so each pair is set independently.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idTipo;

    public int? idTipo { get => _idTipo; set { if (_idTipo != value) { _idTipo = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idSubtipo;

    public int? idSubtipo { get => _idSubtipo; set { if (_idSubtipo != value) { _idSubtipo = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idPermiso;

    public int? idPermiso { get => _idPermiso; set { if (_idPermiso != value) { _idPermiso = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idFichero;

    public int? idFichero { get => _idFichero; set { if (_idFichero != value) { _idFichero = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    string? _Observaciones;

    public string? Observaciones { get => _Observaciones; set { if (_Observaciones != value) { _Observaciones = value; OnPropertyChanged(); } } }

    /// <summary>
    /// Reference setters use static object.Equals, which tolerates null on either side before
    /// deferring to the type's Equals.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    ficheros? _idFicheroNavigation;

    public virtual ficheros? idFicheroNavigation { get => _idFicheroNavigation; set { if (!Equals(_idFicheroNavigation, value)) { _idFicheroNavigation = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    permisos? _idPermisoNavigation;

    public virtual permisos? idPermisoNavigation { get => _idPermisoNavigation; set { if (!Equals(_idPermisoNavigation, value)) { _idPermisoNavigation = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    enumeraciones? _idSubtipoNavigation;

    public virtual enumeraciones? idSubtipoNavigation { get => _idSubtipoNavigation; set { if (!Equals(_idSubtipoNavigation, value)) { _idSubtipoNavigation = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    enumeraciones? _idTipoNavigation;

    public virtual enumeraciones? idTipoNavigation { get => _idTipoNavigation; set { if (!Equals(_idTipoNavigation, value)) { _idTipoNavigation = value; OnPropertyChanged(); } } }

    public event PropertyChangedEventHandler? PropertyChanged;

    protected void OnPropertyChanged([CallerMemberName] string? propertyName = null) => OnPropertyChanged(new PropertyChangedEventArgs(propertyName));

    /// <summary>
    /// The field is written before this runs, so handlers that read the property back see the new
    /// value.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) => PropertyChanged?.Invoke(this, eventArgs);
}
