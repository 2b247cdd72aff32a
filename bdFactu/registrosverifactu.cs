using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class registrosverifactu : INotifyPropertyChanged
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idRegistro;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idRespuestaVerifactu;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _operacion;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _tipoFactura;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateTime _fechaGeneracion;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _estado;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idRegistroAnterior;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _huella;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateTime? _fechaEncadenado;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _errorVerifactu;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idFactura;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _otrosDatos;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idRegistroCorreccion;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idBloque;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private registrosverifactu _inverseidRegistroAnteriorNavigation;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private registrosverifactu _inverseidRegistroCorreccionNavigation;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private facturas _idFacturaNavigation = null;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private registrosverifactu _idRegistroAnteriorNavigation;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private registrosverifactu _idRegistroCorreccionNavigation;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private peticionesverifactu _idRespuestaVerifactuNavigation;

    public int idRegistro
    {
        get => _idRegistro;
        set
        {
            if (_idRegistro == value)
                return;

            _idRegistro = value;
            OnPropertyChanged(nameof(idRegistro));
        }
    }

    public int? idRespuestaVerifactu
    {
        get => _idRespuestaVerifactu;
        set
        {
            if (Nullable.Equals(_idRespuestaVerifactu, value))
                return;

            _idRespuestaVerifactu = value;
            OnPropertyChanged(nameof(idRespuestaVerifactu));
        }
    }

    public int Operacion
    {
        get => _operacion;
        set
        {
            if (_operacion == value)
                return;

            _operacion = value;
            OnPropertyChanged(nameof(DescripcionOperacion));
            OnPropertyChanged(nameof(Operacion));
        }
    }

    public int TipoFactura
    {
        get => _tipoFactura;
        set
        {
            if (_tipoFactura == value)
                return;

            _tipoFactura = value;
            OnPropertyChanged(nameof(TipoFactura));
        }
    }

    public DateTime FechaGeneracion
    {
        get => _fechaGeneracion;
        set
        {
            if (DateTime.Equals(_fechaGeneracion, value))
                return;

            _fechaGeneracion = value;
            OnPropertyChanged(nameof(FechaGeneracion));
        }
    }

    public int Estado
    {
        get => _estado;
        set
        {
            if (_estado == value)
                return;

            _estado = value;
            OnPropertyChanged(nameof(DescripcionEstado));
            OnPropertyChanged(nameof(Estado));
        }
    }

    public int? idRegistroAnterior
    {
        get => _idRegistroAnterior;
        set
        {
            if (Nullable.Equals(_idRegistroAnterior, value))
                return;

            _idRegistroAnterior = value;
            OnPropertyChanged(nameof(idRegistroAnterior));
        }
    }

    public string Huella
    {
        get => _huella;
        set
        {
            if (string.Equals(_huella, value, StringComparison.Ordinal))
                return;

            _huella = value;
            OnPropertyChanged(nameof(Huella));
        }
    }

    public DateTime? FechaEncadenado
    {
        get => _fechaEncadenado;
        set
        {
            if (Nullable.Equals(_fechaEncadenado, value))
                return;

            _fechaEncadenado = value;
            OnPropertyChanged(nameof(FechaEncadenado));
        }
    }

    public string ErrorVerifactu
    {
        get => _errorVerifactu;
        set
        {
            if (string.Equals(_errorVerifactu, value, StringComparison.Ordinal))
                return;

            _errorVerifactu = value;
            OnPropertyChanged(nameof(ErrorVerifactu));
        }
    }

    public int idFactura
    {
        get => _idFactura;
        set
        {
            if (_idFactura == value)
                return;

            _idFactura = value;
            OnPropertyChanged(nameof(idFactura));
        }
    }

    public string OtrosDatos
    {
        get => _otrosDatos;
        set
        {
            if (string.Equals(_otrosDatos, value, StringComparison.Ordinal))
                return;

            _otrosDatos = value;
            OnPropertyChanged(nameof(OtrosDatos));
        }
    }

    public int? idRegistroCorreccion
    {
        get => _idRegistroCorreccion;
        set
        {
            if (Nullable.Equals(_idRegistroCorreccion, value))
                return;

            _idRegistroCorreccion = value;
            OnPropertyChanged(nameof(idRegistroCorreccion));
        }
    }

    public int idBloque
    {
        get => _idBloque;
        set
        {
            if (_idBloque == value)
                return;

            _idBloque = value;
            OnPropertyChanged(nameof(idBloque));
        }
    }

    public virtual registrosverifactu InverseidRegistroAnteriorNavigation
    {
        get => _inverseidRegistroAnteriorNavigation;
        set
        {
            if (Equals(_inverseidRegistroAnteriorNavigation, value))
                return;

            _inverseidRegistroAnteriorNavigation = value;
            OnPropertyChanged(nameof(InverseidRegistroAnteriorNavigation));
        }
    }

    public virtual registrosverifactu InverseidRegistroCorreccionNavigation
    {
        get => _inverseidRegistroCorreccionNavigation;
        set
        {
            if (Equals(_inverseidRegistroCorreccionNavigation, value))
                return;

            _inverseidRegistroCorreccionNavigation = value;
            OnPropertyChanged(nameof(InverseidRegistroCorreccionNavigation));
        }
    }

    public virtual facturas idFacturaNavigation
    {
        get => _idFacturaNavigation;
        set
        {
            if (Equals(_idFacturaNavigation, value))
                return;

            _idFacturaNavigation = value;
            OnPropertyChanged(nameof(idFacturaNavigation));
        }
    }

    public virtual registrosverifactu idRegistroAnteriorNavigation
    {
        get => _idRegistroAnteriorNavigation;
        set
        {
            if (Equals(_idRegistroAnteriorNavigation, value))
                return;

            _idRegistroAnteriorNavigation = value;
            OnPropertyChanged(nameof(idRegistroAnteriorNavigation));
        }
    }

    public virtual registrosverifactu idRegistroCorreccionNavigation
    {
        get => _idRegistroCorreccionNavigation;
        set
        {
            if (Equals(_idRegistroCorreccionNavigation, value))
                return;

            _idRegistroCorreccionNavigation = value;
            OnPropertyChanged(nameof(idRegistroCorreccionNavigation));
        }
    }

    public virtual peticionesverifactu idRespuestaVerifactuNavigation
    {
        get => _idRespuestaVerifactuNavigation;
        set
        {
            if (Equals(_idRespuestaVerifactuNavigation, value))
                return;

            _idRespuestaVerifactuNavigation = value;
            OnPropertyChanged(nameof(CSV));
            OnPropertyChanged(nameof(idRespuestaVerifactuNavigation));
        }
    }

    public string CSV
    {
        get
        {
            if (idRespuestaVerifactuNavigation == null)
            {
                return string.Empty;
            }
            else
            {
                return idRespuestaVerifactuNavigation.CSV;
            }
        }
    }

    public string DescripcionEstado
    {
        get
        {
            return ((EstadoEnum)Estado).ToString().Replace("_", " ");
        }
    }

    public string DescripcionOperacion
    {
        get
        {
            return ((OperacionEnum)Operacion).ToString().Replace("_", " ");
        }
    }


    #region INotifyPropertyChanged implementation

    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    public event PropertyChangedEventHandler PropertyChanged;

    [DebuggerNonUserCode]
    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
        OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
    }

    [DebuggerNonUserCode]
    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        PropertyChanged?.Invoke(this, eventArgs);
    }

    #endregion

    public enum EstadoEnum
    {
        PENDIENTE_RESPUESTA,
        CORRECTO,
        ACEPTADO_CON_ERRORES,
        INCORRECTO
    }

    public enum OperacionEnum
    {
        ALTA = 0,
        SUBSANACION,
        ALTA_POR_RECHAZO,
        REENVÍO = 3,

        ANULACIÓN = 9
    }
}
