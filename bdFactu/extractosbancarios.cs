/*
 * Holds one extractosbancarios record: an idCaja, a FechaInicial to FechaFinal range,
 * SaldoAnterior and SaldoFinal as double, a FechaLectura timestamp, the idUsuario, and its
 * movimientosbancarios. Every property has a backing field and a setter that returns early on an
 * equal value and otherwise stores it and raises PropertyChanged through the two OnPropertyChanged
 * overloads. Ids and dates here are non-nullable, so unset fields stay at 0 or the default date
 * rather than null.
 */
using System;using System.ComponentModel;using System.Collections.Generic;
using System.Diagnostics;using System.Runtime.CompilerServices;
namespace bdFactu.db{
    public class extractosbancarios : INotifyPropertyChanged
    {
        private int _idExtracto;
        private int _idCaja;
        private DateOnly _fechaInicial;
        private DateOnly _fechaFinal;
        private double _saldoAnterior;
        private DateTime _fechaLectura;
        private int _idUsuario;
        private double _saldoFinal;
        /// <summary>
        /// Navigations start null while idCaja and idUsuario start at 0, so a new instance has
        /// neither an id nor a loaded object.
        /// </summary>
        private cajas? _idCajaNavigation = null;
        private usuarios? _idUsuarioNavigation = null;
        /// <summary>
        /// Starts empty so a new instance exposes an empty collection rather than null.
        /// </summary>
        private ICollection<movimientosbancarios?> _movimientosbancarios = new List<movimientosbancarios?>();
        public int idExtracto{
            get => _idExtracto;
            set {if(_idExtracto==value) return;_idExtracto = value;OnPropertyChanged(nameof(idExtracto));}
        }
        public int idCaja{
            get => _idCaja;
            set {if(_idCaja==value) return;_idCaja = value;OnPropertyChanged(nameof(idCaja));}
        }
        public DateOnly FechaInicial{
            get => _fechaInicial;
            // Setting FechaInicial does not look at FechaFinal, so the two can be assigned in
            // either order.
            set {if(_fechaInicial==value) return;_fechaInicial = value;OnPropertyChanged(nameof(FechaInicial));}
        }
        public DateOnly FechaFinal{
            get => _fechaFinal;
            set {if(_fechaFinal==value) return;_fechaFinal = value;OnPropertyChanged(nameof(FechaFinal));}
        }
        public double SaldoAnterior{
            get => _saldoAnterior;
            // With double ==, NaN never equals itself, so assigning NaN over NaN notifies every
            // time, while 0.0 and -0.0 compare equal and switching between them raises nothing.
            set {if(_saldoAnterior==value) return;_saldoAnterior = value;OnPropertyChanged(nameof(SaldoAnterior));}
        }
        public DateTime FechaLectura{
            get => _fechaLectura;
            // DateTime == compares ticks and ignores Kind, so the same instant tagged UTC or Local
            // by ticks counts as unchanged.
            set {if(_fechaLectura==value) return;_fechaLectura = value;OnPropertyChanged(nameof(FechaLectura));}
        }
        public int idUsuario{
            get => _idUsuario;
            set {if(_idUsuario==value) return;_idUsuario = value;OnPropertyChanged(nameof(idUsuario));}
        }
        public double SaldoFinal{
            get => _saldoFinal;
            set {if(_saldoFinal==value) return;_saldoFinal = value;OnPropertyChanged(nameof(SaldoFinal));}
        }
        public virtual cajas? idCajaNavigation{
            get => _idCajaNavigation;
            set {if(object.Equals(_idCajaNavigation,value)) return;_idCajaNavigation = value;OnPropertyChanged(nameof(idCajaNavigation));}
        }
        public virtual usuarios? idUsuarioNavigation{
            get => _idUsuarioNavigation;
            set {if(object.Equals(_idUsuarioNavigation,value)) return;_idUsuarioNavigation = value;OnPropertyChanged(nameof(idUsuarioNavigation));}
        }
        public virtual ICollection<movimientosbancarios?> movimientosbancarios{
            get => _movimientosbancarios;
            // Only assigning a different collection notifies; items added to the current one do
            // not pass through here.
            set {if(object.Equals(_movimientosbancarios,value)) return;_movimientosbancarios = value;OnPropertyChanged(nameof(movimientosbancarios));}
        }
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        public event global::System.ComponentModel.PropertyChangedEventHandler? PropertyChanged;
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCode]
        protected void OnPropertyChanged([global::System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
            {
            // Builds the event args from the name given by each setter and routes them through the
            // virtual overload.
            OnPropertyChanged(new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }

        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCode]
        protected virtual void OnPropertyChanged(global::System.ComponentModel.PropertyChangedEventArgs eventArgs)
            {
            // With no subscribers nothing is raised.
            PropertyChanged?.Invoke(this, eventArgs);
            }
    }
}
