/*
 * Represents one detail row tied to an albaranes record, a productos record and optionally an
 * articulos record, carrying quantity, weight, volume and two flags. Each setter stores a changed
 * value and raises PropertyChanged through the string overload of OnPropertyChanged, which
 * forwards to the virtual overload; setting an equal value returns early and fires nothing.
 * Properties notify only for themselves, and each id and its navigation reference are assigned
 * independently.
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db
{
    public class detallesalbaranes : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Backing fields are hidden from debugger variable windows so that only the public
        /// properties show while inspecting an instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _iddetalle;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idproducto;
        /// <summary>
        /// The only nullable id here, so a row may lack an article while always naming a product
        /// and an albaranes record.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int? _idarticulo;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idalbaran;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _cantidad;
        /// <summary>
        /// Peso and Volumen, like Cantidad, are compared exactly in their setters: any bit-level
        /// difference notifies, and NaN notifies on every assignment because it never equals
        /// itself.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _peso;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _volumen;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _esventa;
        /// <summary>
        /// Defaults to false, like EsVenta, until a caller sets it; no other member of this class
        /// reads or changes it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _incluidoenpresupuesto;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private albaranes _idalbarannavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private articulos _idarticulonavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private productos _idproductonavigation = null;

        public int idDetalle
        {
            get => _iddetalle;
            set
            {
                if (_iddetalle != value)
                {
                    _iddetalle = value;
                    OnPropertyChanged(nameof(idDetalle));
                }
            }
        }

        public int idProducto
        {
            get => _idproducto;
            set
            {
                if (_idproducto != value)
                {
                    _idproducto = value;
                    OnPropertyChanged(nameof(idProducto));
                }
            }
        }

        public int? idArticulo
        {
            get => _idarticulo;
            set
            {
                if (_idarticulo != value)
                {
                    _idarticulo = value;
                    OnPropertyChanged(nameof(idArticulo));
                }
            }
        }

        public int idAlbaran
        {
            get => _idalbaran;
            set
            {
                // Changing this id does not touch idAlbaranNavigation, so a loaded reference can
                // point at a different record until it is reassigned too.
                if (_idalbaran != value)
                {
                    _idalbaran = value;
                    OnPropertyChanged(nameof(idAlbaran));
                }
            }
        }

        public double Cantidad
        {
            get => _cantidad;
            set
            {
                if (_cantidad != value)
                {
                    _cantidad = value;
                    OnPropertyChanged(nameof(Cantidad));
                }
            }
        }

        public double Peso
        {
            get => _peso;
            set
            {
                if (_peso != value)
                {
                    _peso = value;
                    OnPropertyChanged(nameof(Peso));
                }
            }
        }

        public double Volumen
        {
            get => _volumen;
            set
            {
                if (_volumen != value)
                {
                    _volumen = value;
                    OnPropertyChanged(nameof(Volumen));
                }
            }
        }

        public bool EsVenta
        {
            get => _esventa;
            set
            {
                if (_esventa != value)
                {
                    _esventa = value;
                    OnPropertyChanged(nameof(EsVenta));
                }
            }
        }

        public bool IncluidoEnPresupuesto
        {
            get => _incluidoenpresupuesto;
            set
            {
                if (_incluidoenpresupuesto != value)
                {
                    _incluidoenpresupuesto = value;
                    OnPropertyChanged(nameof(IncluidoEnPresupuesto));
                }
            }
        }

        /// <summary>
        /// Reference inequality decides whether to notify, so assigning another instance for the
        /// same record still raises the event.
        /// </summary>
        public virtual albaranes idAlbaranNavigation
        {
            get => _idalbarannavigation;
            set
            {
                if (_idalbarannavigation != value)
                {
                    _idalbarannavigation = value;
                    OnPropertyChanged(nameof(idAlbaranNavigation));
                }
            }
        }

        public virtual articulos idArticuloNavigation
        {
            get => _idarticulonavigation;
            set
            {
                if (_idarticulonavigation != value)
                {
                    _idarticulonavigation = value;
                    OnPropertyChanged(nameof(idArticuloNavigation));
                }
            }
        }

        public virtual productos idProductoNavigation
        {
            get => _idproductonavigation;
            set
            {
                if (_idproductonavigation != value)
                {
                    _idproductonavigation = value;
                    OnPropertyChanged(nameof(idProductoNavigation));
                }
            }
        }

        /// <summary>
        /// CallerMemberName supplies the caller's name when none is given; the setters above always
        /// pass nameof, so the explicit names are what listeners receive.
        /// </summary>
        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Subclasses can override this to observe or filter every change. With no subscribers, the
        /// null-conditional invoke does nothing.
        /// </summary>
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            PropertyChanged?.Invoke(this, eventArgs);
        }
    }
}
