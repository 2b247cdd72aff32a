/*
 * Holds one line of a received invoice as an object that raises PropertyChanged whenever an
 * assigned value differs from the stored one. Each setter compares the old and new values, stores
 * the new one, then notifies with the matching PropertyChangedArgs entry, so an assignment that
 * changes nothing raises no event. Importe and Descripcion have no fields and are computed on
 * every read, so the setters they depend on announce them too. Cantidad and Precio announce
 * Importe, and Observaciones and idProductoNavigation announce Descripcion.
 */
namespace bdFactu.db;

using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using bdfactu;
using renveVik.Extensiones;

public class detallesfacturasrecibidas : INotifyPropertyChanged
{
    private int _idDetalle;
    private int _idFactura;
    private int _idProducto;
    private double _cantidad;
    private double _precio;
    private int _idTipoIva;
    private double? _porcentajeIVA;
    private string? _observaciones;

    public int idDetalle {
        get => _idDetalle;
        set {
            if (_idDetalle == value) return;
            _idDetalle = value;
            OnPropertyChanged(PropertyChangedArgs.idDetalle);
        }
    }
    public int idFactura {
        get => _idFactura;
        set {
            if (_idFactura == value) return;
            _idFactura = value;
            OnPropertyChanged(PropertyChangedArgs.idFactura);
        }
    }
    public int idProducto {
        get => _idProducto;
        set {
            if (_idProducto == value) return;
            _idProducto = value;
            OnPropertyChanged(PropertyChangedArgs.idProducto);
        }
    }
    public double Cantidad {
        get => _cantidad;
        set {
            if (_cantidad == value) return;
            _cantidad = value;
            OnPropertyChanged(PropertyChangedArgs.Importe);
            OnPropertyChanged(PropertyChangedArgs.Cantidad);
        }
    }
    public double Precio {
        get => _precio;
        set {
            if (_precio == value) return;
            _precio = value;
            // Importe rounds Cantidad × Precio to 4 decimals, with midpoints going away from zero;
            // for example 2 × 1.23456 = 2.46912 gives 2.4691. It is never stored, so this
            // notification is the only way a bound view learns that it changed.
            OnPropertyChanged(PropertyChangedArgs.Importe);
            OnPropertyChanged(PropertyChangedArgs.Precio);
        }
    }
    public int idTipoIva {
        get => _idTipoIva;
        set {
            if (_idTipoIva == value) return;
            _idTipoIva = value;
            OnPropertyChanged(PropertyChangedArgs.idTipoIva);
        }
    }
    public double? PorcentajeIVA {
        get => _porcentajeIVA;
        set {
            // Nullable.Equals treats two nulls as equal, so setting null over null raises nothing,
            // while going from null to 21 or from 21 to null does.
            if (Nullable.Equals(_porcentajeIVA, value)) return;
            _porcentajeIVA = value;
            OnPropertyChanged(PropertyChangedArgs.PorcentajeIVA);
        }
    }
    public string? Observaciones {
        get => _observaciones;
        set {
            // Ordinal comparison is case-sensitive, so changing "abc" to "ABC" counts as a change
            // and also refreshes Descripcion.
            if (string.Equals(_observaciones, value, StringComparison.Ordinal)) return;
            _observaciones = value;
            OnPropertyChanged(PropertyChangedArgs.Descripcion);
            OnPropertyChanged(PropertyChangedArgs.Observaciones);
        }
    }

    public virtual facturasrecibidas? idFacturaNavigation {
        get => _idFacturaNavigation;
        set {
            if (Equals(_idFacturaNavigation, value)) return;
            _idFacturaNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idFacturaNavigation);
        }
    }

    private facturasrecibidas? _idFacturaNavigation = null;

    public virtual productos idProductoNavigation {
        get => _idProductoNavigation;
        set {
            if (Equals(_idProductoNavigation, value)) return;
            _idProductoNavigation = value;
            // Descripcion reads idProductoNavigation.Descripcion on every get, so this navigation
            // must be set before Descripcion is read. It joins the product text and the
            // observations with a space, and Trim drops that space when the observation part is
            // empty.
            OnPropertyChanged(PropertyChangedArgs.Descripcion);
            OnPropertyChanged(PropertyChangedArgs.idProductoNavigation);
        }
    }

    private productos _idProductoNavigation = null;

    public virtual enumeraciones? idTipoIvaNavigation {
        get => _idTipoIvaNavigation;
        set {
            if (Equals(_idTipoIvaNavigation, value)) return;
            _idTipoIvaNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idTipoIvaNavigation);
        }
    }

    private enumeraciones? _idTipoIvaNavigation = null;

    /// <summary>
    /// Campo calculado del importe total línea
    /// </summary>
    public double Importe => Math.Round(Cantidad * Precio, 4, MidpointRounding.AwayFromZero);

    /// <summary>
    /// Campo calculado de la descripción de la línea: la del producto seguida de las observaciones
    /// </summary>
    public string Descripcion => (idProductoNavigation.Descripcion + " " + Observaciones.NothingAVacio()).Trim();

    public event PropertyChangedEventHandler? PropertyChanged;

    protected void OnPropertyChanged([CallerMemberName] string? propertyName = null) => OnPropertyChanged(new PropertyChangedEventArgs(propertyName));

    /// <summary>
    /// Every notification ends here. The method is virtual, so a subclass can intercept all
    /// notifications, and when there are no subscribers the null check makes it do nothing.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) => PropertyChanged?.Invoke(this, eventArgs);
}
