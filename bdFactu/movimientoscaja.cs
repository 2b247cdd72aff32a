/*
 * Holds one cash-box movement row mapped by Entity Framework Core and exposes it to data-bound
 * screens through INotifyPropertyChanged. Stored columns sit in backing fields whose setters skip
 * unchanged values and then raise change events for the computed properties that read them, so
 * bound views refresh derived texts such as Descripcion, RazonSocial or the closing totals. The
 * [NotMapped] properties read through the navigation objects to the issued or received invoice,
 * the closing movement and the bank reconciliation. A closing movement gathers the movements it
 * closes in InverseidMovimientoCierreNavigation and derives its totals from them.
 * EstableceNumeroRecibo, Conciliado and FicheroAdjuntoTMP hold screen-side state layered over the
 * stored columns.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using renveVik.Extensiones;
using System;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;

namespace bdFactu.db;

public class movimientoscaja : INotifyPropertyChanged
{
    private int _idMovimiento;

    public int idMovimiento
    {
        get => _idMovimiento;
        set
        {
            // An unchanged value returns early so no event fires; in each setter here the
            // dependent computed names are raised first and the property's own name last.
            if (_idMovimiento == value) return;
            _idMovimiento = value;
            // NumeroReciboTMP reads idMovimiento, so with an empty NumeroRecibo a key going from 0
            // to 42 turns the placeholder text into "42".
            OnPropertyChanged(nameof(NumeroReciboTMP));
            OnPropertyChanged(nameof(idMovimiento));
        }
    }

    private int _idCaja;

    public int idCaja
    {
        get => _idCaja;
        set
        {
            if (_idCaja == value) return;
            _idCaja = value;
            // idCaja_Nulable turns 0 into null, so a change of idCaja can change it too.
            OnPropertyChanged(nameof(idCaja_Nulable));
            OnPropertyChanged(nameof(idCaja));
        }
    }

    private double _Importe;

    public double Importe
    {
        get => _Importe;
        set
        {
            if (_Importe == value) return;
            _Importe = value;
            // Importe feeds ImporteNegativo and, for OTROS_GASTOS_O_INGRESOS, the Ingreso/Gasto
            // choice in Descripcion.
            OnPropertyChanged(nameof(ImporteNegativo));
            OnPropertyChanged(nameof(Descripcion));
            OnPropertyChanged(nameof(Importe));
        }
    }

    private int? _idFactura;

    public int? idFactura
    {
        get => _idFactura;
        set
        {
            if (_idFactura == value) return;
            _idFactura = value;
            // Which invoice key is set decides what RazonSocial, idEntidad, ReferenciaDocumento
            // and FechaDocumento read, so both key setters raise the same four names.
            OnPropertyChanged(nameof(RazonSocial));
            OnPropertyChanged(nameof(idEntidad));
            OnPropertyChanged(nameof(ReferenciaDocumento));
            OnPropertyChanged(nameof(FechaDocumento));
            OnPropertyChanged(nameof(idFactura));
        }
    }

    private DateTime _Fecha;

    public DateTime Fecha
    {
        get => _Fecha;
        set
        {
            if (_Fecha == value) return;
            _Fecha = value;
            // FechaConciliacion returns this Fecha once a reconciliation is linked; FechaCierre
            // reads the Fecha of the closing movement instead.
            OnPropertyChanged(nameof(FechaCierre));
            OnPropertyChanged(nameof(FechaConciliacion));
            OnPropertyChanged(nameof(Fecha));
        }
    }

    private DateTime _FechaCreacion;

    public DateTime FechaCreacion
    {
        get => _FechaCreacion;
        set
        {
            if (_FechaCreacion == value) return;
            _FechaCreacion = value;
            OnPropertyChanged(nameof(FechaCreacion));
        }
    }

    private int? _idMovimientoCierre;

    public int? idMovimientoCierre
    {
        get => _idMovimientoCierre;
        set
        {
            if (_idMovimientoCierre == value) return;
            _idMovimientoCierre = value;
            OnPropertyChanged(nameof(idMovimientoCierre));
        }
    }

    private int? _idUsuario;

    public int? idUsuario
    {
        get => _idUsuario;
        set
        {
            if (_idUsuario == value) return;
            _idUsuario = value;
            OnPropertyChanged(nameof(idUsuario));
        }
    }

    private DateTime? _FechaSupervision;

    public DateTime? FechaSupervision
    {
        get => _FechaSupervision;
        set
        {
            if (_FechaSupervision == value) return;
            _FechaSupervision = value;
            OnPropertyChanged(nameof(FechaSupervision));
        }
    }

    private int? _idUsuarioSupervisa;

    public int? idUsuarioSupervisa
    {
        get => _idUsuarioSupervisa;
        set
        {
            if (_idUsuarioSupervisa == value) return;
            _idUsuarioSupervisa = value;
            OnPropertyChanged(nameof(idUsuarioSupervisa));
        }
    }

    private string _DocumentoPago;

    public string DocumentoPago
    {
        get => _DocumentoPago;
        set
        {
            if (_DocumentoPago == value) return;
            _DocumentoPago = value;
            OnPropertyChanged(nameof(DocumentoPago));
        }
    }

    private string _Observaciones;

    public string Observaciones
    {
        get => _Observaciones;
        set
        {
            if (_Observaciones == value) return;
            _Observaciones = value;
            // Descripcion shows Observaciones for other-income or other-expense movements and for
            // the types it has no text for.
            OnPropertyChanged(nameof(Descripcion));
            OnPropertyChanged(nameof(Observaciones));
        }
    }

    private string _NumeroRecibo;

    public string NumeroRecibo
    {
        get => _NumeroRecibo;
        set
        {
            if (_NumeroRecibo == value) return;
            _NumeroRecibo = value;
            OnPropertyChanged(nameof(Descripcion));
            OnPropertyChanged(nameof(NumeroReciboTMP));
            OnPropertyChanged(nameof(NumeroRecibo));
        }
    }

    private int _Tipo;

    public int Tipo
    {
        get => _Tipo;
        set
        {
            if (_Tipo == value) return;
            _Tipo = value;
            OnPropertyChanged(nameof(Impresion));
            // "Clase" is raised by literal name rather than nameof, so a rename of that property
            // must also be matched here and in the idFacturaNavigation setter.
            OnPropertyChanged("Clase");
            OnPropertyChanged(nameof(DescripcionTipoMovimiento));
            OnPropertyChanged(nameof(ClienteOProveedor));
            OnPropertyChanged(nameof(Descripcion));
            OnPropertyChanged(nameof(Tipo));
        }
    }

    private int? _idFacturaRecibida;

    public int? idFacturaRecibida
    {
        get => _idFacturaRecibida;
        set
        {
            if (_idFacturaRecibida == value) return;
            _idFacturaRecibida = value;
            OnPropertyChanged(nameof(RazonSocial));
            OnPropertyChanged(nameof(idEntidad));
            OnPropertyChanged(nameof(ReferenciaDocumento));
            OnPropertyChanged(nameof(FechaDocumento));
            OnPropertyChanged(nameof(idFacturaRecibida));
        }
    }

    private double _SaldoAntesCierre;

    public double SaldoAntesCierre
    {
        get => _SaldoAntesCierre;
        set
        {
            if (_SaldoAntesCierre == value) return;
            _SaldoAntesCierre = value;
            // SaldoDespuesCierre adds this stored balance to ImporteCerrado.
            OnPropertyChanged(nameof(SaldoDespuesCierre));
            OnPropertyChanged(nameof(SaldoAntesCierre));
        }
    }

    private int? _idConciliacion;

    public int? idConciliacion
    {
        get => _idConciliacion;
        set
        {
            if (_idConciliacion == value) return;
            _idConciliacion = value;
            // Conciliado falls back to idConciliacion until a value is ticked on screen.
            OnPropertyChanged(nameof(Conciliado));
            OnPropertyChanged(nameof(idConciliacion));
        }
    }

    private int? _idFichero;

    public int? idFichero
    {
        get => _idFichero;
        set
        {
            if (_idFichero == value) return;
            _idFichero = value;
            OnPropertyChanged(nameof(idFichero));
        }
    }

    /// <summary>
    /// On a closing movement this holds the movements it closes. Example: closed amounts +50 and
    /// -20 give ImporteCerrado 30, ImporteEntradasMovimientosCerrados 50 and
    /// ImporteSalidasMovimientosCerrados 20, and with SaldoAntesCierre 100, SaldoDespuesCierre 130.
    /// </summary>
    public virtual ICollection<movimientoscaja> InverseidMovimientoCierreNavigation
    {
        get => _InverseidMovimientoCierreNavigation;
        set
        {
            // For a List, Equals compares references, so assigning a new collection raises the
            // closing totals, while adding to or removing from the current one goes through no
            // setter and raises nothing.
            if (Equals(_InverseidMovimientoCierreNavigation, value)) return;
            _InverseidMovimientoCierreNavigation = value;
            OnPropertyChanged(nameof(MovimientosDelCierre));
            OnPropertyChanged(nameof(ImporteCerrado));
            OnPropertyChanged(nameof(SaldoDespuesCierre));
            OnPropertyChanged(nameof(ImporteEntradasMovimientosCerrados));
            OnPropertyChanged(nameof(ImporteSalidasMovimientosCerrados));
            OnPropertyChanged(nameof(InverseidMovimientoCierreNavigation));
        }
    }

    private cajas _idCajaNavigation = null;

    public virtual cajas idCajaNavigation
    {
        get => _idCajaNavigation;
        set
        {
            if (Equals(_idCajaNavigation, value)) return;
            _idCajaNavigation = value;
            OnPropertyChanged(nameof(idCajaNavigation));
        }
    }

    private conciliacionesbancarias _idConciliacionNavigation;

    public virtual conciliacionesbancarias idConciliacionNavigation
    {
        get => _idConciliacionNavigation;
        set
        {
            if (Equals(_idConciliacionNavigation, value)) return;
            _idConciliacionNavigation = value;
            // FechaConciliacion only checks that this navigation is present.
            OnPropertyChanged(nameof(FechaConciliacion));
            OnPropertyChanged(nameof(idConciliacionNavigation));
        }
    }

    private facturas _idFacturaNavigation;

    public virtual facturas idFacturaNavigation
    {
        get => _idFacturaNavigation;
        set
        {
            if (Equals(_idFacturaNavigation, value)) return;
            _idFacturaNavigation = value;
            OnPropertyChanged(nameof(FacturaYFecha));
            // The issued invoice navigation feeds FacturaYFecha, the name and reference texts, and
            // the receipt wording in Descripcion.
            OnPropertyChanged("Clase");
            OnPropertyChanged(nameof(RazonSocial));
            OnPropertyChanged(nameof(idEntidad));
            OnPropertyChanged(nameof(ReferenciaDocumento));
            OnPropertyChanged(nameof(FechaDocumento));
            OnPropertyChanged(nameof(ClienteOProveedor));
            OnPropertyChanged(nameof(Descripcion));
            OnPropertyChanged(nameof(idFacturaNavigation));
        }
    }

    private facturasrecibidas _idFacturaRecibidaNavigation;

    public virtual facturasrecibidas idFacturaRecibidaNavigation
    {
        get => _idFacturaRecibidaNavigation;
        set
        {
            if (Equals(_idFacturaRecibidaNavigation, value)) return;
            _idFacturaRecibidaNavigation = value;
            OnPropertyChanged(nameof(RazonSocial));
            OnPropertyChanged(nameof(idEntidad));
            OnPropertyChanged(nameof(ReferenciaDocumento));
            OnPropertyChanged(nameof(FechaDocumento));
            OnPropertyChanged(nameof(ClienteOProveedor));
            OnPropertyChanged(nameof(Descripcion));
            OnPropertyChanged(nameof(idFacturaRecibidaNavigation));
        }
    }

    private ficheros _idFicheroNavigation;

    public virtual ficheros idFicheroNavigation
    {
        get => _idFicheroNavigation;
        set
        {
            if (Equals(_idFicheroNavigation, value)) return;
            _idFicheroNavigation = value;
            // The getter of FicheroAdjuntoTMP takes its text from NombreFichero of this
            // navigation.
            OnPropertyChanged(nameof(FicheroAdjuntoTMP));
            OnPropertyChanged(nameof(idFicheroNavigation));
        }
    }

    private movimientoscaja _idMovimientoCierreNavigation;

    public virtual movimientoscaja idMovimientoCierreNavigation
    {
        get => _idMovimientoCierreNavigation;
        set
        {
            if (Equals(_idMovimientoCierreNavigation, value)) return;
            _idMovimientoCierreNavigation = value;
            // FechaCierre is read straight from the Fecha of this closing movement.
            OnPropertyChanged(nameof(FechaCierre));
            OnPropertyChanged(nameof(idMovimientoCierreNavigation));
        }
    }

    /// <summary>
    /// Starts as an empty list, so a movement that closes nothing sums to 0 and
    /// MovimientosDelCierre is not null.
    /// </summary>
    private ICollection<movimientoscaja> _InverseidMovimientoCierreNavigation = new List<movimientoscaja>();

    private usuarios _idUsuarioNavigation;
    
    public virtual usuarios idUsuarioNavigation
    {
        get => _idUsuarioNavigation;
        set
        {
            if (Equals(_idUsuarioNavigation, value)) return;
            _idUsuarioNavigation = value;
            OnPropertyChanged(nameof(idUsuarioNavigation));
        }
    }

    private usuarios _idUsuarioSupervisaNavigation;
    
    public virtual usuarios idUsuarioSupervisaNavigation
    {
        get => _idUsuarioSupervisaNavigation;
        set
        {
            if (Equals(_idUsuarioSupervisaNavigation, value)) return;
            _idUsuarioSupervisaNavigation = value;
            OnPropertyChanged(nameof(idUsuarioSupervisaNavigation));
        }
    }

    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Gives the invoice number and its date as day-month-year in parentheses, or an empty string
    /// without a loaded issued invoice.
    /// </summary>
    public string FacturaYFecha =>
        idFacturaNavigation != null
            ? idFacturaNavigation.NumeroFactura + " (" + idFacturaNavigation.FechaFactura.ToString("dd-MM-yyyy") + ")"
            : "";

    public DateTime? FechaCierre =>
        idMovimientoCierreNavigation != null ? (DateTime?)idMovimientoCierreNavigation.Fecha : null;

    public string Impresion
    {
        get
        {
            // The caption of the print action; only client receipts and cash closings have one,
            // and every other type gets an empty string.
            switch ((TipoMovimientoEnum)Tipo)
            {
               case TipoMovimientoEnum.RECIBO_CLIENTE:
                    return "Imprimir Recibo";
               case TipoMovimientoEnum.CIERRE_CAJA:
                    return "Imprimir Cierre";
            }

            return "";
        }
    }

    /// <summary>
    /// A sign flip for display, e.g. an Importe of 25.5 shows as -25.5.
    /// </summary>
    [NotMapped]
    public virtual double ImporteNegativo => Importe * -1;

    [NotMapped]
    public string RazonSocial
    {
        get
        {
            // The issued invoice wins when both keys are set, and the invoice with its client, or
            // the received invoice with its supplier, must be loaded whenever the matching key has
            // a value.
            if (idFactura != null) return idFacturaNavigation.idClienteNavigation.RazonSocial;

            if (idFacturaRecibida != null) return idFacturaRecibidaNavigation.idProveedorNavigation.RazonSocial;

            return "";
        }
    }

    [NotMapped]
    public virtual int? idEntidad
    {
        get
        {
            // Follows the same order as RazonSocial: the client id of the issued invoice, else the
            // supplier id of the received one, else null.
            if (idFactura != null) return idFacturaNavigation.idCliente;

            if (idFacturaRecibida != null) return idFacturaRecibidaNavigation.idProveedor;

            return null;
        }
    }

    [NotMapped]
    public virtual string ReferenciaDocumento
    {
        get
        {
            // An issued invoice with an empty number falls back to its key, e.g. idFactura 17
            // gives "17"; a received invoice's number is returned unchanged.
            if (idFactura != null)
                return !string.IsNullOrEmpty(idFacturaNavigation.NumeroFactura.NothingAVacio()) ? idFacturaNavigation.NumeroFactura : idFacturaNavigation.idFactura.ToString();

            if (idFacturaRecibida != null) return idFacturaRecibidaNavigation.NumeroFactura; 

            return "";
        }
    }

    [NotMapped]
    public virtual DateOnly? FechaDocumento
    {
        get
        {
            // Follows the same precedence, so the issued invoice's date is returned when both keys
            // are set.
            if (idFactura != null) return idFacturaNavigation.FechaFactura;

            if (idFacturaRecibida != null) return idFacturaRecibidaNavigation.FechaFactura;

            return null;
        }
    }

    /// <summary>
    /// Turns the enum name into words, e.g. RECIBO_CLIENTE gives "RECIBO CLIENTE"; a Tipo with no
    /// enum member gives its number as text.
    /// </summary>
    [NotMapped]
    public virtual string DescripcionTipoMovimiento => ((TipoMovimientoEnum)Tipo).ToString().Replace("_", " ");

    /// <summary>
    /// Example: 0 gives null and 3 gives 3.
    /// </summary>
    [NotMapped]
    public virtual int? idCaja_Nulable => idCaja == 0 ? null : idCaja;

    [NotMapped]
    public virtual ICollection<movimientoscaja> MovimientosDelCierre => InverseidMovimientoCierreNavigation;

    [NotMapped]
    public virtual string ClienteOProveedor
    {
        get
        {
            // Unlike RazonSocial, the choice goes by Tipo rather than by which invoice key is set,
            // so the matching navigation must be loaded for these two types.
            switch ((TipoMovimientoEnum)Tipo)
            {
                case TipoMovimientoEnum.RECIBO_CLIENTE: return idFacturaNavigation.idClienteNavigation.RazonSocial;
                case TipoMovimientoEnum.RECIBO_PROVEEDOR: return idFacturaRecibidaNavigation.idProveedorNavigation.RazonSocial;
            }

            return "";
        }
    }

    [NotMapped]
    public virtual string Descripcion
    {
        get
        {
            // Example: a client receipt gives "Recibo a " plus the client name, " Nº " and the
            // receipt number; for other income or expense, an Importe of exactly 0 counts as
            // "Gasto:".
            switch ((TipoMovimientoEnum)Tipo)
            {
                case TipoMovimientoEnum.RECIBO_CLIENTE:
                    return "Recibo a " + idFacturaNavigation.idClienteNavigation.RazonSocial + " Nº " + NumeroRecibo;
                case TipoMovimientoEnum.RECIBO_PROVEEDOR:
                    return "Pago a " + idFacturaRecibidaNavigation.idProveedorNavigation.RazonSocial + " Fra: " + idFacturaRecibidaNavigation.NumeroFactura;
                case TipoMovimientoEnum.OTROS_GASTOS_O_INGRESOS:
                    if (Importe > 0) return "Ingreso: " + Observaciones;
                    return "Gasto: " + Observaciones;
                case TipoMovimientoEnum.REGULARIZACION_CAJA:
                    return "Regularización de Caja";
                case TipoMovimientoEnum.FIANZA:
                case TipoMovimientoEnum.TRASPASO_CAJA:
                    // Deposits and box transfers, like any type not listed here, fall through to
                    // the bare Observaciones.
                    break;
            }

            return Observaciones;
        }
    }

    /// <summary>
    /// Solo informativa al cierre indicando el importe cerrado.
    /// </summary>
    [NotMapped]    public virtual double ImporteCerrado => InverseidMovimientoCierreNavigation.Sum((x) => x.Importe);
    /// <summary>
    /// SOLO INFORMAIVOA AL CIERRE NO BASE DE DTOS
    /// CONTENDRIA EL VALOR REAL EN PANTAL agregado.
    /// CALCULO OBVIO: SALDO EN CAJA ANTES DE CIERRE+ IMPORT ECERRADO
    /// </summary>
    [NotMapped]
    public virtual double SaldoDespuesCierre => SaldoAntesCierre + ImporteCerrado;
    /// <summary>
    /// Únicamente informatico de entradas en caja en el CIERRE DE CAJA el Total de movimientos positivos
    /// </summary>
    [NotMapped]    public virtual double ImporteEntradasMovimientosCerrados => InverseidMovimientoCierreNavigation.Where((x) => x.Importe > 0).Sum((x) => x.Importe);
    /// <summary>
    /// Únicamente informativo de salidas de caja en el CIERRE DE CAJA los movimientos negativos
    /// </summary>
    [NotMapped]    public virtual double ImporteSalidasMovimientosCerrados => InverseidMovimientoCierreNavigation.Where((x) => x.Importe < 0).Sum((x) => x.Importe) * -1;
    /// <summary>
    /// Shows the automatic placeholder while idMovimiento is 0; later, with no receipt number, the
    /// key is shown, e.g. 42 gives "42".
    /// </summary>
    [NotMapped]
    public virtual string NumeroReciboTMP
    {
        get
        {
            if (idMovimiento == 0) return "« AUTOMÁTICO »";

            if (string.IsNullOrEmpty(NumeroRecibo.NothingAVacio()))
                return idMovimiento.ToString();

            return NumeroRecibo;
        }
    }

    /// <summary>
    ///     Estabelce el número del recibo ( CAMPO VISIBLE EN PANTALLA ) en caso de que este vacio
    ///     el número de recibo (SOLO PARA RECIBO NUEVOS)
    /// </summary>
    public void EstableceNumeroRecibo()
    {
        // Only a movement without a receipt number gets one, so calling this again keeps the
        // number already assigned.
        if (string.IsNullOrEmpty(NumeroRecibo.NothingAVacio()))
        {
            // Looks at the sibling movements of the same issued invoice whose receipt number
            // contains a dot and takes the highest by text order.
            var ultimoRecibo = idFacturaNavigation.movimientoscaja.ToList().Where((x) => x.NumeroRecibo.NothingAVacio().Contains("."))
                .OrderByDescending(x => x.NumeroRecibo).FirstOrDefault();

            int Indice = 1;
            // The text after the first dot is parsed and incremented; with no earlier receipt the
            // sequence starts at 1.
            if (ultimoRecibo != null) Indice = Conversions.ToInteger(ultimoRecibo.NumeroRecibo.Split('.')[1]) + 1;

            // Example: invoice "A-15" with "A-15.002" already present yields "A-15.003"; padding
            // to three digits keeps text order equal to numeric order up to 999.
            NumeroRecibo = idFacturaNavigation.NumeroFactura + "." + Indice.ToString().PadLeft(3, '0');
        }
    }

    /// <summary>
    /// Returns this movement's own Fecha, not a date taken from the reconciliation.
    /// </summary>
    [NotMapped]
    public virtual DateTime? FechaConciliacion => idConciliacionNavigation != null ? (DateTime?)Fecha : null;

    /// <summary>
    /// Null until the screen sets Conciliado; from then on the getter returns this value whatever
    /// ConciliacionActual_TMP holds.
    /// </summary>
    private bool? _Conciliado;

    [NotMapped]
    public virtual bool Conciliado
    {
        get
        {
            // Example without a ticked value: current reconciliation 5 and idConciliacion 3 gives
            // false, idConciliacion 5 gives true, null gives false.
            if (_Conciliado.HasValue)
                return _Conciliado.Value;

            // Si hay alguna conciliacion activa
            if (ConciliacionActual_TMP != null)
            {
                // Y el movimiento está conciliado en otra distinta de la actual...
                if (idConciliacion != null && ConciliacionActual_TMP.idConciliacion != idConciliacion)
                    return false;

                // y devolvemos estado estamos... si tiene un valor...
                return idConciliacion != null;
            }

            // En caso contrario actúa de manera informativa y lee el estado identificado en Movimientosdecaja
            return idConciliacion != null;
        }
        // A ticked row joins the reconciliation being edited; an unticked one leaves it.
        set { _Conciliado = value; idConciliacionNavigation = value ? ConciliacionActual_TMP : null; OnPropertyChanged(nameof(Conciliado)); }
    }

    /// <summary>
    /// The reconciliation being edited on screen; it is not stored with the movement and is what a
    /// ticked Conciliado links to.
    /// </summary>
    private conciliacionesbancarias _ConciliacionActual_TMP;

    [NotMapped]
    public virtual conciliacionesbancarias ConciliacionActual_TMP
    {
        get => _ConciliacionActual_TMP;
        set
        {
            if (Equals(_ConciliacionActual_TMP, value)) return;
            _ConciliacionActual_TMP = value;
            OnPropertyChanged(nameof(Conciliado));
            OnPropertyChanged(nameof(ConciliacionActual_TMP));
        }
    }

    private string _FicheroAdjuntoTMP;

    [NotMapped]
    public virtual string FicheroAdjuntoTMP
    {
        get
        {
            // The cached name is refreshed on each read; without an attached file the getter
            // returns an empty string even if the setter stored a name.
            if (idFicheroNavigation != null)
            {
                _FicheroAdjuntoTMP = idFicheroNavigation.NombreFichero;
                return _FicheroAdjuntoTMP;
            }

            return "";
        }
        set
        {
            if (_FicheroAdjuntoTMP == value) return;
            // Clearing the name detaches the file navigation, and that setter raises
            // FicheroAdjuntoTMP too.
            if (string.IsNullOrEmpty(value))
                if (idFicheroNavigation != null)
                    idFicheroNavigation = null;
            _FicheroAdjuntoTMP = value;

            OnPropertyChanged(nameof(FicheroAdjuntoTMP));
        }
    }

    /// <summary>
    /// The setters pass names explicitly; CallerMemberName fills in the calling property only when
    /// none is given, and with no subscribers nothing is raised.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string name = null)
    {
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }
}
