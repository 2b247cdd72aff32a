/*
 * Holds one expedientesentidades record carrying Descripcion, Fecha, an EsAdvertencia flag and
 * optional ids and navigation objects for ficheros, entidades and usuarios, and raises
 * PropertyChanged for each property that actually changes. Each setter compares against its
 * backing field and returns without notifying when equal; otherwise it stores the value and calls
 * OnPropertyChanged with the property name, which builds the event args and hands them to the
 * virtual overload. An id and its navigation object are separate properties, and setting one
 * neither updates nor announces the other.
 */
using System;using System.ComponentModel;using System.Collections.Generic;
using System.Diagnostics;using System.Runtime.CompilerServices;
namespace bdFactu.db{
    
    public class expedientesentidades : INotifyPropertyChanged
    {
        private int _idExpediente;
        private string? _descripcion;
        private DateTime? _fecha;
        private int? _idFichero;
        private int? _idEntidad;
        private int? _idUsuario;
        private bool _esAdvertencia;
        private entidades? _idEntidadNavigation;
        private ficheros? _idFicheroNavigation;
        private usuarios? _idUsuarioNavigation;
        public int idExpediente
        {
            get => _idExpediente;
            set {if(_idExpediente==value) return;_idExpediente = value;OnPropertyChanged(nameof(idExpediente));}
        }
        public string? Descripcion
        {
            get => _descripcion;
            set {if(string.Equals(_descripcion, value, StringComparison.Ordinal)) return;_descripcion = value;OnPropertyChanged(nameof(Descripcion));}
        }
        public DateTime? Fecha
        {
            get => _fecha;
            // DateTime equality compares ticks only, so replacing a value with one of the same
            // ticks but a different Kind counts as unchanged and raises nothing.
            set {if(_fecha is null && value is null || _fecha is not null && _fecha.Equals(value)) return;_fecha = value;OnPropertyChanged(nameof(Fecha));}
        }
        public int? idFichero
        {
            get => _idFichero;
            // Changing idFichero leaves idFicheroNavigation as it is; the two stay in step only if
            // the caller sets both.
            set {if(_idFichero is null && value is null || _idFichero is not null && _idFichero.Equals(value)) return;_idFichero = value;OnPropertyChanged(nameof(idFichero));}
        }
        public int? idEntidad
        {
            get => _idEntidad;
            set {if(_idEntidad is null && value is null || _idEntidad is not null && _idEntidad.Equals(value)) return;_idEntidad = value;OnPropertyChanged(nameof(idEntidad));}
        }
        public int? idUsuario
        {
            get => _idUsuario;
            set {if(_idUsuario is null && value is null || _idUsuario is not null && _idUsuario.Equals(value)) return;_idUsuario = value;OnPropertyChanged(nameof(idUsuario));}
        }
        public bool EsAdvertencia
        {
            get => _esAdvertencia;
            // Defaults to false on a new instance; setting false again raises nothing.
            set {if(_esAdvertencia==value) return;_esAdvertencia = value;OnPropertyChanged(nameof(EsAdvertencia));}
        }
        public virtual entidades? idEntidadNavigation
        {
            get => _idEntidadNavigation;
            set {if(object.Equals(_idEntidadNavigation,value)) return;_idEntidadNavigation = value;OnPropertyChanged(nameof(idEntidadNavigation));}
        }
        public virtual ficheros? idFicheroNavigation
        {
            get => _idFicheroNavigation;
            // object.Equals treats two nulls as equal and otherwise uses the instance's Equals, so
            // clearing an already null navigation is silent.
            set {if(object.Equals(_idFicheroNavigation,value)) return;_idFicheroNavigation = value;OnPropertyChanged(nameof(idFicheroNavigation));}
        }
        public virtual usuarios? idUsuarioNavigation
        {
            get => _idUsuarioNavigation;
            set {if(object.Equals(_idUsuarioNavigation,value)) return;_idUsuarioNavigation = value;OnPropertyChanged(nameof(idUsuarioNavigation));}
        }
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        public event global::System.ComponentModel.PropertyChangedEventHandler? PropertyChanged;
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCode]
        protected void OnPropertyChanged([global::System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
            {
            // Every setter reaches here with an explicit nameof, so the CallerMemberName default
            // is not relied on.
            OnPropertyChanged(new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }

        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.1.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCode]
        protected virtual void OnPropertyChanged(global::System.ComponentModel.PropertyChangedEventArgs eventArgs)
            {
            // Does nothing when no handler is attached.
            PropertyChanged?.Invoke(this, eventArgs);
            }
    }
}
