/*
 * Holds one budget record as a set of observable properties: dates, amounts and foreign-key ids,
 * plus navigation references and child collections for related records. Every setter follows the
 * same pattern. It compares the incoming value with its backing field, stores it only when it
 * differs, and then calls OnPropertyChanged, which raises PropertyChanged with the setter's own
 * name. Bound listeners therefore get one notification per real change, and they always read the
 * new value because the field is written before the event fires. No setter checks ranges or
 * relations between values.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

/// <summary>
/// INotifyPropertyChanged is implemented by hand. There is no constructor, so every field starts at
/// its type default except the three child collections, which start as empty lists.
/// </summary>
public class presupuestos : INotifyPropertyChanged
{
    /// <summary>
    /// Hiding each backing field from debugger variable windows means only the public property is
    /// listed for each value.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int _idPresupuesto;

    /// <summary>
    /// ID numérico único.
    /// </summary>
    public int idPresupuesto { get => _idPresupuesto; set { if (_idPresupuesto != value) { _idPresupuesto = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    DateOnly _FechaPresupuesto;

    /// <summary>
    /// Fecha en que se crea el presupuesto.
    /// </summary>
    public DateOnly FechaPresupuesto { get => _FechaPresupuesto; set { if (_FechaPresupuesto != value) { _FechaPresupuesto = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    DateOnly? _FechaAceptacion;

    /// <summary>
    /// Fecha en la que el cliente da su conformidad con el presupuesto.
    /// </summary>
    public DateOnly? FechaAceptacion { get => _FechaAceptacion; set { if (_FechaAceptacion != value) { _FechaAceptacion = value; OnPropertyChanged(); } } }

    /// <summary>
    /// Unlike most other ids, idCliente is a non-nullable int, so it cannot be cleared to null and
    /// reads 0 until assigned.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int _idCliente;

    /// <summary>
    /// ID que hace referencia al cliente del presupuesto.
    /// </summary>
    public int idCliente { get => _idCliente; set { if (_idCliente != value) { _idCliente = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idEvento;

    /// <summary>
    /// ID que hace referencia a un evento del presupuesto.
    /// </summary>
    public int? idEvento { get => _idEvento; set { if (_idEvento != value) { _idEvento = value; OnPropertyChanged(); } } }

    /// <summary>
    /// Amounts are double, so setters compare exact binary values. Assigning 0.1 + 0.2 over a
    /// stored 0.3 counts as a change and raises the event. Assigning NaN over a stored NaN also
    /// raises it each time, because NaN never equals itself.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    double _ImporteBruto;

    /// <summary>
    /// Importe base imponible,
    /// </summary>
    public double ImporteBruto { get => _ImporteBruto; set { if (_ImporteBruto != value) { _ImporteBruto = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    double _PorcentajeIVA;

    /// <summary>
    /// Porcentaje de IVA aplicado.
    /// </summary>
    public double PorcentajeIVA { get => _PorcentajeIVA; set { if (_PorcentajeIVA != value) { _PorcentajeIVA = value; OnPropertyChanged(); } } }

    /// <summary>
    /// IVA is stored, not derived. Nothing here recomputes it or TotalPresupuesto when ImporteBruto
    /// or PorcentajeIVA change, so code that changes the base or the rate has to assign these too.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    double _IVA;

    /// <summary>
    /// Importe del IVA. De forma normal se calcula en la app.
    /// </summary>
    public double IVA { get => _IVA; set { if (_IVA != value) { _IVA = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    double _TotalPresupuesto;

    public double TotalPresupuesto { get => _TotalPresupuesto; set { if (_TotalPresupuesto != value) { _TotalPresupuesto = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idUsuario;

    /// <summary>
    /// ID que hace referencia al comercial.
    /// </summary>
    public int? idUsuario { get => _idUsuario; set { if (_idUsuario != value) { _idUsuario = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idDatosClienteOriginal;

    /// <summary>
    /// ID que hace referencia a la entidad y versión de los datos del cliente en el presupuesto.
    /// </summary>
    public int? idDatosClienteOriginal { get => _idDatosClienteOriginal; set { if (_idDatosClienteOriginal != value) { _idDatosClienteOriginal = value; OnPropertyChanged(); } } }

    /// <summary>
    /// For strings, != compares contents, so assigning an equal string from another instance raises
    /// no event, while switching between null and an empty string does raise one.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    string? _Observaciones;

    /// <summary>
    /// Texto que aparecerá en el pie del presupuesto.
    /// </summary>
    public string? Observaciones { get => _Observaciones; set { if (_Observaciones != value) { _Observaciones = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    DateOnly? _FechaAceptacionPresupuesto;

    /// <summary>
    /// Fecha en que el cliente da conformidad al presupuesto.
    /// </summary>
    public DateOnly? FechaAceptacionPresupuesto { get => _FechaAceptacionPresupuesto; set { if (_FechaAceptacionPresupuesto != value) { _FechaAceptacionPresupuesto = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    int? _idPersonaContacto;

    public int? idPersonaContacto { get => _idPersonaContacto; set { if (_idPersonaContacto != value) { _idPersonaContacto = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    double _Kilometros;

    public double Kilometros { get => _Kilometros; set { if (_Kilometros != value) { _Kilometros = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    DateOnly? _FechaInicioEvento;

    public DateOnly? FechaInicioEvento { get => _FechaInicioEvento; set { if (_FechaInicioEvento != value) { _FechaInicioEvento = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    DateOnly? _FechaFinEvento;

    public DateOnly? FechaFinEvento { get => _FechaFinEvento; set { if (_FechaFinEvento != value) { _FechaFinEvento = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    DateOnly? _FechaMontaje;

    public DateOnly? FechaMontaje { get => _FechaMontaje; set { if (_FechaMontaje != value) { _FechaMontaje = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    DateOnly? _FechaDesmontaje;

    public DateOnly? FechaDesmontaje { get => _FechaDesmontaje; set { if (_FechaDesmontaje != value) { _FechaDesmontaje = value; OnPropertyChanged(); } } }

    /// <summary>
    /// Child collections start as empty lists so items can be added without a null check, but the
    /// setter still accepts null. Adding or removing items changes the list in place and raises no
    /// PropertyChanged; only replacing the whole collection does.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    ICollection<albaranes>? _albaranes = new List<albaranes>();

    /// <summary>
    /// List does not override Equals, so assigning a different list with the same items still
    /// counts as a change and notifies.
    /// </summary>
    public virtual ICollection<albaranes>? albaranes { get => _albaranes; set { if (!Equals(_albaranes, value)) { _albaranes = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    ICollection<detallepresupuesto>? _detallepresupuesto = new List<detallepresupuesto>();

    /// <summary>
    /// Detalle de los elementos que componen el presupuesto.
    /// </summary>
    public virtual ICollection<detallepresupuesto>? detallepresupuesto { get => _detallepresupuesto; set { if (!Equals(_detallepresupuesto, value)) { _detallepresupuesto = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    ICollection<documentospresupuestos>? _documentospresupuestos = new List<documentospresupuestos>();

    public virtual ICollection<documentospresupuestos>? documentospresupuestos { get => _documentospresupuestos; set { if (!Equals(_documentospresupuestos, value)) { _documentospresupuestos = value; OnPropertyChanged(); } } }

    /// <summary>
    /// Navigation setters use static object.Equals, which handles null on either side and otherwise
    /// defers to the referenced type's Equals. Setting a navigation does not update the matching id
    /// property, and setting the id does not update the navigation.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    entidades? _idClienteNavigation = null;

    public virtual entidades? idClienteNavigation { get => _idClienteNavigation; set { if (!Equals(_idClienteNavigation, value)) { _idClienteNavigation = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    ficheros? _idDatosClienteOriginalNavigation;

    public virtual ficheros? idDatosClienteOriginalNavigation { get => _idDatosClienteOriginalNavigation; set { if (!Equals(_idDatosClienteOriginalNavigation, value)) { _idDatosClienteOriginalNavigation = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    eventos? _idEventoNavigation;

    public virtual eventos? idEventoNavigation { get => _idEventoNavigation; set { if (!Equals(_idEventoNavigation, value)) { _idEventoNavigation = value; OnPropertyChanged(); } } }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    usuarios? _idUsuarioNavigation;

    public virtual usuarios? idUsuarioNavigation { get => _idUsuarioNavigation; set { if (!Equals(_idUsuarioNavigation, value)) { _idUsuarioNavigation = value; OnPropertyChanged(); } } }

    public event PropertyChangedEventHandler? PropertyChanged;

    /// <summary>
    /// CallerMemberName fills propertyName with the calling setter's name, which is why every
    /// setter can call this without arguments.
    /// </summary>
    protected void OnPropertyChanged([CallerMemberName] string? propertyName = null) => OnPropertyChanged(new PropertyChangedEventArgs(propertyName));

    /// <summary>
    /// This overload is virtual, so derived classes can intercept every notification. The
    /// null-conditional call reads the delegate once, and when there are no subscribers nothing
    /// happens.
    /// </summary>
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) => PropertyChanged?.Invoke(this, eventArgs);
}
