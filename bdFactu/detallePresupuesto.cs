/*
 * Holds one detail row of a budget as a change-notifying entity. It has scalar columns,
 * foreign-key ids and navigation references, each behind a property whose setter stores a new
 * value and raises PropertyChanged only when the value differs from the stored one. Every setter
 * passes its own name explicitly to the string overload of OnPropertyChanged. That overload wraps
 * the name in PropertyChangedEventArgs and hands it to the virtual overload, which invokes the
 * subscribers. No property notifies for another, so a binding on one value is not refreshed when a
 * different value changes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db
{
    public class detallepresupuesto : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// DebuggerBrowsable Never hides each backing field from the debugger's variable windows,
        /// leaving only the matching public property visible; it has no effect at run time.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _iddetallepresupuesto;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idproducto;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int? _idarticulo;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _cantidad;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _precio;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idpresupuesto;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _esventa;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _observaciones;
        /// <summary>
        /// Starts as an empty List, so readers can enumerate it or add to it without a null check.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ICollection<detallesfacturas> _detallesfacturas = new List<detallesfacturas>();
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private articulos _idarticulonavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private presupuestos _idpresupuestonavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private productos _idproductonavigation = null;

        public int idDetallePresupuesto
        {
            get => _iddetallepresupuesto;
            set
            {
                if (_iddetallepresupuesto != value)
                {
                    _iddetallepresupuesto = value;
                    OnPropertyChanged(nameof(idDetallePresupuesto));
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

        public double Precio
        {
            get => _precio;
            set
            {
                if (_precio != value)
                {
                    _precio = value;
                    OnPropertyChanged(nameof(Precio));
                }
            }
        }

        public int idPresupuesto
        {
            get => _idpresupuesto;
            set
            {
                if (_idpresupuesto != value)
                {
                    _idpresupuesto = value;
                    OnPropertyChanged(nameof(idPresupuesto));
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

        public string Observaciones
        {
            get => _observaciones;
            set
            {
                // String inequality compares contents, so assigning equal text held in another
                // instance raises nothing, while going from null to an empty string does notify.
                if (_observaciones != value)
                {
                    _observaciones = value;
                    OnPropertyChanged(nameof(Observaciones));
                }
            }
        }

        public virtual ICollection<detallesfacturas> detallesfacturas
        {
            get => _detallesfacturas;
            set
            {
                // Collections compare by reference: a new list holding the same items still
                // notifies, while adding to the current list raises nothing here.
                if (_detallesfacturas != value)
                {
                    _detallesfacturas = value;
                    OnPropertyChanged(nameof(detallesfacturas));
                }
            }
        }

        /// <summary>
        /// Setting this reference leaves idArticulo untouched, and setting idArticulo leaves this
        /// reference untouched; the two stay in step only when the caller assigns both.
        /// </summary>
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

        public virtual presupuestos idPresupuestoNavigation
        {
            get => _idpresupuestonavigation;
            set
            {
                if (_idpresupuestonavigation != value)
                {
                    _idpresupuestonavigation = value;
                    OnPropertyChanged(nameof(idPresupuestoNavigation));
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
        /// When propertyName is omitted, CallerMemberName fills it with the calling member's name.
        /// Every call in this class passes nameof explicitly instead.
        /// </summary>
        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Virtual, so a subclass can intercept every notification. The null-conditional call makes
        /// it a no-op when nothing is subscribed.
        /// </summary>
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            PropertyChanged?.Invoke(this, eventArgs);
        }
    }
}
