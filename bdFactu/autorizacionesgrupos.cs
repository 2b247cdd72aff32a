/*
 * Holds one autorizacionesgrupos record linking an optional idGrupo and idPermiso, with their
 * gruposusuarios and permisos objects, to six Permitir flags and OtrosPermisos. Each setter skips
 * equal values; otherwise it stores the field and raises PropertyChanged. Notifications pass
 * through a string overload, which wraps the name in event args, and a virtual overload, which
 * raises the event.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class autorizacionesgrupos : INotifyPropertyChanged
{
    /// <summary>
    /// Hidden from the debugger, so only the public properties appear when inspecting an instance.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idAutorizaciongrupo;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idGrupo;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idPermiso;

    /// <summary>
    /// The flags are plain bool fields, so a new instance starts with every flag false until
    /// something assigns them.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _PermitirConsultas;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _PermitirNuevos;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _PermitirModificaciones;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _PermitirEliminaciones;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _PermitirImpresiones;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _PermitirExportar;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _OtrosPermisos;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private gruposusuarios _idGrupoNavigation;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private permisos _idPermisoNavigation;

    public int idAutorizaciongrupo
    {
        get => _idAutorizaciongrupo;
        set
        {
            if (_idAutorizaciongrupo == value) { return; }

            _idAutorizaciongrupo = value;
            OnPropertyChanged(nameof(idAutorizaciongrupo));
        }
    }

    public int? idGrupo
    {
        get => _idGrupo;
        set
        {
            // Nullable.Equals: null over null raises nothing, while null to 3 or 3 to null raises
            // idGrupo.
            if (Nullable.Equals(_idGrupo, value)) { return; }

            _idGrupo = value;
            OnPropertyChanged(nameof(idGrupo));
        }
    }

    public int? idPermiso
    {
        get => _idPermiso;
        set
        {
            if (Nullable.Equals(_idPermiso, value)) { return; }

            _idPermiso = value;
            OnPropertyChanged(nameof(idPermiso));
        }
    }

    public bool PermitirConsultas
    {
        get => _PermitirConsultas;
        set
        {
            // Writing the value a flag already holds raises nothing; setting true twice from false
            // notifies only on the first write.
            if (_PermitirConsultas == value) { return; }

            _PermitirConsultas = value;
            OnPropertyChanged(nameof(PermitirConsultas));
        }
    }

    public bool PermitirNuevos
    {
        get => _PermitirNuevos;
        set
        {
            if (_PermitirNuevos == value) { return; }

            _PermitirNuevos = value;
            OnPropertyChanged(nameof(PermitirNuevos));
        }
    }

    public bool PermitirModificaciones
    {
        get => _PermitirModificaciones;
        set
        {
            if (_PermitirModificaciones == value) { return; }

            _PermitirModificaciones = value;
            OnPropertyChanged(nameof(PermitirModificaciones));
        }
    }

    public bool PermitirEliminaciones
    {
        get => _PermitirEliminaciones;
        set
        {
            if (_PermitirEliminaciones == value) { return; }

            _PermitirEliminaciones = value;
            OnPropertyChanged(nameof(PermitirEliminaciones));
        }
    }

    public bool PermitirImpresiones
    {
        get => _PermitirImpresiones;
        set
        {
            if (_PermitirImpresiones == value) { return; }

            _PermitirImpresiones = value;
            OnPropertyChanged(nameof(PermitirImpresiones));
        }
    }

    public bool PermitirExportar
    {
        get => _PermitirExportar;
        set
        {
            if (_PermitirExportar == value) { return; }

            _PermitirExportar = value;
            OnPropertyChanged(nameof(PermitirExportar));
        }
    }

    public bool OtrosPermisos
    {
        get => _OtrosPermisos;
        set
        {
            if (_OtrosPermisos == value) { return; }

            _OtrosPermisos = value;
            OnPropertyChanged(nameof(OtrosPermisos));
        }
    }

    public virtual gruposusuarios idGrupoNavigation
    {
        get => _idGrupoNavigation;
        set
        {
            // object.Equals uses the Equals of gruposusuarios, which is reference identity unless
            // overridden. idGrupo is not updated here, so the key and this object change
            // independently.
            if (object.Equals(_idGrupoNavigation, value)) { return; }

            _idGrupoNavigation = value;
            OnPropertyChanged(nameof(idGrupoNavigation));
        }
    }

    public virtual permisos idPermisoNavigation
    {
        get => _idPermisoNavigation;
        set
        {
            if (object.Equals(_idPermisoNavigation, value)) { return; }

            _idPermisoNavigation = value;
            OnPropertyChanged(nameof(idPermisoNavigation));
        }
    }

    /// <summary>
    /// Handlers run synchronously inside the setter, after the field already holds the new value.
    /// </summary>
    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// CallerMemberName fills in the property name when the argument is omitted; every setter here
    /// passes nameof, so the name never depends on the caller.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
        OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
    }

    /// <summary>
    /// All notifications pass through this virtual method, so an override in a derived class sees
    /// each one; without handlers, nothing is invoked.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        PropertyChanged?.Invoke(this, eventArgs);
    }
}
