/*
 * Describes a document attached to a received invoice, with an optional file and user, as an
 * object that notifies its changes. Each setter skips a value equal to the stored one; otherwise
 * it stores the value and raises PropertyChanged with the matching PropertyChangedArgs entry. Tipo
 * is a raw int, and DescripcionTipo is recomputed from the nested enum on every read, so Tipo also
 * announces DescripcionTipo.
 */
namespace bdFactu.db;

using bdfactu;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
public class documentosfacturasrecibidas : INotifyPropertyChanged
{
    /// <summary>
    /// Enumeraciones del Tipo de documento
    /// </summary>
    public enum TipoDocumentoFacturaEnum
    {
        /// <summary>
        /// This enum is its own type, separate from the one nested in documentosfacturas even
        /// though the names and values match, so values of one cannot be assigned to the other
        /// without a cast.
        /// </summary>
        FACTURA_IMPRESA = 0,
        RECIBO = 1,
        ALBARAN = 2,
        OTROS = 99
    }

    #region propiedades y campos

    private int _idDocumento;
    private string? _descripcion;
    private DateTime? _fecha;
    private int? _idFichero;
    private int? _idFactura;
    private int? _idUsuario;
    /// <summary>
    /// This raw int sits behind Tipo, and nothing restricts it to enum members, so DescripcionTipo
    /// can show a bare number such as "7".
    /// </summary>
    private int _tipo;
    private facturasrecibidas? _idFacturaNavigation;
    private ficheros? _idFicheroNavigation;
    private usuarios? _idUsuarioNavigation;

    public int idDocumento {
        get => _idDocumento;
        set {
            if (_idDocumento == value) return;
            _idDocumento = value;
            OnPropertyChanged(PropertyChangedArgs.idDocumento);
        }
    }
    public string? Descripcion {
        get => _descripcion;
        set {
            // The ordinal comparison is case-sensitive and treats two nulls as equal, so "Recibo"
            // to "recibo" raises a notification but null to null does not.
            if (string.Equals(_descripcion, value, StringComparison.Ordinal)) return;
            _descripcion = value;
            OnPropertyChanged(PropertyChangedArgs.Descripcion);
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
    public int? idFichero {
        get => _idFichero;
        set {
            if (Nullable.Equals(_idFichero, value)) return;
            _idFichero = value;
            OnPropertyChanged(PropertyChangedArgs.idFichero);
        }
    }
    public int? idFactura {
        get => _idFactura;
        set {
            if (Nullable.Equals(_idFactura, value)) return;
            _idFactura = value;
            OnPropertyChanged(PropertyChangedArgs.idFactura);
        }
    }
    public int? idUsuario {
        get => _idUsuario;
        set {
            if (Nullable.Equals(_idUsuario, value)) return;
            _idUsuario = value;
            OnPropertyChanged(PropertyChangedArgs.idUsuario);
        }
    }
    public int Tipo {
        get => _tipo;
        set {
            if (_tipo == value) return;
            _tipo = value;
            // DescripcionTipo has no field, so this notification is how a bound view learns that
            // it changed; for example, setting 1 makes it read "RECIBO".
            OnPropertyChanged(PropertyChangedArgs.DescripcionTipo);
            OnPropertyChanged(PropertyChangedArgs.Tipo);
        }
    }
    public virtual facturasrecibidas? idFacturaNavigation {
        get => _idFacturaNavigation;
        set {
            // Equals(object, object) accepts null on either side and, unless facturasrecibidas
            // overrides Equals, treats only a different instance as a change; idFactura is left as
            // it is.
            if (Equals(_idFacturaNavigation, value)) return;
            _idFacturaNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idFacturaNavigation);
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
    public virtual usuarios? idUsuarioNavigation {
        get => _idUsuarioNavigation;
        set {
            if (Equals(_idUsuarioNavigation, value)) return;
            _idUsuarioNavigation = value;
            OnPropertyChanged(PropertyChangedArgs.idUsuarioNavigation);
        }
    }
    #endregion propiedades y campos
    #region campos calculados
    /// <summary>
    /// Campo calculado de la descripción del tipo
    /// </summary>
    public string DescripcionTipo => ((TipoDocumentoFacturaEnum)Tipo).ToString();
    #endregion campos calculados

    public event PropertyChangedEventHandler? PropertyChanged;

    /// <summary>
    /// When no name is passed, CallerMemberName supplies the calling member's name and a new args
    /// object is built; the setters pass PropertyChangedArgs entries instead.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string? propertyName = null) => OnPropertyChanged(new PropertyChangedEventArgs(propertyName));

    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) => PropertyChanged?.Invoke(this, eventArgs);
}
