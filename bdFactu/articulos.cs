/*
 * Holds one articulos record as a bindable object, with the same pattern in every property. Each
 * setter returns early when the new value equals the backing field; otherwise it stores the value
 * and raises PropertyChanged. Optional references (idProducto, idProveedor, idFichero) are
 * nullable ints paired with navigation properties for the related productos, entidades and
 * ficheros objects. Two collections list the related detallepresupuesto and detallesalbaranes
 * rows. Notifications pass through two OnPropertyChanged overloads: the string one builds the
 * event args, and the virtual one raises the event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class articulos : INotifyPropertyChanged
{
    /// <summary>
    /// Backing fields are hidden from the debugger, so inspecting an instance shows only the public
    /// properties.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idArticulo;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idProducto;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _CodigoArticulo;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _NumeroSerie;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idProveedor;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _NumeroFraCompra;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateOnly? _FechaCompra;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateOnly? _FechaFinGarantia;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateOnly? _FechaBaja;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Observaciones;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _PrecioCompra;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idFichero;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Averias;

    /// <summary>
    /// Both collections start as empty lists, so a new instance can be enumerated or appended to
    /// without a null check.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<detallepresupuesto> _detallepresupuesto = new List<detallepresupuesto>();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<detallesalbaranes> _detallesalbaranes = new List<detallesalbaranes>();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ficheros _idFicheroNavigation;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private productos _idProductoNavigation;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private entidades _idProveedorNavigation;

    public int idArticulo
    {
        get => _idArticulo;
        set
        {
            // Re-assigning the current key raises nothing, so bound views do not refresh on writes
            // that change nothing.
            if (_idArticulo == value) { return; }

            _idArticulo = value;
            OnPropertyChanged(nameof(idArticulo));
        }
    }

    public int? idProducto
    {
        get => _idProducto;
        set
        {
            // Nullable.Equals treats two nulls as equal and null versus any number as different,
            // so unlinking an already unlinked idProducto raises nothing.
            if (Nullable.Equals(_idProducto, value)) { return; }

            _idProducto = value;
            OnPropertyChanged(nameof(idProducto));
        }
    }

    public string CodigoArticulo
    {
        get => _CodigoArticulo;
        set
        {
            // Ordinal comparison makes "a1" and "A1" differ and raise a notification; null and the
            // empty string also differ.
            if (string.Equals(_CodigoArticulo, value, StringComparison.Ordinal)) { return; }

            _CodigoArticulo = value;
            OnPropertyChanged(nameof(CodigoArticulo));
        }
    }

    public string NumeroSerie
    {
        get => _NumeroSerie;
        set
        {
            if (string.Equals(_NumeroSerie, value, StringComparison.Ordinal)) { return; }

            _NumeroSerie = value;
            OnPropertyChanged(nameof(NumeroSerie));
        }
    }

    public int? idProveedor
    {
        get => _idProveedor;
        set
        {
            if (Nullable.Equals(_idProveedor, value)) { return; }

            _idProveedor = value;
            OnPropertyChanged(nameof(idProveedor));
        }
    }

    public string NumeroFraCompra
    {
        get => _NumeroFraCompra;
        set
        {
            if (string.Equals(_NumeroFraCompra, value, StringComparison.Ordinal)) { return; }

            _NumeroFraCompra = value;
            OnPropertyChanged(nameof(NumeroFraCompra));
        }
    }

    public DateOnly? FechaCompra
    {
        get => _FechaCompra;
        set
        {
            // Two null dates are equal; moving FechaCompra from null to a date, or back, raises
            // the event.
            if (Nullable.Equals(_FechaCompra, value)) { return; }

            _FechaCompra = value;
            OnPropertyChanged(nameof(FechaCompra));
        }
    }

    public DateOnly? FechaFinGarantia
    {
        get => _FechaFinGarantia;
        set
        {
            if (Nullable.Equals(_FechaFinGarantia, value)) { return; }

            _FechaFinGarantia = value;
            OnPropertyChanged(nameof(FechaFinGarantia));
        }
    }

    public DateOnly? FechaBaja
    {
        get => _FechaBaja;
        set
        {
            if (Nullable.Equals(_FechaBaja, value)) { return; }

            _FechaBaja = value;
            OnPropertyChanged(nameof(FechaBaja));
        }
    }

    public string Observaciones
    {
        get => _Observaciones;
        set
        {
            if (string.Equals(_Observaciones, value, StringComparison.Ordinal)) { return; }

            _Observaciones = value;
            OnPropertyChanged(nameof(Observaciones));
        }
    }

    public double? PrecioCompra
    {
        get => _PrecioCompra;
        set
        {
            // Nullable.Equals uses double.Equals, so NaN over NaN and 0.0 over -0.0 both count as
            // equal and raise nothing, while 10.0 over 10.01 raises PrecioCompra.
            if (Nullable.Equals(_PrecioCompra, value)) { return; }

            _PrecioCompra = value;
            OnPropertyChanged(nameof(PrecioCompra));
        }
    }

    public int? idFichero
    {
        get => _idFichero;
        set
        {
            if (Nullable.Equals(_idFichero, value)) { return; }

            _idFichero = value;
            OnPropertyChanged(nameof(idFichero));
        }
    }

    public string Averias
    {
        get => _Averias;
        set
        {
            if (string.Equals(_Averias, value, StringComparison.Ordinal)) { return; }

            _Averias = value;
            OnPropertyChanged(nameof(Averias));
        }
    }

    public virtual ICollection<detallepresupuesto> detallepresupuesto
    {
        get => _detallepresupuesto;
        set
        {
            // object.Equals compares the collection instances, so changes to the items of the
            // current collection never pass through this setter.
            if (object.Equals(_detallepresupuesto, value)) { return; }

            _detallepresupuesto = value;
            OnPropertyChanged(nameof(detallepresupuesto));
        }
    }

    public virtual ICollection<detallesalbaranes> detallesalbaranes
    {
        get => _detallesalbaranes;
        set
        {
            if (object.Equals(_detallesalbaranes, value)) { return; }

            _detallesalbaranes = value;
            OnPropertyChanged(nameof(detallesalbaranes));
        }
    }

    public virtual ficheros idFicheroNavigation
    {
        get => _idFicheroNavigation;
        set
        {
            // object.Equals uses the type's Equals, which is reference identity unless ficheros
            // overrides it. The setter leaves idFichero untouched, so the key and the navigation
            // object can differ until one is updated to match.
            if (object.Equals(_idFicheroNavigation, value)) { return; }

            _idFicheroNavigation = value;
            OnPropertyChanged(nameof(idFicheroNavigation));
        }
    }

    public virtual productos idProductoNavigation
    {
        get => _idProductoNavigation;
        set
        {
            if (object.Equals(_idProductoNavigation, value)) { return; }

            _idProductoNavigation = value;
            OnPropertyChanged(nameof(idProductoNavigation));
        }
    }

    public virtual entidades idProveedorNavigation
    {
        get => _idProveedorNavigation;
        set
        {
            if (object.Equals(_idProveedorNavigation, value)) { return; }

            _idProveedorNavigation = value;
            OnPropertyChanged(nameof(idProveedorNavigation));
        }
    }

    /// <summary>
    /// Raised with the property name after each real change; handlers run synchronously on the
    /// thread that made the assignment.
    /// </summary>
    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// The CallerMemberName default supplies the calling property's name when no argument is given;
    /// this overload only wraps the name in new PropertyChangedEventArgs.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
        OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
    }

    /// <summary>
    /// Virtual, so a derived class can override it to observe or alter every notification, since
    /// all setters funnel through here; nothing happens when no handler is attached.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        PropertyChanged?.Invoke(this, eventArgs);
    }
}
