/*
 * Represents a document attached to an issued invoice, with an optional file and user, as an
 * object that notifies its changes. Each setter ignores an assignment equal to the stored value;
 * otherwise it stores the value and raises PropertyChanged with the matching PropertyChangedArgs
 * entry. Tipo holds the document kind as a raw int. DescripcionTipo turns that int into a name
 * through the nested enum on every read, so the Tipo setter also announces DescripcionTipo.
 */
namespace bdFactu.db;

using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using bdfactu;
public class documentosfacturas : INotifyPropertyChanged
{
    /// <summary>
    /// Enumeraciones del Tipo de documento
    /// </summary>
    public enum TipoDocumentoFacturaEnum
    {
        /// <summary>
        /// DescripcionTipo can name only these four values, 0, 1, 2 and 99. Any other Tipo, such as
        /// 5, is printed by Enum.ToString as the number "5".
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
    /// <summary>
    /// The nullable keys let a document exist without a file, an invoice or a user. The navigation
    /// fields below are separate, and no setter keeps them in step with these keys.
    /// </summary>
    private int? _idFichero;
    private int? _idFactura;
    private int? _idUsuario;
    private int _tipo;
    private facturas? _idFacturaNavigation;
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
    public string Descripcion {
        get => _descripcion;
        set {
            if (string.Equals(_descripcion, value, StringComparison.Ordinal)) return;
            _descripcion = value;
            OnPropertyChanged(PropertyChangedArgs.Descripcion);
        }
    }
    public DateTime? Fecha {
        get => _fecha;
        set {
            // Nullable.Equals counts two nulls as equal and a null versus a value as different, so
            // clearing a date that is already empty raises nothing.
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
            // Both events are raised after the field is stored, so either handler reads the new
            // kind; for example, 99 gives "OTROS".
            OnPropertyChanged(PropertyChangedArgs.DescripcionTipo);
            OnPropertyChanged(PropertyChangedArgs.Tipo);
        }
    }
    public virtual facturas? idFacturaNavigation {
        get => _idFacturaNavigation;
        set {
            // Equals(object, object) accepts null on either side and, unless facturas overrides
            // Equals, counts only a different instance as a change.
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

    protected void OnPropertyChanged([CallerMemberName] string? propertyName = null) => OnPropertyChanged(new PropertyChangedEventArgs(propertyName));

    /// <summary>
    /// Every notification passes through this virtual method, so a subclass can see all of them;
    /// when there are no subscribers, nothing happens.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) => PropertyChanged?.Invoke(this, eventArgs);
}
