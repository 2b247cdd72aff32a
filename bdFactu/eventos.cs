/*
 * Holds one eventos record (description, phones, email, contact, dates, address and links to
 * entidades, usuarios, municipios, facturas and presupuestos) and reports each real change through
 * PropertyChanged. Each setter compares the new value with its backing field, returns early when
 * they match, and otherwise stores it and calls the string overload of OnPropertyChanged, which
 * forwards to the virtual overload. DireccionCompleta has no field: it is rebuilt from Direccion,
 * CodigoPostal and CodigoMunicipioNavigation on every read, so the setters of those three also
 * announce it.
 */
using System;using System.ComponentModel;using System.Collections.Generic;using renveVik.Extensiones;
using System.Diagnostics;using System.Runtime.CompilerServices;
namespace bdFactu.db{
    
    public class eventos : INotifyPropertyChanged
    {
        private int _idEvento;
        private string? _descripcion = null;
        private int? _idEntidad;
        private string? _telefono1;
        private string? _telefono2;
        private string? _email;
        private string? _personaContacto;
        private DateOnly _fechaAlta;
        private DateOnly? _fechaBaja;
        private int? _idUsuario;
        private string? _direccion;
        private string? _codigoPostal;
        private string? _codigoMunicipio;
        private string? _observaciones;
        private municipios? _codigoMunicipioNavigation;
        /// <summary>
        /// Starts as an empty list, as does _presupuestos, so a new instance exposes an empty
        /// collection rather than null.
        /// </summary>
        private ICollection<facturas?> _facturas = new List<facturas?>();
        private entidades? _idEntidadNavigation;
        private usuarios? _idUsuarioNavigation;
        private ICollection<presupuestos?> _presupuestos = new List<presupuestos?>();
        public int idEvento
        {
            get => _idEvento;
            set {if(_idEvento==value) return;_idEvento = value;OnPropertyChanged(nameof(idEvento));}
        }
        public string? Descripcion
        {
            get => _descripcion;
            // Ordinal comparison matches exact characters, so changing "abc" to "ABC" counts as a
            // change and raises the event, while null to null returns early.
            set {if(string.Equals(_descripcion, value, StringComparison.Ordinal)) return;_descripcion = value;OnPropertyChanged(nameof(Descripcion));}
        }
        public int? idEntidad
        {
            get => _idEntidad;
            // Null to null returns early. A null field with a non-null value falls through and
            // stores it. A non-null field compared with null gives Equals false, so going from 5
            // to null also stores and notifies.
            set {if(_idEntidad is null && value is null || _idEntidad is not null && _idEntidad.Equals(value)) return;_idEntidad = value;OnPropertyChanged(nameof(idEntidad));}
        }
        public string? Telefono1
        {
            get => _telefono1;
            set {if(string.Equals(_telefono1, value, StringComparison.Ordinal)) return;_telefono1 = value;OnPropertyChanged(nameof(Telefono1));}
        }
        public string? Telefono2
        {
            get => _telefono2;
            set {if(string.Equals(_telefono2, value, StringComparison.Ordinal)) return;_telefono2 = value;OnPropertyChanged(nameof(Telefono2));}
        }
        public string? Email
        {
            get => _email;
            set {if(string.Equals(_email, value, StringComparison.Ordinal)) return;_email = value;OnPropertyChanged(nameof(Email));}
        }
        public string? PersonaContacto
        {
            get => _personaContacto;
            set {if(string.Equals(_personaContacto, value, StringComparison.Ordinal)) return;_personaContacto = value;OnPropertyChanged(nameof(PersonaContacto));}
        }
        public DateOnly FechaAlta
        {
            get => _fechaAlta;
            // DateOnly equality compares the calendar day, so assigning the same day again raises
            // nothing.
            set {if(_fechaAlta==value) return;_fechaAlta = value;OnPropertyChanged(nameof(FechaAlta));}
        }
        public DateOnly? FechaBaja
        {
            get => _fechaBaja;
            set {if(_fechaBaja is null && value is null || _fechaBaja is not null && _fechaBaja.Equals(value)) return;_fechaBaja = value;OnPropertyChanged(nameof(FechaBaja));}
        }
        public int? idUsuario
        {
            get => _idUsuario;
            set {if(_idUsuario is null && value is null || _idUsuario is not null && _idUsuario.Equals(value)) return;_idUsuario = value;OnPropertyChanged(nameof(idUsuario));}
        }
        public string? Direccion
        {
            get => _direccion;
            // DireccionCompleta is announced before Direccion because its text is built from this
            // field; the field is already stored, so a listener re-reading it sees the new
            // address.
            set {if(string.Equals(_direccion, value, StringComparison.Ordinal)) return;_direccion = value;OnPropertyChanged(nameof(DireccionCompleta));OnPropertyChanged(nameof(Direccion));}
        }
        public string? CodigoPostal
        {
            get => _codigoPostal;
            set {if(string.Equals(_codigoPostal, value, StringComparison.Ordinal)) return;_codigoPostal = value;OnPropertyChanged(nameof(DireccionCompleta));OnPropertyChanged(nameof(CodigoPostal));}
        }
        public string? CodigoMunicipio
        {
            get => _codigoMunicipio;
            // DireccionCompleta reads CodigoMunicipioNavigation, not this code, so this setter
            // does not announce it; the text changes only when the navigation object is set.
            set {if(string.Equals(_codigoMunicipio, value, StringComparison.Ordinal)) return;_codigoMunicipio = value;OnPropertyChanged(nameof(CodigoMunicipio));}
        }
        public string? Observaciones
        {
            get => _observaciones;
            set {if(string.Equals(_observaciones, value, StringComparison.Ordinal)) return;_observaciones = value;OnPropertyChanged(nameof(Observaciones));}
        }
        public virtual municipios? CodigoMunicipioNavigation
        {
            get => _codigoMunicipioNavigation;
            // object.Equals returns true for two nulls and otherwise defers to the instance's
            // Equals. A new municipality changes both its name and province in DireccionCompleta,
            // hence the extra notification.
            set {if(object.Equals(_codigoMunicipioNavigation,value)) return;_codigoMunicipioNavigation = value;OnPropertyChanged(nameof(DireccionCompleta));OnPropertyChanged(nameof(CodigoMunicipioNavigation));}
        }
        public virtual ICollection<facturas?> facturas
        {
            get => _facturas;
            // Only replacing the whole collection raises facturas; adding or removing items on the
            // current collection does not pass through this setter.
            set {if(object.Equals(_facturas,value)) return;_facturas = value;OnPropertyChanged(nameof(facturas));}
        }
        public virtual entidades? idEntidadNavigation
        {
            get => _idEntidadNavigation;
            set {if(object.Equals(_idEntidadNavigation,value)) return;_idEntidadNavigation = value;OnPropertyChanged(nameof(idEntidadNavigation));}
        }
        public virtual usuarios? idUsuarioNavigation
        {
            get => _idUsuarioNavigation;
            set {if(object.Equals(_idUsuarioNavigation,value)) return;_idUsuarioNavigation = value;OnPropertyChanged(nameof(idUsuarioNavigation));}
        }
        public virtual ICollection<presupuestos?> presupuestos
        {
            get => _presupuestos;
            set {if(object.Equals(_presupuestos,value)) return;_presupuestos = value;OnPropertyChanged(nameof(presupuestos));}
        }
        public string? DireccionCompleta
        {
            get {
            if(CodigoMunicipioNavigation!=null){
                // Names are compared with null mapped to "", so null and empty count as equal.
                // With Direccion "D", CodigoPostal "C", municipality "M" and province "P" the
                // result is "D C M (P)"; if both names are "M" it is "D C M". Null parts
                // concatenate as empty, leaving extra spaces.
                if((CodigoMunicipioNavigation.Nombre??"")!=(CodigoMunicipioNavigation.provincias.Nombre??"")) return Direccion+" "+CodigoPostal+" "+CodigoMunicipioNavigation.Nombre+" ("+CodigoMunicipioNavigation.provincias.Nombre+ ")";
                else return Direccion+" "+CodigoPostal+" "+CodigoMunicipioNavigation.Nombre;
            }else return Direccion.NothingAVacio() ;
        }
        }
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        public event global::System.ComponentModel.PropertyChangedEventHandler? PropertyChanged;
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCode]
        protected void OnPropertyChanged([global::System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
            {
            // Wraps the name in event args and goes through the virtual overload, so an override
            // there sees every notification. CallerMemberName would supply the caller's name if
            // omitted, but each setter here passes it with nameof.
            OnPropertyChanged(new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }

        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCode]
        protected virtual void OnPropertyChanged(global::System.ComponentModel.PropertyChangedEventArgs eventArgs)
            {
            // With no subscribers the null-conditional call does nothing; handlers run
            // synchronously on the thread that set the property.
            PropertyChanged?.Invoke(this, eventArgs);
            }
    }
}
