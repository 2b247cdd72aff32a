/*
 * Holds one invoice row for Entity Framework Core, together with its related rows, and tells bound
 * views when any value changes. Each stored property keeps its value in a private backing field.
 * When the new value equals the old one it does nothing. Otherwise it raises PropertyChanged for
 * the computed properties built on it and then for itself, so those computed getters never have to
 * raise anything. The NotMapped computed properties derive display text, totals and the QR link
 * from stored fields, from loaded navigations and from static enumeraciones data, so the
 * navigations they touch must be loaded before they are read. EnlaceQR and QRVisible share one
 * rule for picking the configuration entry in force on the invoice date, so they always agree on
 * which base address the link uses.
 */
using bdFactu.dbcontext;
using Microsoft.EntityFrameworkCore;
using Pomelo.EntityFrameworkCore.MySql.Scaffolding.Internal;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using renveVik.Extensiones;

namespace bdFactu.db;

public class facturas : INotifyPropertyChanged
{
    /// <summary>
    /// Hidden from the debugger's variable windows so only the public property shows; every backing
    /// field below carries the same attribute.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idFactura;

    public int idFactura
    {
        get => _idFactura;
        set
        {
            // Returning early on an equal value means writing the same id again raises no event
            // and does not make bound views redraw.
            if (_idFactura == value) return;

            _idFactura = value;
            OnPropertyChanged(nameof(idFactura));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _NumeroFactura = null;

    public string NumeroFactura
    {
        get => _NumeroFactura;
        set
        {
            // Ordinal comparison treats two nulls as equal and is case-sensitive, so a change in
            // letter case alone still counts as a change and is announced.
            if (string.Equals(_NumeroFactura, value, StringComparison.Ordinal)) return;

            _NumeroFactura = value;
            // EnlaceQR and NumeroFacturaSinSignos are computed from this number, so they are
            // announced before the property itself; any new computed property that reads
            // NumeroFactura needs its own notification added here.
            OnPropertyChanged(nameof(EnlaceQR));
            OnPropertyChanged(nameof(NumeroFacturaSinSignos));
            OnPropertyChanged(nameof(NumeroFactura));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateOnly _FechaFactura;

    public DateOnly FechaFactura
    {
        get => _FechaFactura;
        set
        {
            if (_FechaFactura == value) return;

            _FechaFactura = value;
            // The invoice date chooses which LConfsi entry applies, so it can change both the
            // link's base address and whether the QR is shown.
            OnPropertyChanged(nameof(EnlaceQR));
            OnPropertyChanged(nameof(QRVisible));
            OnPropertyChanged(nameof(FechaFactura));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateTime _FechaEmision;

    public DateTime FechaEmision
    {
        get => _FechaEmision;
        set
        {
            // DateTime equality compares ticks only and ignores Kind, so assigning the same
            // instant with a different Kind counts as unchanged and raises nothing.
            if (DateTime.Equals(_FechaEmision, value)) return;

            _FechaEmision = value;
            OnPropertyChanged(nameof(FechaEmision));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idCliente;

    public int idCliente
    {
        get => _idCliente;
        set
        {
            if (_idCliente == value) return;

            _idCliente = value;
            // idCliente_Nulable maps 0 to null, so it has to be refreshed together with the raw
            // id.
            OnPropertyChanged(nameof(idCliente_Nulable));
            OnPropertyChanged(nameof(idCliente));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _BaseImponibleExenta;

    public double BaseImponibleExenta
    {
        get => _BaseImponibleExenta;
        set
        {
            // Plain == on doubles: writing NaN over NaN still counts as a change, because NaN
            // never equals itself.
            if (_BaseImponibleExenta == value) return;

            _BaseImponibleExenta = value;
            OnPropertyChanged(nameof(BaseImponibleExenta));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _BaseImponible1;

    public double? BaseImponible1
    {
        get => _BaseImponible1;
        set
        {
            // Nullable.Equals treats two nulls as equal, and a null against any number, 0
            // included, as different, so clearing a base from 0 to null raises the event.
            if (Nullable.Equals(_BaseImponible1, value)) return;

            _BaseImponible1 = value;
            OnPropertyChanged(nameof(BaseImponible1));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _BaseImponible2;

    public double? BaseImponible2
    {
        get => _BaseImponible2;
        set
        {
            if (Nullable.Equals(_BaseImponible2, value)) return;

            _BaseImponible2 = value;
            OnPropertyChanged(nameof(BaseImponible2));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _BaseImponible3;

    public double? BaseImponible3
    {
        get => _BaseImponible3;
        set
        {
            if (Nullable.Equals(_BaseImponible3, value)) return;

            _BaseImponible3 = value;
            OnPropertyChanged(nameof(BaseImponible3));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _PorcentajeIVA1;

    public double? PorcentajeIVA1
    {
        get => _PorcentajeIVA1;
        set
        {
            if (Nullable.Equals(_PorcentajeIVA1, value)) return;

            _PorcentajeIVA1 = value;
            OnPropertyChanged(nameof(PorcentajeIVA1));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _PorcentajeIVA2;

    public double? PorcentajeIVA2
    {
        get => _PorcentajeIVA2;
        set
        {
            if (Nullable.Equals(_PorcentajeIVA2, value)) return;

            _PorcentajeIVA2 = value;
            OnPropertyChanged(nameof(PorcentajeIVA2));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _PorcentajeIVA3;

    public double? PorcentajeIVA3
    {
        get => _PorcentajeIVA3;
        set
        {
            if (Nullable.Equals(_PorcentajeIVA3, value)) return;

            _PorcentajeIVA3 = value;
            OnPropertyChanged(nameof(PorcentajeIVA3));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _CuotaIVA1;

    public double? CuotaIVA1
    {
        get => _CuotaIVA1;
        set
        {
            if (Nullable.Equals(_CuotaIVA1, value)) return;

            _CuotaIVA1 = value;
            OnPropertyChanged(nameof(CuotaIVA1));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _CuotaIVA2;

    public double? CuotaIVA2
    {
        get => _CuotaIVA2;
        set
        {
            if (Nullable.Equals(_CuotaIVA2, value)) return;

            _CuotaIVA2 = value;
            OnPropertyChanged(nameof(CuotaIVA2));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double? _CuotaIVA3;

    public double? CuotaIVA3
    {
        get => _CuotaIVA3;
        set
        {
            if (Nullable.Equals(_CuotaIVA3, value)) return;

            _CuotaIVA3 = value;
            OnPropertyChanged(nameof(CuotaIVA3));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _TotalBaseImponible;

    public double TotalBaseImponible
    {
        get => _TotalBaseImponible;
        set
        {
            if (_TotalBaseImponible == value) return;

            _TotalBaseImponible = value;
            // TotalFacturaSinIRPF is this base plus TotalIVA, and the QR link's amount comes from
            // it. For example, a base of 100 and IVA of 21 give 121 in both.
            OnPropertyChanged(nameof(TotalFacturaSinIRPF));
            OnPropertyChanged(nameof(EnlaceQR));
            OnPropertyChanged(nameof(TotalBaseImponible));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _PorcentajeIRPF;

    public double PorcentajeIRPF
    {
        get => _PorcentajeIRPF;
        set
        {
            if (_PorcentajeIRPF == value) return;

            _PorcentajeIRPF = value;
            OnPropertyChanged(nameof(PorcentajeIRPF));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _IRPF;

    public double IRPF
    {
        get => _IRPF;
        set
        {
            // No computed property in this class reads IRPF or PorcentajeIRPF; TotalFacturaSinIRPF
            // leaves them out, which is why neither setter announces anything else.
            if (_IRPF == value) return;

            _IRPF = value;
            OnPropertyChanged(nameof(IRPF));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _TotalIVA;

    public double TotalIVA
    {
        get => _TotalIVA;
        set
        {
            if (_TotalIVA == value) return;

            _TotalIVA = value;
            // Announces the same dependents as TotalBaseImponible, because both values are summed
            // into TotalFacturaSinIRPF.
            OnPropertyChanged(nameof(TotalFacturaSinIRPF));
            OnPropertyChanged(nameof(EnlaceQR));
            OnPropertyChanged(nameof(TotalIVA));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _TotalFactura;

    public double TotalFactura
    {
        get => _TotalFactura;
        set
        {
            if (_TotalFactura == value) return;

            _TotalFactura = value;
            // ImportePendiente is TotalFactura minus ImportePagado, so a change on either side
            // refreshes it.
            OnPropertyChanged(nameof(ImportePendiente));
            OnPropertyChanged(nameof(TotalFactura));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idUsuario;

    public int? idUsuario
    {
        get => _idUsuario;
        set
        {
            // Nullable.Equals treats null and null as equal, so clearing an id that is already
            // null does nothing.
            if (Nullable.Equals(_idUsuario, value)) return;

            _idUsuario = value;
            OnPropertyChanged(nameof(idUsuario));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idDatosClienteOriginal;

    public int? idDatosClienteOriginal
    {
        get => _idDatosClienteOriginal;
        set
        {
            if (Nullable.Equals(_idDatosClienteOriginal, value)) return;

            _idDatosClienteOriginal = value;
            OnPropertyChanged(nameof(idDatosClienteOriginal));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _idSerieFactura;

    public int idSerieFactura
    {
        get => _idSerieFactura;
        set
        {
            if (_idSerieFactura == value) return;

            _idSerieFactura = value;
            // idSerieFactura_Nulable reports 0 as null, so bindings on it must hear about every
            // change to the raw id.
            OnPropertyChanged(nameof(idSerieFactura_Nulable));
            OnPropertyChanged(nameof(idSerieFactura));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Observaciones;

    public string Observaciones
    {
        get => _Observaciones;
        set
        {
            if (string.Equals(_Observaciones, value, StringComparison.Ordinal)) return;

            _Observaciones = value;
            OnPropertyChanged(nameof(Observaciones));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _ObservacionesAImprimir;

    public string ObservacionesAImprimir
    {
        get => _ObservacionesAImprimir;
        set
        {
            if (string.Equals(_ObservacionesAImprimir, value, StringComparison.Ordinal)) return;

            _ObservacionesAImprimir = value;
            OnPropertyChanged(nameof(ObservacionesAImprimir));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idEvento;

    public int? idEvento
    {
        get => _idEvento;
        set
        {
            if (Nullable.Equals(_idEvento, value)) return;

            _idEvento = value;
            // The event-location texts first check idEvento and then read the event navigation, so
            // they are refreshed from both this setter and the idEventoNavigation setter.
            OnPropertyChanged(nameof(ProvinciaEvento));
            OnPropertyChanged(nameof(PoblacionEvento));
            OnPropertyChanged(nameof(DireccionEvento));
            OnPropertyChanged(nameof(idEvento));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double _ImportePagado;

    public double ImportePagado
    {
        get => _ImportePagado;
        set
        {
            if (_ImportePagado == value) return;

            _ImportePagado = value;
            // Paid amount is the other input of ImportePendiente, together with TotalFactura.
            OnPropertyChanged(nameof(ImportePendiente));
            OnPropertyChanged(nameof(ImportePagado));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateOnly? _FechaPago;

    public DateOnly? FechaPago
    {
        get => _FechaPago;
        set
        {
            if (Nullable.Equals(_FechaPago, value)) return;

            _FechaPago = value;
            OnPropertyChanged(nameof(FechaPago));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _DocumentoIdentidad;

    public string DocumentoIdentidad
    {
        get => _DocumentoIdentidad;
        set
        {
            if (string.Equals(_DocumentoIdentidad, value, StringComparison.Ordinal)) return;

            _DocumentoIdentidad = value;
            OnPropertyChanged(nameof(DocumentoIdentidad));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _RazonSocial;

    public string RazonSocial
    {
        get => _RazonSocial;
        set
        {
            if (string.Equals(_RazonSocial, value, StringComparison.Ordinal)) return;

            _RazonSocial = value;
            OnPropertyChanged(nameof(RazonSocial));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Direccion;

    public string Direccion
    {
        get => _Direccion;
        set
        {
            if (string.Equals(_Direccion, value, StringComparison.Ordinal)) return;

            _Direccion = value;
            OnPropertyChanged(nameof(Direccion));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _CodigoPostal;

    public string CodigoPostal
    {
        get => _CodigoPostal;
        set
        {
            if (string.Equals(_CodigoPostal, value, StringComparison.Ordinal)) return;

            _CodigoPostal = value;
            OnPropertyChanged(nameof(CodigoPostal));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _CodigoMunicipio;

    public string CodigoMunicipio
    {
        get => _CodigoMunicipio;
        set
        {
            if (string.Equals(_CodigoMunicipio, value, StringComparison.Ordinal)) return;

            _CodigoMunicipio = value;
            OnPropertyChanged(nameof(CodigoMunicipio));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateTime? _FechaEnvioAsesoria;

    public DateTime? FechaEnvioAsesoria
    {
        get => _FechaEnvioAsesoria;
        set
        {
            if (Nullable.Equals(_FechaEnvioAsesoria, value)) return;

            _FechaEnvioAsesoria = value;
            OnPropertyChanged(nameof(FechaEnvioAsesoria));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idFacturaRectificativa;

    public int? idFacturaRectificativa
    {
        get => _idFacturaRectificativa;
        set
        {
            if (Nullable.Equals(_idFacturaRectificativa, value)) return;

            _idFacturaRectificativa = value;
            OnPropertyChanged(nameof(idFacturaRectificativa));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? _idPais;

    public int? idPais
    {
        get => _idPais;
        set
        {
            if (Nullable.Equals(_idPais, value)) return;

            _idPais = value;
            OnPropertyChanged(nameof(idPais));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _TipoDocumentoIdentidad;

    public int TipoDocumentoIdentidad
    {
        get => _TipoDocumentoIdentidad;
        set
        {
            if (_TipoDocumentoIdentidad == value) return;

            _TipoDocumentoIdentidad = value;
            OnPropertyChanged(nameof(TipoDocumentoIdentidad));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private municipios _CodigoMunicipioNavigation;

    public virtual municipios CodigoMunicipioNavigation
    {
        get => _CodigoMunicipioNavigation;
        set
        {
            // Static object.Equals handles a null on either side and otherwise defers to the
            // entity's own Equals, so assigning the same instance again raises nothing.
            if (Equals(_CodigoMunicipioNavigation, value)) return;

            _CodigoMunicipioNavigation = value;
            OnPropertyChanged(nameof(CodigoMunicipioNavigation));
        }
    }

    /// <summary>
    /// Starts as an empty list, so getters that enumerate it work before EF Core loads anything;
    /// the other collections start the same way.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<facturas> _InverseidFacturaRectificativaNavigation = new List<facturas>();

    public virtual ICollection<facturas> InverseidFacturaRectificativaNavigation
    {
        get => _InverseidFacturaRectificativaNavigation;
        set
        {
            if (Equals(_InverseidFacturaRectificativaNavigation, value)) return;

            _InverseidFacturaRectificativaNavigation = value;
            // Only replacing the whole collection raises these events. Adding to or removing from
            // the existing collection does not refresh DescripcionFacturasRectificadas, which puts
            // its fixed prefix before the NumeroFactura of each invoice in the collection: A1 and
            // A2 give "Rectifica a la/s Factura/s: A1; A2". A null or empty collection gives empty
            // text.
            OnPropertyChanged(nameof(DescripcionFacturasRectificadas));
            OnPropertyChanged(nameof(InverseidFacturaRectificativaNavigation));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<detallesfacturas> _detallesfacturas = new List<detallesfacturas>();

    public virtual ICollection<detallesfacturas> detallesfacturas
    {
        get => _detallesfacturas;
        set
        {
            // Nothing computed in this class reads the detail lines, so only the collection itself
            // is announced.
            if (Equals(_detallesfacturas, value)) return;

            _detallesfacturas = value;
            OnPropertyChanged(nameof(detallesfacturas));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<documentosfacturas> _documentosfacturas = new List<documentosfacturas>();

    public virtual ICollection<documentosfacturas> documentosfacturas
    {
        get => _documentosfacturas;
        set
        {
            if (Equals(_documentosfacturas, value)) return;

            _documentosfacturas = value;
            OnPropertyChanged(nameof(documentosfacturas));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private entidades _idClienteNavigation = null;

    public virtual entidades idClienteNavigation
    {
        get => _idClienteNavigation;
        set
        {
            if (Equals(_idClienteNavigation, value)) return;

            _idClienteNavigation = value;
            OnPropertyChanged(nameof(idClienteNavigation));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ficheros _idDatosClienteOriginalNavigation;

    public virtual ficheros idDatosClienteOriginalNavigation
    {
        get => _idDatosClienteOriginalNavigation;
        set
        {
            if (Equals(_idDatosClienteOriginalNavigation, value)) return;

            _idDatosClienteOriginalNavigation = value;
            OnPropertyChanged(nameof(idDatosClienteOriginalNavigation));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private eventos _idEventoNavigation;

    public virtual eventos idEventoNavigation
    {
        get => _idEventoNavigation;
        set
        {
            if (Equals(_idEventoNavigation, value)) return;

            _idEventoNavigation = value;
            // Replacing the event object changes the texts read through it even when idEvento
            // stays the same, so they are refreshed here as well.
            OnPropertyChanged(nameof(ProvinciaEvento));
            OnPropertyChanged(nameof(PoblacionEvento));
            OnPropertyChanged(nameof(DireccionEvento));
            OnPropertyChanged(nameof(idEventoNavigation));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private facturas _idFacturaRectificativaNavigation;

    public virtual facturas idFacturaRectificativaNavigation
    {
        get => _idFacturaRectificativaNavigation;
        set
        {
            if (Equals(_idFacturaRectificativaNavigation, value)) return;

            _idFacturaRectificativaNavigation = value;
            OnPropertyChanged(nameof(idFacturaRectificativaNavigation));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private enumeraciones _idPaisNavigation;

    public virtual enumeraciones idPaisNavigation
    {
        get => _idPaisNavigation;
        set
        {
            if (Equals(_idPaisNavigation, value)) return;

            _idPaisNavigation = value;
            OnPropertyChanged(nameof(idPaisNavigation));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private seriesfacturas _idSerieFacturaNavigation = null;

    public virtual seriesfacturas idSerieFacturaNavigation
    {
        get => _idSerieFacturaNavigation;
        set
        {
            if (Equals(_idSerieFacturaNavigation, value)) return;

            _idSerieFacturaNavigation = value;
            // Company data, EsRectificativa and Tipo are all read through the series navigation,
            // so assigning a different series refreshes them. Changes made to properties of the
            // series object itself are not observed here.
            OnPropertyChanged(nameof(RazonSocialEmpresa));
            OnPropertyChanged(nameof(DomicilioEmpresa));
            OnPropertyChanged(nameof(PoblacionEmpresa));
            OnPropertyChanged(nameof(CIFEmpresa));
            OnPropertyChanged(nameof(EsRectificativa));
            OnPropertyChanged(nameof(Tipo));
            OnPropertyChanged(nameof(idSerieFacturaNavigation));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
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

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<movimientoscaja> _movimientoscaja = new List<movimientoscaja>();

    public virtual ICollection<movimientoscaja> movimientoscaja
    {
        get => _movimientoscaja;
        set
        {
            if (Equals(_movimientoscaja, value)) return;

            _movimientoscaja = value;
            // The four receipt lists are rebuilt from this collection on every read. As with the
            // other collections, only assigning a new collection instance triggers these events.
            OnPropertyChanged(nameof(ListaNumeroRecibos));
            OnPropertyChanged(nameof(ListaFechaPagoRecibos));
            OnPropertyChanged(nameof(ListaFormaPago));
            OnPropertyChanged(nameof(ListaImporteRecibos));
            OnPropertyChanged(nameof(movimientoscaja));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<registrosverifactu> _registrosverifactu = new List<registrosverifactu>();

    public virtual ICollection<registrosverifactu> registrosverifactu
    {
        get => _registrosverifactu;
        set
        {
            if (Equals(_registrosverifactu, value)) return;

            _registrosverifactu = value;
            // UltimoRegistroVerifactu takes the record with the highest idRegistro, or null when
            // there are none, and EstadoVerifactu is read from that record.
            OnPropertyChanged(nameof(UltimoRegistroVerifactu));
            OnPropertyChanged(nameof(EstadoVerifactu));
            OnPropertyChanged(nameof(registrosverifactu));
        }
    }


    [NotMapped]
    public string EnlaceQR
    {
        get
        {
            // The invoice date is converted with the ToDateTime extension so it can be compared
            // with the DateTime value of each entry's Fecha1.
            DateTime fechaFactura = FechaFactura.ToDateTime();

            // Picks the entry in force on the invoice date: among entries whose Fecha1 is on or
            // before that date, the one with the latest Fecha1. For example, entries on day 10 and
            // day 20 with an invoice on day 15 select the day-10 entry.
            enumeraciones? e = enumeraciones.LConfsi
                .Where(x => x.Fecha1 != null && x.Fecha1.Value <= fechaFactura)
                .OrderByDescending(x => x.Fecha1!.Value)
                .FirstOrDefault();

            if (e != null)
            {
                // A positive ValorNumerico4 selects the Prod base, while zero or a negative value
                // falls back to TestValidate. QRVisible applies the same test, so it is true
                // exactly when this link uses Prod.
                if (e.ValorNumerico4 > 0)
                {
                    // The query carries the static enumeraciones.CIFEmpresa, not this instance's
                    // series-based CIFEmpresa, then the number as stored and the date with literal
                    // hyphens. The amount is TotalFacturaSinIRPF rounded half away from zero to
                    // two decimals and printed with the invariant culture, so the separator is a
                    // dot: a base of 10 with IVA of 0.125 gives importe=10.13, and 100 with 21
                    // gives importe=121, with no trailing zeros.
                    return $"{Prod}?nif={enumeraciones.CIFEmpresa}&numserie={NumeroFactura}&fecha={FechaFactura:dd-MM-yyyy}&importe={Math.Round(TotalFacturaSinIRPF, 2, MidpointRounding.AwayFromZero).ToString(CultureInfo.InvariantCulture)}";
                }
                else
                {
                    return $"{TestValidate}?nif={enumeraciones.CIFEmpresa}&numserie={NumeroFactura}&fecha={FechaFactura:dd-MM-yyyy}&importe={Math.Round(TotalFacturaSinIRPF, 2, MidpointRounding.AwayFromZero).ToString(CultureInfo.InvariantCulture)}";
                }
            }
            else
            {
                // When no entry is in force on the invoice date, for instance an invoice older
                // than every Fecha1, the link also uses TestValidate.
                return $"{TestValidate}?nif={enumeraciones.CIFEmpresa}&numserie={NumeroFactura}&fecha={FechaFactura:dd-MM-yyyy}&importe={Math.Round(TotalFacturaSinIRPF, 2, MidpointRounding.AwayFromZero).ToString(CultureInfo.InvariantCulture)}";
            }
        }
    }

    [NotMapped]
    public bool QRVisible
    {
        get
        {
            DateTime fechaFactura = FechaFactura.ToDateTime();

            // Same selection as in EnlaceQR; both getters must change together to keep the
            // visibility and the link's base address consistent.
            enumeraciones? e = enumeraciones.LConfsi
                .Where(x => x.Fecha1 != null && x.Fecha1.Value <= fechaFactura)
                .OrderByDescending(x => x.Fecha1!.Value)
                .FirstOrDefault();

            if (e != null)
            {
                return e.ValorNumerico4 > 0;
            }
            else
            {
                // With no entry in force the QR stays hidden, matching the TestValidate link that
                // EnlaceQR builds in that case.
                return false;
            }
        }
    }

    [NotMapped]
    public virtual string NumeroFacturaSinSignos
    {
        get
        {
            // Removes every slash and hyphen and keeps everything else: A/12-3 becomes A123, and
            // spaces or dots stay in place.
            return NumeroFactura.Replace("/", "").Replace("-", "");
        }
    }

    [NotMapped]
    public virtual string RazonSocialEmpresa
    {
        get
        {
            // Gives empty text while the series is not loaded. Once it is loaded, the series'
            // company navigation is expected to be loaded too; DomicilioEmpresa, PoblacionEmpresa
            // and CIFEmpresa below follow the same rule.
            if (idSerieFacturaNavigation == null)
            {
                return "";
            }
            else
            {
                return idSerieFacturaNavigation.idEmpresaNavigation!.RazonSocial;
            }
        }
    }

    [NotMapped]
    public virtual string DomicilioEmpresa
    {
        get
        {
            if (idSerieFacturaNavigation == null)
            {
                return "";
            }
            else
            {
                return idSerieFacturaNavigation.idEmpresaNavigation!.Domicilio;
            }
        }
    }

    [NotMapped]
    public virtual string PoblacionEmpresa
    {
        get
        {
            if (idSerieFacturaNavigation == null)
            {
                return "";
            }
            else
            {
                return idSerieFacturaNavigation.idEmpresaNavigation!.Poblacion;
            }
        }
    }

    [NotMapped]
    public virtual string CIFEmpresa
    {
        get
        {
            if (idSerieFacturaNavigation == null)
            {
                return "";
            }
            else
            {
                return idSerieFacturaNavigation.idEmpresaNavigation!.CIF;
            }
        }
    }

    [NotMapped]
    public virtual int? idSerieFactura_Nulable
    {
        get
        {
            // Series id 0 is reported as null, so a control bound here shows no selection instead
            // of 0. The setter writes null back as 0, so either 0 or null reads back as null.
            if (idSerieFactura == 0)
            {
                return null;
            }
            else
            {
                return idSerieFactura;
            }
        }
        set => idSerieFactura = value ?? 0;
    }

    [NotMapped]
    public virtual int? idCliente_Nulable
    {
        get
        {
            if (idCliente == 0)
            {
                return null;
            }
            else
            {
                return idCliente;
            }
        }
        // Same mapping as idSerieFactura_Nulable: null is stored as client id 0, and 0 reads back
        // as null.
        set => idCliente = value ?? 0;
    }
    [NotMapped]
    public virtual double ImportePendiente
    {
        get
        {
            // Rounds half away from zero to two decimals, so a total of 10.125 with nothing paid
            // reports 10.13 rather than 10.12. Paying more than the total gives a negative amount,
            // for example 100 billed and 120 paid gives -20.
            return Math.Round(TotalFactura - ImportePagado, 2, MidpointRounding.AwayFromZero);
        }
    }

    public virtual string ListaNumeroRecibos
    {
        get
        {
            // Builds one receipt number per line, and every line, the last included, ends with
            // Environment.NewLine. With no movements the result is an empty string.
            string Lista = "";
            // All four receipt lists sort by Fecha and then idMovimiento, and OrderBy is a stable
            // sort, so the nth line of each list describes the same movement and the lists can be
            // printed side by side as columns.
            List<movimientoscaja> escMovimientos = movimientoscaja.OrderBy(x => x.Fecha).ThenBy(x => x.idMovimiento).ToList();

            foreach (movimientoscaja movimiento in escMovimientos)
            {
                Lista = Lista + movimiento.NumeroRecibo + Environment.NewLine;
            }

            return Lista;
        }
    }

    public virtual string ListaFechaPagoRecibos
    {
        get
        {
            string Lista = "";
            List<movimientoscaja> escMovimientos = movimientoscaja.OrderBy(x => x.Fecha).ThenBy(x => x.idMovimiento).ToList();

            foreach (movimientoscaja movimiento in escMovimientos)
            {
                // In a custom format the slash stands for the current culture's date separator, so
                // the printed separator follows the machine's culture rather than always being a
                // slash.
                Lista = Lista + movimiento.Fecha.ToString("dd/MM/yyyy") + Environment.NewLine;
            }

            return Lista;
        }
    }

    public virtual string ListaFormaPago
    {
        get
        {
            string Lista = "";
            List<movimientoscaja> escMovimientos = movimientoscaja.OrderBy(x => x.Fecha).ThenBy(x => x.idMovimiento).ToList();

            foreach (movimientoscaja movimiento in escMovimientos)
            {
                // Each movement's idCajaNavigation must be loaded; the line shows that
                // navigation's Descripcion.
                Lista = Lista + movimiento.idCajaNavigation.Descripcion + Environment.NewLine;
            }

            return Lista;
        }
    }

    public string ListaImporteRecibos
    {
        get
        {
            string Lista = "";
            List<movimientoscaja> escMovimientos = movimientoscaja.OrderBy(x => x.Fecha).ThenBy(x => x.idMovimiento).ToList();

            foreach (movimientoscaja movimiento in escMovimientos)
            {
                // The c2 format uses the current culture's currency symbol, grouping and two
                // decimals, so the same amount prints differently on machines with different
                // cultures.
                Lista = Lista + movimiento.Importe.ToString("c2") + Environment.NewLine;
            }

            return Lista;
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _Marca_TMP;

    /// <summary>
    /// NotMapped, so EF Core neither reads nor writes it: the value lives only in this instance and
    /// starts at its default after every load. The other _TMP properties below behave the same way.
    /// </summary>
    [NotMapped]
    public virtual bool Marca_TMP
    {
        get => _Marca_TMP;
        set
        {
            if (_Marca_TMP == value) return;

            _Marca_TMP = value;
            OnPropertyChanged(nameof(Marca_TMP));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _NIF_TMP;

    [NotMapped]
    public virtual string NIF_TMP
    {
        get => _NIF_TMP;
        set
        {
            // Ordinal comparison with nulls treated as equal, as in the stored string properties.
            if (string.Equals(_NIF_TMP, value, StringComparison.Ordinal)) return;

            _NIF_TMP = value;
            OnPropertyChanged(nameof(NIF_TMP));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Obra_TMP;

    [NotMapped]
    public virtual string Obra_TMP
    {
        get => _Obra_TMP;
        set
        {
            if (string.Equals(_Obra_TMP, value, StringComparison.Ordinal)) return;

            _Obra_TMP = value;
            OnPropertyChanged(nameof(Obra_TMP));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _RazonSocial_TMP;

    [NotMapped]
    public virtual string RazonSocial_TMP
    {
        get => _RazonSocial_TMP;
        set
        {
            if (string.Equals(_RazonSocial_TMP, value, StringComparison.Ordinal)) return;

            _RazonSocial_TMP = value;
            OnPropertyChanged(nameof(RazonSocial_TMP));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Email_TMP;

    [NotMapped]
    public virtual string Email_TMP
    {
        get => _Email_TMP;
        set
        {
            if (string.Equals(_Email_TMP, value, StringComparison.Ordinal)) return;

            _Email_TMP = value;
            OnPropertyChanged(nameof(Email_TMP));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _Email2_TMP;

    [NotMapped]
    public virtual string Email2_TMP
    {
        get => _Email2_TMP;
        set
        {
            if (string.Equals(_Email2_TMP, value, StringComparison.Ordinal)) return;

            _Email2_TMP = value;
            OnPropertyChanged(nameof(Email2_TMP));
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _EnviarEmail_TMP;

    [NotMapped]
    public virtual bool EnviarEmail_TMP
    {
        get => _EnviarEmail_TMP;
        set
        {
            if (_EnviarEmail_TMP == value) return;

            _EnviarEmail_TMP = value;
            OnPropertyChanged(nameof(EnviarEmail_TMP));
        }
    }

    #region "Textos y totales LOPD"

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public string ConceptoVeriFactu => "SERVICIOS INFORMÁTICOS";

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    public double TotalFacturaSinIRPF => TotalBaseImponible + TotalIVA;

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public registrosverifactu? UltimoRegistroVerifactu => registrosverifactu.OrderByDescending(x => x.idRegistro).FirstOrDefault();

    /// <summary>
    /// EstadoVerifactu casts the stored Estado straight to this enum, so these numbers must match
    /// the stored values. Pendiente and EnviarError are aliases for 0 and 3, so Enum.ToString on
    /// those values may return either name.
    /// </summary>
    public enum EstadoVerifactuEnum
    {
        PENDIENTE_RESPUESTA = 0,
        CORRECTO = 1,
        ACEPTADO_CON_ERRORES = 2,
        INCORRECTO = 3,
        COMPLETADO = 10,
        /// <summary>
        /// EstadoVerifactu returns this value when the invoice has no records at all.
        /// </summary>
        SIN_REGISTROS = 100,
        Pendiente = PENDIENTE_RESPUESTA,
        EnviarError = INCORRECTO,
    }//Fin de EstadoVerifactuEnum

    /// <summary>
    /// The values are not contiguous; casting any other int to this enum gives an unnamed value
    /// rather than an error.
    /// </summary>
    public enum TipoDocumentoEnum
    {
        DNI_NIE_O_CIF = 0,
        PASAPORTE = 3,
        OTRO_DOC_PROBATORIO = 6,
    }//Fin de TipoDocumentoEnum


    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public EstadoVerifactuEnum EstadoVerifactu
    {
        get
        {
            var UltimoEstado = UltimoRegistroVerifactu;

            // A stored Estado outside the listed values casts to an unnamed enum value without any
            // error being raised.
            if (UltimoEstado != null) return (EstadoVerifactuEnum)UltimoEstado.Estado;
            else return EstadoVerifactuEnum.SIN_REGISTROS;
        }
    }

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public bool EsRectificativa
    {
        get
        {
            // Looks up the entry in ListaTiposVerifactu whose ValorEntero1 equals the series'
            // TipoVerifactu, so the series navigation must be loaded and a matching entry must
            // exist.
            var TipoFactura =
                enumeraciones.ListaTiposVerifactu.FirstOrDefault(x => x.ValorEntero1 == idSerieFacturaNavigation.TipoVerifactu);
            // String.Contains here is ordinal and case-sensitive, so an uppercase R anywhere in
            // the description marks the invoice as rectifying, while a lowercase r does not.
            return TipoFactura.Descripcion.Contains("R");
        }
    }

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public string Tipo
    {
        get
        {
            // Tipo is derived from EsRectificativa, so the series setter announces both.
            if (EsRectificativa) return "FACTURA RECTIFICATIVA";
            else return "FACTURA";
        }
    }

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public string DescripcionFacturasRectificadas => InverseidFacturaRectificativaNavigation!= null && InverseidFacturaRectificativaNavigation.Count > 0 ? 
        "Rectifica a la/s Factura/s: " + string.Join("; ", InverseidFacturaRectificativaNavigation.Select(x => x.NumeroFactura)) : "" ;

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public string ProvinciaEvento
    {
        get
        {
            // Gives empty text when there is no event or the event has no municipality. Otherwise
            // the province is reached through the municipality, so the event, its municipality and
            // that municipality's province navigation must all be loaded.
            if (idEvento == null || idEventoNavigation.CodigoMunicipioNavigation == null) return "";
            else return idEventoNavigation.CodigoMunicipioNavigation.CodigoProvinciaNavigation.Nombre;
        }
    }

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public string PoblacionEvento
    {
        get
        {
            // Same guard as ProvinciaEvento, but returns the municipality's own name.
            if (idEvento == null || idEventoNavigation.CodigoMunicipioNavigation == null) return "";
            else return idEventoNavigation.CodigoMunicipioNavigation.Nombre;
        }
    }

    /// <summary>
    /// Se usa en WLVERIFACTU
    /// </summary>
    [NotMapped]
    public string DireccionEvento
    {
        get
        {
            // Only idEvento is checked here, so whenever an id is set the event navigation must be
            // loaded; the address comes from the event's DireccionCompleta.
            if (idEvento == null) return "";
            else return idEventoNavigation.DireccionCompleta;
        }
    }

    #endregion

    /// <summary>
    /// Base addresses for the QR link: EnlaceQR uses Prod when the configuration entry in force has
    /// a positive ValorNumerico4, and TestValidate in every other case.
    /// </summary>
    public const string Prod = "https://www2.agenciatributaria.gob.es/wlpl/TIKE-CONT/ValidarQR";
    public const string TestValidate = "https://prewww2.aeat.es/wlpl/TIKE-CONT/ValidarQR";

    public static void GuardandoCambios(tscFactu bd, string Aplicacion, bool SuperUsuario = false)
    {
        return ;
    }

    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// CallerMemberName fills in the caller's name only when no argument is passed; the setters
    /// here always pass nameof so they can also announce other, computed properties.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
        OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
    }

    /// <summary>
    /// Virtual, so a derived class can intercept or extend every notification raised by this class.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        // The null-conditional call reads the handler once, so nothing happens when there are no
        // subscribers; handlers run on the thread that set the property.
        PropertyChanged?.Invoke(this, eventArgs);
    }
}//Fin de Factura
