/*
 * Holds one received invoice as a data record whose properties keep a backing field and raise
 * PropertyChanged only when a new value differs from the stored one, so a bound view refreshes
 * only on real changes. Several setters also announce a property computed from them: idProveedor
 * announces idProveedor_Nulable, TotalFactura and ImportePagado announce ImportePendiente, and
 * idFicheroNavigation announces FicheroAdjuntoTMP. Members marked NotMapped are computed in code
 * rather than kept as stored columns. Stored totals such as TotalBaseImponible, TotalIVA and IRPF
 * are plain values that no other setter recomputes. Navigation members link the invoice to its
 * supplier, user, files, category, detail lines, documents and cash movements.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Diagnostics;

namespace bdFactu.db {
	public class facturasrecibidas : INotifyPropertyChanged {
		/// <summary>
		/// Every backing field with this attribute is hidden from debugger variable windows, so
		/// only the public property shows there.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int _idFactura;
		/// <summary>
		/// Identificador de la factura
		/// </summary>
		public int idFactura {
			get { return _idFactura; }
			set {
				// A plain int comparison, so assigning the value already held raises no event.
				if(_idFactura!=value) {
					_idFactura = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _NumeroFactura = null;
		/// <summary>
		/// Número completo de factura
		/// </summary>
		public string NumeroFactura {
			get { return _NumeroFactura; }
			set {
				// Ordinal comparison means a change of letter case alone, such as "f-1" to "F-1",
				// counts as a change. Two nulls are equal, but null and "" differ and raise the
				// event.
				if(!string.Equals(_NumeroFactura, value, StringComparison.Ordinal)) {
					_NumeroFactura = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private DateOnly _FechaFactura;
		/// <summary>
		/// Fecha de emisión de la factura
		/// </summary>
		public DateOnly FechaFactura {
			get { return _FechaFactura; }
			set {
				// An unset date holds DateOnly's default value rather than null, because this
				// field is not nullable.
				if(_FechaFactura!=value) {
					_FechaFactura = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private DateOnly _FechaRegistro;
		/// <summary>
		/// Campo para almacenar la fecha en la que se introdujo la factura en el sistema
		/// </summary>
		public DateOnly FechaRegistro {
			get { return _FechaRegistro; }
			set {
				if(_FechaRegistro!=value) {
					_FechaRegistro = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int _idProveedor;
		/// <summary>
		/// Proveedor que emite la factura
		/// </summary>
		public int idProveedor {
			get { return _idProveedor; }
			set {
				if(_idProveedor!=value) {
					_idProveedor = value;
					// Raises the derived idProveedor_Nulable as well, which reads this value.
					OnPropertyChanged(nameof(idProveedor_Nulable));
					// The derived idProveedor_Nulable is announced before idProveedor itself, so
					// listeners on both see the event for the derived value first.
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double _BaseImponibleExenta;
		/// <summary>
		/// Base imponible exenta
		/// </summary>
		public double BaseImponibleExenta {
			get { return _BaseImponibleExenta; }
			set {
				// Doubles are compared with !=, so any difference at all, even 0.1 against
				// 0.1000000001, raises the event. Because NaN never equals itself, assigning NaN
				// raises it every time.
				if(_BaseImponibleExenta!=value) {
					_BaseImponibleExenta = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _BaseImponible1;
		/// <summary>
		/// Base imponible 1
		/// </summary>
		public double? BaseImponible1 {
			get { return _BaseImponible1; }
			set {
				// Nullable.Equals treats two nulls as equal but null and 0 as different, so
				// clearing a base to null raises the event even when it held 0.
				if(!Nullable.Equals(_BaseImponible1, value)) {
					_BaseImponible1 = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _BaseImponible2;
		/// <summary>
		/// Base imponible 2
		/// </summary>
		public double? BaseImponible2 {
			get { return _BaseImponible2; }
			set {
				if(!Nullable.Equals(_BaseImponible2, value)) {
					_BaseImponible2 = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _BaseImponible3;
		/// <summary>
		/// Base imponible 3
		/// </summary>
		public double? BaseImponible3 {
			get { return _BaseImponible3; }
			set {
				if(!Nullable.Equals(_BaseImponible3, value)) {
					_BaseImponible3 = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _PorcentajeIVA1;
		/// <summary>
		/// Porcentaje de IVA del IVA 1
		/// </summary>
		public double? PorcentajeIVA1 {
			get { return _PorcentajeIVA1; }
			set {
				if(!Nullable.Equals(_PorcentajeIVA1, value)) {
					_PorcentajeIVA1 = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _PorcentajeIVA2;
		/// <summary>
		/// Porcentaje del IVA 2
		/// </summary>
		public double? PorcentajeIVA2 {
			get { return _PorcentajeIVA2; }
			set {
				if(!Nullable.Equals(_PorcentajeIVA2, value)) {
					_PorcentajeIVA2 = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _PorcentajeIVA3;
		/// <summary>
		/// Porcentaje del IVA 3
		/// </summary>
		public double? PorcentajeIVA3 {
			get { return _PorcentajeIVA3; }
			set {
				if(!Nullable.Equals(_PorcentajeIVA3, value)) {
					_PorcentajeIVA3 = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double _TotalBaseImponible;
		/// <summary>
		/// Suma total de las bases imponibles
		/// </summary>
		public double TotalBaseImponible {
			get { return _TotalBaseImponible; }
			set {
				// This total is stored, not computed. None of the BaseImponible or CuotaIVA
				// setters change it or announce it, so it changes only when assigned directly.
				if(_TotalBaseImponible!=value) {
					_TotalBaseImponible = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double _TotalIVA;
		/// <summary>
		/// Suma total del IVA
		/// </summary>
		public double TotalIVA {
			get { return _TotalIVA; }
			set {
				// Stored like TotalBaseImponible. Setting CuotaIVA1, CuotaIVA2 or CuotaIVA3 does
				// not update it.
				if(_TotalIVA!=value) {
					_TotalIVA = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double _PorcentajeIRPF;
		/// <summary>
		/// Porcentaje de IRPF cuando se le aplica este impuesto
		/// </summary>
		public double PorcentajeIRPF {
			get { return _PorcentajeIRPF; }
			set {
				// Independent of IRPF. Changing this percentage neither recalculates the IRPF
				// amount nor announces a change to it.
				if(_PorcentajeIRPF!=value) {
					_PorcentajeIRPF = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double _IRPF;
		public double IRPF {
			get { return _IRPF; }
			set {
				// The IRPF amount is stored as given. Nothing here derives it from PorcentajeIRPF
				// and TotalBaseImponible.
				if(_IRPF!=value) {
					_IRPF = value;
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Reads idProveedor with 0 taken as no supplier: 0 gives null, and any other value,
		/// negative included, is returned unchanged. Setting it sets idProveedor (null gives 0),
		/// which raises its change.
		/// </summary>
		[NotMapped]
		public virtual int? idProveedor_Nulable {
			get {
				// For example, idProveedor 7 gives 7 and idProveedor 0 gives null.
				if(idProveedor==0) {
					return null;
				} else {
					return idProveedor;
				}
			}
			// No event is raised here. The idProveedor setter raises this property's change
			// itself, and setting null when idProveedor is already 0 raises nothing.
			set => idProveedor = value ?? 0;
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double _TotalFactura;
		/// <summary>
		/// Cantidad total a facturar
		/// </summary>
		public double TotalFactura {
			get { return _TotalFactura; }
			set {
				if(_TotalFactura!=value) {
					_TotalFactura = value;
					// ImportePendiente is computed from this value, so it is announced here
					// because it has no setter of its own.
					OnPropertyChanged(nameof(ImportePendiente));
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double _ImportePagado;
		/// <summary>
		/// Cantidad entregada a cuenta de la factura
		/// </summary>
		public double ImportePagado {
			get { return _ImportePagado; }
			set {
				if(_ImportePagado!=value) {
					_ImportePagado = value;
					// ImportePendiente is announced here for the same reason, since it subtracts
					// this amount.
					OnPropertyChanged(nameof(ImportePendiente));
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// The amount is rounded to two decimals, with midpoints rounding away from zero. For
		/// example, 121.50 minus 60.254 is 61.246, which gives 61.25. An overpayment such as 100
		/// minus 120 gives -20, and nothing clamps it at zero.
		/// </summary>
		[NotMapped]
		public virtual double ImportePendiente { get { return Math.Round(TotalFactura-ImportePagado, 2, MidpointRounding.AwayFromZero); } }


		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private DateOnly? _FechaPago;
		/// <summary>
		/// Campo para indicar en que fecha se paga la factura
		/// </summary>
		public DateOnly? FechaPago {
			get { return _FechaPago; }
			set {
				// Nullable.Equals treats two nulls as equal, so clearing an already empty date
				// raises nothing.
				if(!Nullable.Equals(_FechaPago, value)) {
					_FechaPago = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int? _idUsuario;
		/// <summary>
		/// Usuario que registra la factura en el sistema
		/// </summary>
		public int? idUsuario {
			get { return _idUsuario; }
			set {
				// Nullable.Equals compares the ids, so a null id and 0 count as different.
				if(!Nullable.Equals(_idUsuario, value)) {
					_idUsuario = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int? _idDatosProveedorOriginal;
		/// <summary>
		/// Documento/fichero origen de los datos seleccionados para mostrar en la factura
		/// </summary>
		public int? idDatosProveedorOriginal {
			get { return _idDatosProveedorOriginal; }
			set {
				if(!Nullable.Equals(_idDatosProveedorOriginal, value)) {
					_idDatosProveedorOriginal = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int? _idFichero;
		/// <summary>
		/// Fichero adjunto de la factura
		/// </summary>
		public int? idFichero {
			get { return _idFichero; }
			set {
				if(!Nullable.Equals(_idFichero, value)) {
					_idFichero = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _CuotaIVA1;
		/// <summary>
		/// Importe cuota IVA del IVA 1
		/// </summary>
		public double? CuotaIVA1 {
			get { return _CuotaIVA1; }
			set {
				if(!Nullable.Equals(_CuotaIVA1, value)) {
					_CuotaIVA1 = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _CuotaIVA2;
		/// <summary>
		/// Importe cuota IVA del IVA 2
		/// </summary>
		public double? CuotaIVA2 {
			get { return _CuotaIVA2; }
			set {
				if(!Nullable.Equals(_CuotaIVA2, value)) {
					_CuotaIVA2 = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double? _CuotaIVA3;
		/// <summary>
		/// Importe cuota IVA del IVA 3
		/// </summary>
		public double? CuotaIVA3 {
			get { return _CuotaIVA3; }
			set {
				if(!Nullable.Equals(_CuotaIVA3, value)) {
					_CuotaIVA3 = value;
					OnPropertyChanged();
				}
			}
		}

		private string _FicheroAdjuntoTMP;
		/// <summary>
		/// Contiene el nombre del fichero adjunto asignado a la cara de la factura para imprimir
		/// </summary>
		[NotMapped]
		public virtual string FicheroAdjuntoTMP {
			get {
				// The getter copies the linked file's NombreFichero into the field on every read.
				// Without a link it returns "" and leaves the field as it was.
				if(idFicheroNavigation!=null) {
					_FicheroAdjuntoTMP=idFicheroNavigation.NombreFichero;
					return _FicheroAdjuntoTMP;
				} else {
					return "";
				}
			}
			set {
				// The comparison uses the field, which holds the last cached or assigned name, not
				// what the getter would return now.
				if(!string.Equals(_FicheroAdjuntoTMP, value, StringComparison.Ordinal)) {
					// Assigning null or "" unlinks the attached file. That fires
					// idFicheroNavigation's own change and this property's change, and the change
					// raised below fires again.
					if(string.IsNullOrEmpty(value)) {
						if(idFicheroNavigation!=null) {
							idFicheroNavigation=null;
						}
					}
					// A non-empty name is kept only in the field. While a file is linked, reads
					// keep returning that file's name; with no file linked they return "".
					_FicheroAdjuntoTMP=value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _Observaciones;
		public string Observaciones {
			get { return _Observaciones; }
			set {
				// An ordinal comparison, as for the other text fields: a change of letter case
				// alone raises the event.
				if(!string.Equals(_Observaciones, value, StringComparison.Ordinal)) {
					_Observaciones = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _NIF;
		/// <summary>
		/// Campo del NIF del proveedor
		/// </summary>
		public string NIF {
			get { return _NIF; }
			set {
				// The supplier data below is held as text on the invoice itself. None of these
				// setters read it from or write it to idProveedorNavigation.
				if(!string.Equals(_NIF, value, StringComparison.Ordinal)) {
					_NIF = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _RazonSocial;
		/// <summary>
		/// Campo con la Razón Social del proveedor
		/// </summary>
		public string RazonSocial {
			get { return _RazonSocial; }
			set {
				if(!string.Equals(_RazonSocial, value, StringComparison.Ordinal)) {
					_RazonSocial = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _Direccion;
		/// <summary>
		/// Campo con la dirección del proveedor
		/// </summary>
		public string Direccion {
			get { return _Direccion; }
			set {
				if(!string.Equals(_Direccion, value, StringComparison.Ordinal)) {
					_Direccion = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _CodigoPostal;
		/// <summary>
		/// Campo con el código postal del proveedor
		/// </summary>
		public string CodigoPostal {
			get { return _CodigoPostal; }
			set {
				if(!string.Equals(_CodigoPostal, value, StringComparison.Ordinal)) {
					_CodigoPostal = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _CodigoMunicipio;
		/// <summary>
		/// Campo con el municipio (población) del proveedor
		/// </summary>
		public string CodigoMunicipio {
			get { return _CodigoMunicipio; }
			set {
				if(!string.Equals(_CodigoMunicipio, value, StringComparison.Ordinal)) {
					_CodigoMunicipio = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private DateTime? _FechaEnvioAsesoria;
		public DateTime? FechaEnvioAsesoria {
			get { return _FechaEnvioAsesoria; }
			set {
				// Unlike the DateOnly fields, this value keeps a time of day. DateTime equality
				// compares ticks only, so the same instant with a different Kind raises no event.
				if(!Nullable.Equals(_FechaEnvioAsesoria, value)) {
					_FechaEnvioAsesoria = value;
					OnPropertyChanged();
				}
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int? _idCategoria;
		/// <summary>
		/// Campo para almacenar la categoría fiscal posterior a la contabilidad
		/// </summary>
		public int? idCategoria {
			get { return _idCategoria; }
			set {
				if(!Nullable.Equals(_idCategoria, value)) {
					_idCategoria = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ICollection<detallesfacturasrecibidas> _detallesfacturasrecibidas = new List<detallesfacturasrecibidas>();

		public virtual ICollection<detallesfacturasrecibidas> detallesfacturasrecibidas {
			get { return _detallesfacturasrecibidas; }
			set {
				// object.Equals compares the collections by reference here. Assigning a different
				// list with the same items raises the event, while adding to or removing from the
				// current list raises nothing.
				if(!object.Equals(_detallesfacturasrecibidas, value)) {
					_detallesfacturasrecibidas = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ICollection<documentosfacturasrecibidas> _documentosfacturasrecibidas = new List<documentosfacturasrecibidas>();

		public virtual ICollection<documentosfacturasrecibidas> documentosfacturasrecibidas {
			get { return _documentosfacturasrecibidas; }
			set {
				// The list starts empty rather than null. Only replacing the whole collection is
				// reported.
				if(!object.Equals(_documentosfacturasrecibidas, value)) {
					_documentosfacturasrecibidas = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private enumeraciones _idCategoriaNavigation;

		public virtual enumeraciones idCategoriaNavigation {
			get { return _idCategoriaNavigation; }
			set {
				// object.Equals treats two distinct instances as different unless the type
				// overrides Equals. Setting this link does not change idCategoria.
				if(!object.Equals(_idCategoriaNavigation, value)) {
					_idCategoriaNavigation = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ficheros _idDatosProveedorOriginalNavigation;

		public virtual ficheros idDatosProveedorOriginalNavigation {
			get { return _idDatosProveedorOriginalNavigation; }
			set {
				// Setting this link leaves idDatosProveedorOriginal untouched. The id and the
				// navigation are set independently in this class.
				if(!object.Equals(_idDatosProveedorOriginalNavigation, value)) {
					_idDatosProveedorOriginalNavigation = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ficheros _idFicheroNavigation;

		public virtual ficheros idFicheroNavigation {
			get { return _idFicheroNavigation; }
			set {
				if(!object.Equals(_idFicheroNavigation, value)) {
					// FicheroAdjuntoTMP is announced first because its getter reads this link, so
					// a view showing the file name refreshes when the link changes.
					_idFicheroNavigation = value;
					OnPropertyChanged(nameof(FicheroAdjuntoTMP));
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private entidades _idProveedorNavigation = null;

		public virtual entidades idProveedorNavigation {
			get { return _idProveedorNavigation; }
			set {
				// This link and idProveedor are independent: assigning a supplier entity here does
				// not set idProveedor or idProveedor_Nulable.
				if(!object.Equals(_idProveedorNavigation, value)) {
					_idProveedorNavigation = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private usuarios _idUsuarioNavigation;

		public virtual usuarios idUsuarioNavigation {
			get { return _idUsuarioNavigation; }
			set {
				// This link and idUsuario are independent: assigning a user here does not change
				// the id.
				if(!object.Equals(_idUsuarioNavigation, value)) {
					_idUsuarioNavigation = value;
					OnPropertyChanged();
				}
			}
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ICollection<movimientoscaja> _movimientoscaja = new List<movimientoscaja>();

		public virtual ICollection<movimientoscaja> movimientoscaja {
			get { return _movimientoscaja; }
			set {
				// Compared by reference, like the other collections. It starts as an empty list,
				// and changes made inside it are not announced.
				if(!object.Equals(_movimientoscaja, value)) {
					_movimientoscaja = value;
					OnPropertyChanged();
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;
		/// <summary>
		/// CallerMemberName fills name with the calling property when the argument is omitted.
		/// Derived properties pass their name through nameof instead. With no subscribers, the
		/// null-conditional call does nothing.
		/// </summary>
		protected void OnPropertyChanged([CallerMemberName] string name = "") {
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
		}
	}
}
