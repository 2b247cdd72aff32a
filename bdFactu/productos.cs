using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class productos : INotifyPropertyChanged
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idProducto;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _descripcion = null;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateTime? _fechaBaja;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _precioVenta;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _precioCosto;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idUsuarioCreador;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idUsuarioModificador;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _observaciones;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool? _facturarComoVentaPorDefecto;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _codigo;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idEmpresa;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _tipo;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<articulos> _articulos = new List<articulos>();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<detallepresupuesto> _detallepresupuesto = new List<detallepresupuesto>();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<detallesalbaranes> _detallesalbaranes = new List<detallesalbaranes>();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<detallesfacturas> _detallesfacturas = new List<detallesfacturas>();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<detallesfacturasrecibidas> _detallesfacturasrecibidas = new List<detallesfacturasrecibidas>();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private empresas _idEmpresaNavigation = null;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private usuarios _idUsuarioCreadorNavigation;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private usuarios _idUsuarioModificadorNavigation;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<stocks> _stocks = new List<stocks>();

    public int idProducto
    {
        get => _idProducto;
        set
        {
            if (_idProducto == value)
                return;

            _idProducto = value;
            OnPropertyChanged(nameof(idProducto));
        }
    }

    public string Descripcion
    {
        get => _descripcion;
        set
        {
            if (string.Equals(_descripcion, value, StringComparison.Ordinal))
                return;

            _descripcion = value;
            OnPropertyChanged(nameof(Descripcion));
        }
    }

    public DateTime? FechaBaja
    {
        get => _fechaBaja;
        set
        {
            if (Nullable.Equals(_fechaBaja, value))
                return;

            _fechaBaja = value;
            OnPropertyChanged(nameof(Descatalogado));
            OnPropertyChanged(nameof(FechaBaja));
        }
    }

    public double PrecioVenta
    {
        get => _precioVenta;
        set
        {
            if (_precioVenta == value)
                return;

            _precioVenta = value;
            OnPropertyChanged(nameof(PrecioVenta));
        }
    }

    public double PrecioCosto
    {
        get => _precioCosto;
        set
        {
            if (_precioCosto == value)
                return;

            _precioCosto = value;
            OnPropertyChanged(nameof(PrecioCosto));
        }
    }

    public int? idUsuarioCreador
    {
        get => _idUsuarioCreador;
        set
        {
            if (Nullable.Equals(_idUsuarioCreador, value))
                return;

            _idUsuarioCreador = value;
            OnPropertyChanged(nameof(idUsuarioCreador));
        }
    }

    public int? idUsuarioModificador
    {
        get => _idUsuarioModificador;
        set
        {
            if (Nullable.Equals(_idUsuarioModificador, value))
                return;

            _idUsuarioModificador = value;
            OnPropertyChanged(nameof(idUsuarioModificador));
        }
    }

    public string Observaciones
    {
        get => _observaciones;
        set
        {
            if (string.Equals(_observaciones, value, StringComparison.Ordinal))
                return;

            _observaciones = value;
            OnPropertyChanged(nameof(Observaciones));
        }
    }

    public bool? FacturarComoVentaPorDefecto
    {
        get => _facturarComoVentaPorDefecto;
        set
        {
            if (Nullable.Equals(_facturarComoVentaPorDefecto, value))
                return;

            _facturarComoVentaPorDefecto = value;
            OnPropertyChanged(nameof(FacturarComoVentaPorDefecto));
        }
    }

    public string Codigo
    {
        get => _codigo;
        set
        {
            if (string.Equals(_codigo, value, StringComparison.Ordinal))
                return;

            _codigo = value;
            OnPropertyChanged(nameof(Codigo));
        }
    }

    public int idEmpresa
    {
        get => _idEmpresa;
        set
        {
            if (_idEmpresa == value)
                return;

            _idEmpresa = value;
            OnPropertyChanged(nameof(idEmpresa));
        }
    }

    public int Tipo
    {
        get => _tipo;
        set
        {
            if (_tipo == value)
                return;

            _tipo = value;
            OnPropertyChanged(nameof(DescripcionTipo));
            OnPropertyChanged(nameof(Tipo));
        }
    }

    public virtual ICollection<articulos> articulos
    {
        get => _articulos;
        set
        {
            if (Equals(_articulos, value))
                return;

            _articulos = value;
            OnPropertyChanged(nameof(articulos));
        }
    }

    public virtual ICollection<detallepresupuesto> detallepresupuesto
    {
        get => _detallepresupuesto;
        set
        {
            if (Equals(_detallepresupuesto, value))
                return;

            _detallepresupuesto = value;
            OnPropertyChanged(nameof(detallepresupuesto));
        }
    }

    public virtual ICollection<detallesalbaranes> detallesalbaranes
    {
        get => _detallesalbaranes;
        set
        {
            if (Equals(_detallesalbaranes, value))
                return;

            _detallesalbaranes = value;
            OnPropertyChanged(nameof(detallesalbaranes));
        }
    }

    public virtual ICollection<detallesfacturas> detallesfacturas
    {
        get => _detallesfacturas;
        set
        {
            if (Equals(_detallesfacturas, value))
                return;

            _detallesfacturas = value;
            OnPropertyChanged(nameof(detallesfacturas));
        }
    }

    public virtual ICollection<detallesfacturasrecibidas> detallesfacturasrecibidas
    {
        get => _detallesfacturasrecibidas;
        set
        {
            if (Equals(_detallesfacturasrecibidas, value))
                return;

            _detallesfacturasrecibidas = value;
            OnPropertyChanged(nameof(detallesfacturasrecibidas));
        }
    }

    public virtual empresas idEmpresaNavigation
    {
        get => _idEmpresaNavigation;
        set
        {
            if (Equals(_idEmpresaNavigation, value))
                return;

            _idEmpresaNavigation = value;
            OnPropertyChanged(nameof(idEmpresaNavigation));
        }
    }

    public virtual usuarios idUsuarioCreadorNavigation
    {
        get => _idUsuarioCreadorNavigation;
        set
        {
            if (Equals(_idUsuarioCreadorNavigation, value))
                return;

            _idUsuarioCreadorNavigation = value;
            OnPropertyChanged(nameof(idUsuarioCreadorNavigation));
        }
    }

    public virtual usuarios idUsuarioModificadorNavigation
    {
        get => _idUsuarioModificadorNavigation;
        set
        {
            if (Equals(_idUsuarioModificadorNavigation, value))
                return;

            _idUsuarioModificadorNavigation = value;
            OnPropertyChanged(nameof(idUsuarioModificadorNavigation));
        }
    }

    public virtual ICollection<stocks> stocks
    {
        get => _stocks;
        set
        {
            if (Equals(_stocks, value))
                return;

            _stocks = value;
            OnPropertyChanged(nameof(stocks));
        }
    }

    [NotMapped]
    public bool Descatalogado
    {
        get
        {
            return FechaBaja.HasValue;
        }
        set
        {
            if (Descatalogado == value)
                return;

            if (value)
            {
                FechaBaja ??= DateTime.Now;
            }
            else
            {
                FechaBaja = null;
            }

            OnPropertyChanged(nameof(Descatalogado));
        }
    }

    [NotMapped]
    public string DescripcionTipo
    {
        get
        {
            return ((TipoProductoEnum)Tipo).ToString().Replace("_", " ");
        }
    }


    #region INotifyPropertyChanged implementation

    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    public event PropertyChangedEventHandler PropertyChanged;

    [DebuggerNonUserCode]
    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
        OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
    }

    [DebuggerNonUserCode]
    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        PropertyChanged?.Invoke(this, eventArgs);
    }

    #endregion

    public enum TipoProductoEnum
    {
        PRODUCTO = 0,
        SERVICIO = 1
    }
}
