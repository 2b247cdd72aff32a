/*
 * Models one bank-statement line as an Entity Framework Core entity that raises change
 * notifications, so that a bound view refreshes whenever a value really changes. Each setter
 * ignores a value equal to the current one, stores the new value, and then raises the
 * notifications listed for it. Whether a line counts as reconciled is worked out from its stored
 * reconciliation id, the reconciliation currently being edited (ConciliacionActual_TMP, not saved
 * to the database) and an optional cached tick. ConciliadoEn turns the same inputs into a label,
 * so every setter that feeds it also raises its name.
 */
using System;
using Microsoft.EntityFrameworkCore;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using rennoNo8;
using renveVik;

namespace bdFactu.db
{
    public class movimientosbancarios : INotifyPropertyChanged
    {
        public int idMovimientoBancario
        {
            get => _idMovimientoBancario;
            set
            {
                // The equality guard keeps a repeated assignment, such as one made while the
                // context fills the entity, from raising a notification that changes nothing.
                if (_idMovimientoBancario == value)
                {
                    return;
                }

                _idMovimientoBancario = value;
                // The setter passes a stored PropertyChangedEventArgs, which goes straight to the
                // virtual overload without building a new args object.
                OnPropertyChanged(bdfactu.PropertyChangedArgs.idMovimientoBancario);
            }
        }
        public int idExtractoBancario
        {
            get => _idExtractoBancario;
            set
            {
                if (_idExtractoBancario == value)
                {
                    return;
                }

                _idExtractoBancario = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.idExtractoBancario);
            }
        }
        public DateOnly FechaOperacion
        {
            get => _fechaOperacion;
            set
            {
                if (_fechaOperacion == value)
                {
                    return;
                }

                _fechaOperacion = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.FechaOperacion);
            }
        }
        public DateOnly FechaValor
        {
            get => _fechaValor;
            set
            {
                if (_fechaValor == value)
                {
                    return;
                }

                _fechaValor = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.FechaValor);
            }
        }
        public string? CodigoConcepto
        {
            get => _codigoConcepto;
            set
            {
                if (_codigoConcepto == value)
                {
                    return;
                }

                _codigoConcepto = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.CodigoConcepto);
            }
        }
        public string? ConceptoPropio
        {
            get => _conceptoPropio;
            set
            {
                if (_conceptoPropio == value)
                {
                    return;
                }

                _conceptoPropio = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.ConceptoPropio);
            }
        }
        public double Importe
        {
            get => _importe;
            set
            {
                if (_importe == value)
                {
                    return;
                }

                _importe = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.Importe);
            }
        }
        public string? NumeroDocumento
        {
            get => _numeroDocumento;
            set
            {
                if (_numeroDocumento == value)
                {
                    return;
                }

                _numeroDocumento = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.NumeroDocumento);
            }
        }
        public string? ReferenciaBanco
        {
            get => _referenciaBanco;
            set
            {
                if (_referenciaBanco == value)
                {
                    return;
                }

                _referenciaBanco = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.ReferenciaBanco);
            }
        }
        public string? Detalle
        {
            get => _detalle;
            set
            {
                if (_detalle == value)
                {
                    return;
                }

                _detalle = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.Detalle);
            }
        }
        /// <summary>
        /// The nullable id tells whether the line belongs to a reconciliation at all, and both
        /// computed properties below read it.
        /// </summary>
        public int? idConciliacion
        {
            get => _idConciliacion;
            set
            {
                if (_idConciliacion == value)
                {
                    return;
                }

                _idConciliacion = value;
                // Conciliado and ConciliadoEn are computed from this id, so their notifications
                // are raised too, or a bound view would keep showing the old tick and label.
                OnPropertyChanged(bdfactu.PropertyChangedArgs.Conciliado);
                OnPropertyChanged(bdfactu.PropertyChangedArgs.ConciliadoEn);
                OnPropertyChanged(bdfactu.PropertyChangedArgs.idConciliacion);
            }
        }
        public virtual conciliacionesbancarias? idConciliacionNavigation
        {
            get => _idConciliacionNavigation;
            set
            {
                if (Equals(_idConciliacionNavigation, value))
                {
                    return;
                }

                _idConciliacionNavigation = value;
                // ConciliadoEn reads Anno and Mes from this navigation, so its label is refreshed
                // as well. This setter does not change idConciliacion.
                OnPropertyChanged(bdfactu.PropertyChangedArgs.ConciliadoEn);
                OnPropertyChanged(bdfactu.PropertyChangedArgs.idConciliacionNavigation);
            }
        }
        public virtual extractosbancarios? idExtractoBancarioNavigation
        {
            get => _idExtractoBancarioNavigation;
            set
            {
                if (Equals(_idExtractoBancarioNavigation, value))
                {
                    return;
                }

                _idExtractoBancarioNavigation = value;
                OnPropertyChanged(bdfactu.PropertyChangedArgs.idExtractoBancarioNavigation);
            }
        }

        /// <summary>
        /// NotMapped keeps EF Core from mapping this computed flag to a column.
        /// </summary>
        [NotMapped]
        public virtual bool Conciliado
        {
            get
            {
                // Si está la variable para evitar recargar la info, está última
                if (_Conciliado.HasValue)
                {
                    // Once the setter has run, the cached tick wins over everything below. The
                    // shown code never clears it, so a later change to idConciliacion or to the
                    // current reconciliation does not alter the result.
                    return _Conciliado.Value;
                }

                // Si se indica una conciliación, comprobar si es la misma para el banco seleccionado
                if (ConciliacionActual_TMP != null)
                {
                    // A line already held by a different reconciliation shows as unticked while
                    // another one is edited. For example, with the current reconciliation 5 and
                    // the line's id 3, the result is false.
                    if (ConciliacionActual_TMP.idConciliacion != idConciliacion && idConciliacion != null) { return false; }
                    // When the ids match, the result is true. When the line has no reconciliation
                    // id (null), the result is false.
                    return (idConciliacion != null ? true : false);
                }

                // With no reconciliation being edited, any non-null id means the line is
                // reconciled.
                return (idConciliacion != null ? true : false);
            }
            // A ticked line joins the reconciliation being edited; an unticked one leaves it.
            set { _Conciliado = value; idConciliacionNavigation = value ? ConciliacionActual_TMP : null; OnPropertyChanged(bdfactu.PropertyChangedArgs.Conciliado); }
        }
        /// <summary>
        /// This holds the reconciliation currently being edited. Being NotMapped, it lives only in
        /// memory and must be assigned before Conciliado and ConciliadoEn can compare against it.
        /// </summary>
        [NotMapped]
        public virtual conciliacionesbancarias? ConciliacionActual_TMP
        {
            get => _conciliacionActual_TMP;
            set
            {
                if (Equals(_conciliacionActual_TMP, value))
                {
                    return;
                }

                _conciliacionActual_TMP = value;
                // Both computed properties depend on this value, so their notifications are raised
                // before the property's own.
                OnPropertyChanged(bdfactu.PropertyChangedArgs.Conciliado);
                OnPropertyChanged(bdfactu.PropertyChangedArgs.ConciliadoEn);
                OnPropertyChanged(bdfactu.PropertyChangedArgs.ConciliacionActual_TMP);
            }
        }
        /// <summary>
        /// ConciliadoEn has a getter only and never raises its own notification, so the setters it
        /// depends on raise it instead.
        /// </summary>
        public string ConciliadoEn
        {
            get
            {
                // Leer en qué conciliación está si se indica una conciliación y esa es distinta de la del movimiento
                if (ConciliacionActual_TMP != null && idConciliacion != null && ConciliacionActual_TMP.idConciliacion != idConciliacion)
                {
                    // For example, a line whose idConciliacion is 3 yields "Nº Conc.: 3
                    // (Anno-Mes)" with the loaded navigation's values. The label only builds when
                    // the navigation has been loaded alongside the id.
                    return "Nº Conc.: " + idConciliacion + " (" + idConciliacionNavigation.Anno + "-" + idConciliacionNavigation.Mes + ")";
                }

                // The label is empty when nothing is being edited, when the line has no
                // reconciliation, or when it belongs to the one being edited.
                return "";
            }
        }

        public event PropertyChangedEventHandler? PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the name of the calling property when the caller passes no
        /// name.
        /// </summary>
        [DebuggerNonUserCode]
        protected void OnPropertyChanged([CallerMemberName] string? propertyName = null)
        {
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// This virtual overload is the single point where the event is raised, so a subclass can
        /// override it to see every notification.
        /// </summary>
        [DebuggerNonUserCode]
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            // The null-conditional call makes raising the event a no-op when no handler is
            // subscribed.
            PropertyChanged?.Invoke(this, eventArgs);
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idMovimientoBancario;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idExtractoBancario;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateOnly _fechaOperacion;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateOnly _fechaValor;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string? _codigoConcepto = null;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string? _conceptoPropio = null;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _importe;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string? _numeroDocumento = null;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string? _referenciaBanco = null;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string? _detalle = null;

        /// <summary>
        /// The backing field for the reconciliation id. A null value means the line is not in any
        /// reconciliation.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int? _idConciliacion;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private conciliacionesbancarias? _idConciliacionNavigation;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private extractosbancarios? _idExtractoBancarioNavigation = null;

        /// <summary>
        /// A null value means Conciliado is derived from the ids. Once the setter has stored a
        /// tick, this field holds that answer.
        /// </summary>
        private bool? _Conciliado;

        /// <summary>
        /// The backing field for ConciliacionActual_TMP. Its setter compares it with Equals, so a
        /// different instance with equal values causes no notification if the type defines value
        /// equality.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private conciliacionesbancarias? _conciliacionActual_TMP;
    }

}
