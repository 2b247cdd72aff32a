/*
 * Represents one permission row keyed by an integer id, with a code, a description and collections
 * of related rows from six other tables. Each hand-written setter raises PropertyChanged only when
 * the value actually changes, through the two OnPropertyChanged overloads at the end.
 */
#pragma warning disable CS1591

namespace bdFactu.db
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using PropertyChanged;

    /// <summary>
    /// As in municipios, the weaver attribute sits alongside setters that already raise their own
    /// notifications.
    /// </summary>
    [AddINotifyPropertyChangedInterface]
    public class permisos : INotifyPropertyChanged
    {
        /// <summary>
        /// Compared with == because it is an int, so assigning the same id raises no event.
        /// </summary>
        public int idPermiso { get { return _idPermiso; } set { if (_idPermiso == value) return; _idPermiso = value; OnPropertyChanged(nameof(idPermiso)); } }

        private int _idPermiso;

        /// <summary>
        /// Ordinal comparison, so values that differ only in case count as a change and notify.
        /// </summary>
        public string CodigoPermiso { get { return _codigoPermiso; } set { if (string.Equals(_codigoPermiso, value, StringComparison.Ordinal)) return; _codigoPermiso = value; OnPropertyChanged(nameof(CodigoPermiso)); } }

        private string _codigoPermiso;

        public string Descripcion { get { return _descripcion; } set { if (string.Equals(_descripcion, value, StringComparison.Ordinal)) return; _descripcion = value; OnPropertyChanged(nameof(Descripcion)); } }

        private string _descripcion;

        /// <summary>
        /// Collections start as empty lists, so a new permission can be linked before it is saved.
        /// Replacing a collection notifies only when object.Equals reports a different object.
        /// </summary>
        public virtual System.Collections.Generic.ICollection<autorizacionesgrupos> autorizacionesgrupos { get { return _autorizacionesgrupos; } set { if (object.Equals(_autorizacionesgrupos, value)) return; _autorizacionesgrupos = value; OnPropertyChanged(nameof(autorizacionesgrupos)); } }

        private System.Collections.Generic.ICollection<autorizacionesgrupos> _autorizacionesgrupos = new System.Collections.Generic.List<autorizacionesgrupos>();

        public virtual System.Collections.Generic.ICollection<autorizacionesusuarios> autorizacionesusuarios { get { return _autorizacionesusuarios; } set { if (object.Equals(_autorizacionesusuarios, value)) return; _autorizacionesusuarios = value; OnPropertyChanged(nameof(autorizacionesusuarios)); } }

        private System.Collections.Generic.ICollection<autorizacionesusuarios> _autorizacionesusuarios = new System.Collections.Generic.List<autorizacionesusuarios>();

        public virtual System.Collections.Generic.ICollection<cajas> cajas { get { return _cajas; } set { if (object.Equals(_cajas, value)) return; _cajas = value; OnPropertyChanged(nameof(cajas)); } }

        private System.Collections.Generic.ICollection<cajas> _cajas = new System.Collections.Generic.List<cajas>();

        public virtual System.Collections.Generic.ICollection<menus> menus { get { return _menus; } set { if (object.Equals(_menus, value)) return; _menus = value; OnPropertyChanged(nameof(menus)); } }

        private System.Collections.Generic.ICollection<menus> _menus = new System.Collections.Generic.List<menus>();

        public virtual System.Collections.Generic.ICollection<plantillas> plantillas { get { return _plantillas; } set { if (object.Equals(_plantillas, value)) return; _plantillas = value; OnPropertyChanged(nameof(plantillas)); } }

        private System.Collections.Generic.ICollection<plantillas> _plantillas = new System.Collections.Generic.List<plantillas>();

        public virtual System.Collections.Generic.ICollection<procesos> procesos { get { return _procesos; } set { if (object.Equals(_procesos, value)) return; _procesos = value; OnPropertyChanged(nameof(procesos)); } }

        private System.Collections.Generic.ICollection<procesos> _procesos = new System.Collections.Generic.List<procesos>();

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The setters pass nameof explicitly; CallerMemberName fills the name only for calls made
        /// without an argument.
        /// </summary>
        protected void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Virtual so a derived type can intercept every notification; the null-conditional call
        /// does nothing when there are no subscribers.
        /// </summary>
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            PropertyChanged?.Invoke(this, eventArgs);
        }
    }
}
