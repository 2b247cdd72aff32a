/*
 * Holds one almacenes record as a bindable object. Each property setter compares the incoming
 * value with its backing field and returns early when they match; otherwise it stores the value
 * and raises PropertyChanged through OnPropertyChanged. DescripcionTipo, Poblacion, Provincia and
 * PoblacionProvincia store nothing and are recomputed from Tipo and CodigoMunicipio on each read,
 * so the setters of those two source properties also announce the derived names.
 * RefrescaCamposSoloLectura re-announces Poblacion and Provincia without changing any field.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class almacenes : INotifyPropertyChanged
{
    /// <summary>
    /// Backing fields are hidden from the debugger, so inspecting an instance shows only the public
    /// properties.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idAlmacen;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Descripcion;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Direccion;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _CodigoPostal;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _CodigoMunicipio;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Telefono1;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Email;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Encargados;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _Tipo;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateOnly? _FechaBaja;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idEmpresa;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private municipios _CodigoMunicipioNavigation;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private empresas _idEmpresaNavigation = null;

    /// <summary>
    /// Collections start as empty lists, so reading them on a new instance yields an empty
    /// collection rather than null; only a setter can replace them.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<albaranes> _albaranesidAlmacenDestinoNavigation = new List<albaranes>();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<albaranes> _albaranesidAlmacenOrigenNavigation = new List<albaranes>();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<stocks> _stocks = new List<stocks>();

    public int idAlmacen
    {
        get => _idAlmacen;
        set
        {
            // Skipping equal assignments means bound listeners get no notification when nothing
            // changed.
            if (_idAlmacen == value) { return; }

            _idAlmacen = value;
            OnPropertyChanged(nameof(idAlmacen));
        }
    }

    public string Descripcion
    {
        get => _Descripcion;
        set
        {
            // Ordinal comparison is case-sensitive and culture-free: changing "abc" to "ABC"
            // counts as a change, two nulls are equal, and null versus the empty string is a
            // change.
            if (string.Equals(_Descripcion, value, StringComparison.Ordinal)) { return; }

            _Descripcion = value;
            OnPropertyChanged(nameof(Descripcion));
        }
    }

    public string Direccion
    {
        get => _Direccion;
        set
        {
            if (string.Equals(_Direccion, value, StringComparison.Ordinal)) { return; }

            _Direccion = value;
            OnPropertyChanged(nameof(Direccion));
        }
    }

    public string CodigoPostal
    {
        get => _CodigoPostal;
        set
        {
            if (string.Equals(_CodigoPostal, value, StringComparison.Ordinal)) { return; }

            _CodigoPostal = value;
            OnPropertyChanged(nameof(CodigoPostal));
        }
    }

    public string CodigoMunicipio
    {
        get => _CodigoMunicipio;
        set
        {
            if (string.Equals(_CodigoMunicipio, value, StringComparison.Ordinal)) { return; }

            // The field is stored before any notification, so handlers that re-read Poblacion,
            // Provincia or PoblacionProvincia already see the new code; those three are raised
            // because their getters depend on CodigoMunicipio.
            _CodigoMunicipio = value;
            OnPropertyChanged(nameof(Poblacion));
            OnPropertyChanged(nameof(PoblacionProvincia));
            OnPropertyChanged(nameof(Provincia));
            OnPropertyChanged(nameof(CodigoMunicipio));
        }
    }

    public string Telefono1
    {
        get => _Telefono1;
        set
        {
            if (string.Equals(_Telefono1, value, StringComparison.Ordinal)) { return; }

            _Telefono1 = value;
            OnPropertyChanged(nameof(Telefono1));
        }
    }

    public string Email
    {
        get => _Email;
        set
        {
            if (string.Equals(_Email, value, StringComparison.Ordinal)) { return; }

            _Email = value;
            OnPropertyChanged(nameof(Email));
        }
    }

    public string Encargados
    {
        get => _Encargados;
        set
        {
            if (string.Equals(_Encargados, value, StringComparison.Ordinal)) { return; }

            _Encargados = value;
            OnPropertyChanged(nameof(Encargados));
        }
    }

    public int Tipo
    {
        get => _Tipo;
        set
        {
            if (_Tipo == value) { return; }

            _Tipo = value;
            OnPropertyChanged(nameof(DescripcionTipo));
            OnPropertyChanged(nameof(Tipo));
        }
    }

    public DateOnly? FechaBaja
    {
        get => _FechaBaja;
        set
        {
            // Nullable.Equals treats two nulls as equal and null versus a date as different, so
            // clearing an already empty FechaBaja raises nothing.
            if (Nullable.Equals(_FechaBaja, value)) { return; }

            _FechaBaja = value;
            OnPropertyChanged(nameof(FechaBaja));
        }
    }

    public int idEmpresa
    {
        get => _idEmpresa;
        set
        {
            if (_idEmpresa == value) { return; }

            _idEmpresa = value;
            OnPropertyChanged(nameof(idEmpresa));
        }
    }

    public virtual municipios CodigoMunicipioNavigation
    {
        get => _CodigoMunicipioNavigation;
        set
        {
            // object.Equals defers to the type's Equals, which for a class without an override
            // means the same instance; assigning null over null raises nothing.
            if (object.Equals(_CodigoMunicipioNavigation, value)) { return; }

            _CodigoMunicipioNavigation = value;
            OnPropertyChanged(nameof(CodigoMunicipioNavigation));
        }
    }

    public virtual ICollection<albaranes> albaranesidAlmacenDestinoNavigation
    {
        get => _albaranesidAlmacenDestinoNavigation;
        set
        {
            // Only replacing the whole collection notifies; adding or removing items in the
            // existing collection raises nothing from this class.
            if (object.Equals(_albaranesidAlmacenDestinoNavigation, value)) { return; }

            _albaranesidAlmacenDestinoNavigation = value;
            OnPropertyChanged(nameof(albaranesidAlmacenDestinoNavigation));
        }
    }

    public virtual ICollection<albaranes> albaranesidAlmacenOrigenNavigation
    {
        get => _albaranesidAlmacenOrigenNavigation;
        set
        {
            if (object.Equals(_albaranesidAlmacenOrigenNavigation, value)) { return; }

            _albaranesidAlmacenOrigenNavigation = value;
            OnPropertyChanged(nameof(albaranesidAlmacenOrigenNavigation));
        }
    }

    public virtual empresas idEmpresaNavigation
    {
        get => _idEmpresaNavigation;
        set
        {
            if (object.Equals(_idEmpresaNavigation, value)) { return; }

            _idEmpresaNavigation = value;
            OnPropertyChanged(nameof(idEmpresaNavigation));
        }
    }

    public virtual ICollection<stocks> stocks
    {
        get => _stocks;
        set
        {
            if (object.Equals(_stocks, value)) { return; }

            _stocks = value;
            OnPropertyChanged(nameof(stocks));
        }
    }

    /// <summary>
    /// Casts Tipo to TipoAlmacenEnum and turns underscores into spaces, so Tipo 1 gives "TALLER
    /// REPARACIONES"; a value with no enum member, such as 5, yields "5".
    /// </summary>
    public string DescripcionTipo { get => ((TipoAlmacenEnum)Tipo).ToString().Replace("_"," "); }

    /// <summary>
    /// Both lookups run on every read and are not cached, so the result follows whatever municipios
    /// returns for the current CodigoMunicipio.
    /// </summary>
    public string Poblacion { get => municipios.ObtienePoblacion(this.CodigoMunicipio); }
    public string Provincia { get => municipios.ObtieneProvincia(this.CodigoMunicipio); }

    /// <summary>
    /// Joins the lookups as "Poblacion (Provincia)", e.g. "X" and "Y" give "X (Y)". When they match
    /// after treating null as empty, Poblacion alone is returned, so both null yields null. An
    /// exception from either lookup is caught, and "** DESCONOCIDO **" is returned instead.
    /// </summary>
    public string PoblacionProvincia
    {
        get 
        {
            try
            {
                if( (Poblacion ?? "")==( Provincia ?? "") )
                {
                    return Poblacion;
                }
              
                return Poblacion + " (" + Provincia + ")";
            }
            catch (Exception)
            { return "** DESCONOCIDO **"; }
        }
    }

    /// <summary>
    /// Raises Provincia and Poblacion without touching any field, so bound views re-read both
    /// lookups; PoblacionProvincia is not announced here.
    /// </summary>
    public void RefrescaCamposSoloLectura()
    {
        OnPropertyChanged(nameof(Provincia));
        OnPropertyChanged(nameof(Poblacion));
    }

    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Tipo stores these members as the ints 0 to 2; DescripcionTipo shows the member names, so
    /// renaming a member changes the displayed text.
    /// </summary>
    public enum TipoAlmacenEnum
    {
        ALMACEN=0,
        TALLER_REPARACIONES =1,
        UNIDADES_DESCARTADAS=2,
    }

    /// <summary>
    /// Every caller here passes nameof explicitly, so CallerMemberName matters only for calls with
    /// no argument; with no subscribers, nothing is invoked.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string name = null)
    {
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }
}
