/*
 * Represents a document attached to a budget as an object that notifies its changes and has no
 * computed values. Each setter skips an assignment equal to the current value; otherwise it stores
 * the value and raises PropertyChanged only for that property, using the matching
 * PropertyChangedArgs entry. Each key and its navigation (file, budget, document type, user) is an
 * independent field, and nothing here keeps an id and its navigation in agreement.
 */
namespace bdFactu.db;

using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using bdfactu;
public class documentospresupuestos : INotifyPropertyChanged
{
    private int _idDocumento;
    private int _idPresupuesto;
    /// <summary>
    /// The document type is an int key with an enumeraciones navigation. The invoice documents
    /// differ: they hold a Tipo value that a nested enum names.
    /// </summary>
    private int _idTipoDocumento;
    private int? _idFichero;
    private DateTime? _fecha;
    private string? _descripcion;
    /// <summary>
    /// idUsuario and idPresupuesto are non-nullable and default to 0, while idFichero may be null.
    /// </summary>
    private int _idUsuario;
    private ficheros? _idFicheroNavigation;

    public int idDocumento {
        get => _idDocumento;
        set {
            if (_idDocumento == value) return;
            _idDocumento = value;
            OnPropertyChanged(PropertyChangedArgs.idDocumento);
        }
    }
    public int idPresupuesto {
        get => _idPresupuesto;
        set {
            if (_idPresupuesto == value) return;
            _idPresupuesto = value;
            OnPropertyChanged(PropertyChangedArgs.idPresupuesto);
        }
    }
    public int idTipoDocumento {
        get => _idTipoDocumento;
        set {
            if (_idTipoDocumento == value) return;
            _idTipoDocumento = value;
            OnPropertyChanged(PropertyChangedArgs.idTipoDocumento);
        }
    }
    public int? idFichero {
        get => _idFichero;
        set {
            // Nullable.Equals treats two nulls as equal, so assigning null to an idFichero that is
            // already empty raises no event.
            if (Nullable.Equals(_idFichero, value)) return;
            _idFichero = value;
            OnPropertyChanged(PropertyChangedArgs.idFichero);
        }
    }
    public DateTime? Fecha {
        get => _fecha;
        set {
            if (Nullable.Equals(_fecha, value)) return;
            _fecha = value;
            OnPropertyChanged(PropertyChangedArgs.Fecha);
        }
    }
    public string? Descripcion {
        get => _descripcion;
        set {
            // The comparison is ordinal and case-sensitive, so a change that only alters letter
            // case still raises a notification.
            if (string.Equals(_descripcion, value, StringComparison.Ordinal)) return;
            _descripcion = value;
            OnPropertyChanged(PropertyChangedArgs.Descripcion);
        }
    }
    public int idUsuario {
        get => _idUsuario;
        set {
            if (_idUsuario == value) return;
            _idUsuario = value;
            OnPropertyChanged(PropertyChangedArgs.idUsuario);
        }
    }
    public virtual ficheros? idFicheroNavigation {
        get => _idFicheroNavigation;
        set {
            if (Equals(_idFicheroNavigation, value)) return;
            _idFicheroNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idFicheroNavigation);
        }
    }
    public virtual presupuestos idPresupuestoNavigation {
        get => _idPresupuestoNavigation;
        set {
            // Equals(object, object) accepts null on either side and, unless presupuestos
            // overrides Equals, treats only a different instance as a change.
            if (Equals(_idPresupuestoNavigation, value)) return;
            _idPresupuestoNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idPresupuestoNavigation);
        }
    }

    private presupuestos? _idPresupuestoNavigation = null;

    public virtual enumeraciones idTipoDocumentoNavigation {
        get => _idTipoDocumentoNavigation;
        set {
            if (Equals(_idTipoDocumentoNavigation, value)) return;
            _idTipoDocumentoNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idTipoDocumentoNavigation);
        }
    }

    private enumeraciones? _idTipoDocumentoNavigation = null;

    public virtual usuarios idUsuarioNavigation {
        get => _idUsuarioNavigation;
        set {
            if (Equals(_idUsuarioNavigation, value)) return;
            _idUsuarioNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idUsuarioNavigation);
        }
    }

    private usuarios? _idUsuarioNavigation = null;

    public event PropertyChangedEventHandler? PropertyChanged;

    /// <summary>
    /// CallerMemberName fills in the name when none is passed, and this overload builds a new args
    /// object; the setters pass PropertyChangedArgs entries instead.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string? propertyName = null) => OnPropertyChanged(new PropertyChangedEventArgs(propertyName));

    /// <summary>
    /// All notifications pass through this virtual method, so a subclass can observe or change
    /// every one; when there are no subscribers, it does nothing.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) => PropertyChanged?.Invoke(this, eventArgs);
}
