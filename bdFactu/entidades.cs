/*
 * Holds one record of the entidades set: identity, contact, payment, address and audit fields,
 * links to related records, and display strings computed from them. Every stored value sits in a
 * private field hidden from the debugger, and its property setter does nothing when the new value
 * equals the current one. Otherwise the setter stores the value and raises PropertyChanged.
 * Setters whose field feeds a computed property also raise a notification for that computed name,
 * so listeners reread it. A static query returns clients with no FechaBaja, and Advertencias joins
 * the descriptions of related records flagged as warnings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Microsoft.EntityFrameworkCore;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace bdFactu.db
{
    /// <summary>
    /// Implements INotifyPropertyChanged so any subscriber learns which property changed.
    /// Properties marked NotMapped are computed on each read and never stored.
    /// </summary>
    public class entidades : INotifyPropertyChanged
    {
        /// <summary>
        /// The constructor does no work. The collection fields get their empty lists from their
        /// initializers, so a new instance starts with empty, non-null navigation collections.
        /// </summary>
        public entidades()
        {
        }
        /// <summary>
        /// DebuggerBrowsable Never hides this backing field from debugger views, so only the public
        /// property shows. Every backing field in the class uses the same attribute.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int campoIdEntidad;
        public int idEntidad
        {
            get => campoIdEntidad;
            // Every setter follows the same shape: compare, return early if equal, assign, then
            // notify. Assigning the current value again, for example 5 over 5, raises no event, so
            // listeners are not refreshed needlessly.
            set
            {
                if (campoIdEntidad == value) return;
                campoIdEntidad = value;
                OnPropertyChanged(nameof(idEntidad));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoDocumentoIdentidad;
        public string DocumentoIdentidad
        {
            get => campoDocumentoIdentidad;
            set
            {
                // The ordinal comparison is exact and case-sensitive, so "abc" replaced by "ABC"
                // counts as a change and notifies. Two nulls compare equal, while null and ""
                // count as different.
                if (string.Equals(campoDocumentoIdentidad, value, StringComparison.Ordinal)) return;
                campoDocumentoIdentidad = value;
                // RazonSocialNIF is built from this field, so its listeners are told first,
                // followed by the notification for the property itself.
                OnPropertyChanged(nameof(RazonSocialNIF));
                OnPropertyChanged(nameof(DocumentoIdentidad));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoRazonSocial;
        public string RazonSocial
        {
            get => campoRazonSocial;
            set
            {
                if (string.Equals(campoRazonSocial, value, StringComparison.Ordinal)) return;
                campoRazonSocial = value;
                // RazonSocialNIF also includes this field, so it is notified together with
                // RazonSocial.
                OnPropertyChanged(nameof(RazonSocialNIF));
                OnPropertyChanged(nameof(RazonSocial));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoTelefono1;
        public string Telefono1
        {
            get => campoTelefono1;
            set
            {
                if (string.Equals(campoTelefono1, value, StringComparison.Ordinal)) return;
                campoTelefono1 = value;
                OnPropertyChanged(nameof(Telefono1));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoTelefono2;
        public string Telefono2
        {
            get => campoTelefono2;
            set
            {
                if (string.Equals(campoTelefono2, value, StringComparison.Ordinal)) return;
                campoTelefono2 = value;
                OnPropertyChanged(nameof(Telefono2));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoTelefono3;
        public string Telefono3
        {
            get => campoTelefono3;
            set
            {
                if (string.Equals(campoTelefono3, value, StringComparison.Ordinal)) return;
                campoTelefono3 = value;
                OnPropertyChanged(nameof(Telefono3));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoFAX;
        public string FAX
        {
            get => campoFAX;
            set
            {
                if (string.Equals(campoFAX, value, StringComparison.Ordinal)) return;
                campoFAX = value;
                OnPropertyChanged(nameof(FAX));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoEmail;
        public string Email
        {
            get => campoEmail;
            set
            {
                if (string.Equals(campoEmail, value, StringComparison.Ordinal)) return;
                campoEmail = value;
                OnPropertyChanged(nameof(Email));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoIBAN;
        public string IBAN
        {
            get => campoIBAN;
            set
            {
                if (string.Equals(campoIBAN, value, StringComparison.Ordinal)) return;
                campoIBAN = value;
                OnPropertyChanged(nameof(IBAN));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int? campoIdTipoPago;
        public int? idTipoPago
        {
            get => campoIdTipoPago;
            set
            {
                // Nullable.Equals treats two nulls as equal and a null against any value as
                // different. Going from null to 3 notifies, and null to null does not.
                if (Nullable.Equals(campoIdTipoPago, value)) return;
                campoIdTipoPago = value;
                OnPropertyChanged(nameof(idTipoPago));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoObservaciones;
        public string Observaciones
        {
            get => campoObservaciones;
            set
            {
                if (string.Equals(campoObservaciones, value, StringComparison.Ordinal)) return;
                campoObservaciones = value;
                OnPropertyChanged(nameof(Observaciones));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool campoEsCliente;
        public bool EsCliente
        {
            get => campoEsCliente;
            set
            {
                if (campoEsCliente == value) return;
                campoEsCliente = value;
                OnPropertyChanged(nameof(EsCliente));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool campoEsProveedor;
        public bool EsProveedor
        {
            get => campoEsProveedor;
            set
            {
                if (campoEsProveedor == value) return;
                campoEsProveedor = value;
                OnPropertyChanged(nameof(EsProveedor));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoPersonaContacto;
        public string PersonaContacto
        {
            get => campoPersonaContacto;
            set
            {
                if (string.Equals(campoPersonaContacto, value, StringComparison.Ordinal)) return;
                campoPersonaContacto = value;
                OnPropertyChanged(nameof(PersonaContacto));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private double campoDescuento;
        public double Descuento
        {
            get => campoDescuento;
            set
            {
                // This is a plain equality test on the double. A value that differs only in a tiny
                // fraction still counts as a change and raises the event.
                if (campoDescuento == value) return;
                campoDescuento = value;
                OnPropertyChanged(nameof(Descuento));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private DateOnly? campoFechaAlta;

        public DateOnly? FechaAlta
        {
            get => campoFechaAlta;
            set
            {
                // Same nullable comparison as the other optional fields: clearing an already empty
                // date raises no notification.
                if (Nullable.Equals(campoFechaAlta, value)) return;
                campoFechaAlta = value;
                OnPropertyChanged(nameof(FechaAlta));
            }
        }

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private DateOnly? campoFechaBaja;

        public DateOnly? FechaBaja
        {
            get => campoFechaBaja;
            set
            {
                // A null FechaBaja is what the client query at the end of the class takes to mean
                // the record is still current.
                if (Nullable.Equals(campoFechaBaja, value)) return;
                campoFechaBaja = value;
                OnPropertyChanged(nameof(FechaBaja));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int? campoIdUsuarioCreador;
        public int? idUsuarioCreador
        {
            get => campoIdUsuarioCreador;
            set
            {
                if (Nullable.Equals(campoIdUsuarioCreador, value)) return;
                campoIdUsuarioCreador = value;
                OnPropertyChanged(nameof(idUsuarioCreador));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int? campoIdUsuarioModificador;
        public int? idUsuarioModificador
        {
            get => campoIdUsuarioModificador;
            set
            {
                if (Nullable.Equals(campoIdUsuarioModificador, value)) return;
                campoIdUsuarioModificador = value;
                OnPropertyChanged(nameof(idUsuarioModificador));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoCodigoClienteAnt;
        public string Codigo_Cliente_Ant
        {
            get => campoCodigoClienteAnt;
            set
            {
                if (string.Equals(campoCodigoClienteAnt, value, StringComparison.Ordinal)) return;
                campoCodigoClienteAnt = value;
                OnPropertyChanged(nameof(Codigo_Cliente_Ant));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoCodigoProveedorAnt;
        public string Codigo_Proveedor_Ant
        {
            get => campoCodigoProveedorAnt;
            set
            {
                if (string.Equals(campoCodigoProveedorAnt, value, StringComparison.Ordinal)) return;
                campoCodigoProveedorAnt = value;
                OnPropertyChanged(nameof(Codigo_Proveedor_Ant));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoDireccion;
        public string Direccion
        {
            get => campoDireccion;
            set
            {
                if (string.Equals(campoDireccion, value, StringComparison.Ordinal)) return;
                campoDireccion = value;
                OnPropertyChanged(nameof(Direccion));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoCodigoPostal;
        public string CodigoPostal
        {
            get => campoCodigoPostal;
            set
            {
                if (string.Equals(campoCodigoPostal, value, StringComparison.Ordinal)) return;
                campoCodigoPostal = value;
                // DireccionCompleta starts with the postal code, so its listeners must reread it
                // when the code changes.
                OnPropertyChanged(nameof(DireccionCompleta));
                OnPropertyChanged(nameof(CodigoPostal));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoCodigoMunicipio;
        public string CodigoMunicipio
        {
            get => campoCodigoMunicipio;
            set
            {
                if (string.Equals(campoCodigoMunicipio, value, StringComparison.Ordinal)) return;
                campoCodigoMunicipio = value;
                // Poblacion, PoblacionProvincia, DireccionCompleta and Provincia are all derived
                // from this code through the municipios lookups, so each gets a notification.
                // Changing the code does not touch CodigoMunicipioNavigation, which keeps whatever
                // object it held.
                OnPropertyChanged(nameof(Poblacion));
                OnPropertyChanged(nameof(PoblacionProvincia));
                OnPropertyChanged(nameof(DireccionCompleta));
                OnPropertyChanged(nameof(Provincia));
                OnPropertyChanged(nameof(CodigoMunicipio));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int? campoIdTipo;
        public int? idTipo
        {
            get => campoIdTipo;
            set
            {
                if (Nullable.Equals(campoIdTipo, value)) return;
                campoIdTipo = value;
                OnPropertyChanged(nameof(idTipo));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int campoTipoImpresionAlbaranEntrega;
        public int TipoImpresionAlbaranEntrega
        {
            get => campoTipoImpresionAlbaranEntrega;
            set
            {
                if (campoTipoImpresionAlbaranEntrega == value) return;
                campoTipoImpresionAlbaranEntrega = value;
                OnPropertyChanged(nameof(TipoImpresionAlbaranEntrega));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string campoEmail2;
        public string Email2
        {
            get => campoEmail2;
            set
            {
                if (string.Equals(campoEmail2, value, StringComparison.Ordinal)) return;
                campoEmail2 = value;
                OnPropertyChanged(nameof(Email2));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int campoIdEmpresa;
        public int idEmpresa
        {
            get => campoIdEmpresa;
            set
            {
                if (campoIdEmpresa == value) return;
                campoIdEmpresa = value;
                OnPropertyChanged(nameof(idEmpresa));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int? campoIdPais;
        public int? idPais
        {
            get => campoIdPais;
            set
            {
                if (Nullable.Equals(campoIdPais, value)) return;
                campoIdPais = value;
                OnPropertyChanged(nameof(idPais));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int campoTipoDocumentoIdentidad;
        public int TipoDocumentoIdentidad
        {
            get => campoTipoDocumentoIdentidad;
            set
            {
                if (campoTipoDocumentoIdentidad == value) return;
                campoTipoDocumentoIdentidad = value;
                OnPropertyChanged(nameof(TipoDocumentoIdentidad));
            }
        }

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private municipios campoCodigoMunicipioNavigation;
        /// <summary>
        /// A reference to the related municipios object, kept apart from the CodigoMunicipio string
        /// that the computed address properties read.
        /// </summary>
        public virtual municipios CodigoMunicipioNavigation
        {
            get => campoCodigoMunicipioNavigation;
            set
            {
                // The static object.Equals returns true for the same reference or two nulls.
                // Otherwise it defers to the type's own Equals, so how two distinct instances
                // compare depends on municipios.
                if (Equals(campoCodigoMunicipioNavigation, value)) return;
                campoCodigoMunicipioNavigation = value;
                OnPropertyChanged(nameof(CodigoMunicipioNavigation));
            }
        }

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<albaranes> campoAlbaranes = new List<albaranes>();
        public virtual ICollection<albaranes> albaranes { 
            get => campoAlbaranes;
            set
            {
                // Only replacing the whole collection notifies, and a different instance with the
                // same items still counts as a change. Adding or removing items in the existing
                // collection raises no event from this class.
                if (Equals(campoAlbaranes, value)) return;
                campoAlbaranes = value;
                OnPropertyChanged(nameof(albaranes));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<articulos> campoArticulos = new List<articulos>();
        public virtual ICollection<articulos> articulos
        {
            get => campoArticulos;
            set
            { 
                if (Equals(campoArticulos, value)) return;
                campoArticulos = value;
                OnPropertyChanged(nameof(articulos));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<correos> campoCorreos = new List<correos>();
        public virtual ICollection<correos> correos
        {
            get => campoCorreos;
            set
            {
                if (Equals(campoCorreos, value)) return;
                campoCorreos = value;
                OnPropertyChanged(nameof(correos));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<eventos> campoEventos = new List<eventos>();
        public virtual ICollection<eventos> eventos
        {
            get => campoEventos;
            set
            {
                if (Equals(campoEventos, value)) return;
                campoEventos = value;
                OnPropertyChanged(nameof(eventos));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<expedientesentidades> campoExpedientesEntidades = new List<expedientesentidades>();

        /// <summary>
        /// Advertencias is computed from this collection, so replacing the collection also notifies
        /// Advertencias before the property itself. Changes made inside the existing collection do
        /// not.
        /// </summary>
        public virtual ICollection<expedientesentidades> expedientesentidades {
            get => campoExpedientesEntidades;
            set
            {
                if (Equals(campoExpedientesEntidades, value)) return;
                campoExpedientesEntidades = value;
                OnPropertyChanged(nameof(Advertencias));
                OnPropertyChanged(nameof(expedientesentidades));
            }
        }

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<facturas> campoFacturas = new List<facturas>();
        public virtual ICollection<facturas> facturas
        {
            get => campoFacturas;
            set
            {
                if (Equals(campoFacturas, value)) return;
                campoFacturas = value;
                OnPropertyChanged(nameof(facturas));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<facturasrecibidas> campoFacturasRecibidas = new List<facturasrecibidas>();
        public virtual ICollection<facturasrecibidas> facturasrecibidas
        {
            get => campoFacturasRecibidas;
            set
            {
                if (Equals(campoFacturasRecibidas, value)) return;
                campoFacturasRecibidas = value;
                OnPropertyChanged(nameof(facturasrecibidas));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private empresas campoIdEmpresaNavigation = null;
        public virtual empresas idEmpresaNavigation { 
            get => campoIdEmpresaNavigation;
            set
            {
                if (Equals(campoIdEmpresaNavigation, value)) return;
                campoIdEmpresaNavigation = value;
                OnPropertyChanged(nameof(idEmpresaNavigation));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private enumeraciones campoIdPaisNavigation; 
        /// <summary>
        /// The country link uses the enumeraciones type, the same type as the payment-type link
        /// below. The two navigations are told apart only by their property names.
        /// </summary>
        public virtual enumeraciones idPaisNavigation { 
            get => campoIdPaisNavigation;
            set
            {
                if (Equals(campoIdPaisNavigation, value)) return;
                campoIdPaisNavigation = value;
                OnPropertyChanged(nameof(idPaisNavigation));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private enumeraciones campoIdTipoPagoNavigation;
        public virtual enumeraciones idTipoPagoNavigation { 
            get => campoIdTipoPagoNavigation;
            set
            {
                if (Equals(campoIdTipoPagoNavigation, value)) return;
                campoIdTipoPagoNavigation = value;
                OnPropertyChanged(nameof(idTipoPagoNavigation));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private usuarios campoIdUsuarioCreadorNavigation; 
        /// <summary>
        /// The creator and modifier links both point to usuarios records and pair with the nullable
        /// idUsuarioCreador and idUsuarioModificador fields above.
        /// </summary>
        public virtual usuarios idUsuarioCreadorNavigation { 
            get => campoIdUsuarioCreadorNavigation;
            set
            {
                if (Equals(campoIdUsuarioCreadorNavigation, value)) return;
                campoIdUsuarioCreadorNavigation = value;
                OnPropertyChanged(nameof(idUsuarioCreadorNavigation));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private usuarios campoIdUsuarioModificadorNavigation;

        public virtual usuarios idUsuarioModificadorNavigation {
            get => campoIdUsuarioModificadorNavigation;
            set
            {
                if (Equals(campoIdUsuarioModificadorNavigation, value)) return;
                campoIdUsuarioModificadorNavigation = value;
                OnPropertyChanged(nameof(idUsuarioModificadorNavigation));
            }
        }
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ICollection<presupuestos> campoPresupuestos = new List<presupuestos>();
        public virtual ICollection<presupuestos> presupuestos {
            get => campoPresupuestos;
            set
            {
                if (Equals(campoPresupuestos, value)) return;
                campoPresupuestos = value;
                OnPropertyChanged(nameof(presupuestos));
            }
        }

        /// <summary>
        /// Concatenation turns null into an empty string. "X" with "123" gives "X (NIF: 123)", and
        /// a null RazonSocial gives " (NIF: 123)". The setters of both source fields notify this
        /// name.
        /// </summary>
        [NotMapped] public virtual string RazonSocialNIF => this.RazonSocial + " (NIF: " + this.DocumentoIdentidad + ")";

        [NotMapped]
        public virtual string Poblacion
        {
            // Nothing is cached: each read calls the static municipios.ObtienePoblacion with the
            // current CodigoMunicipio, so the result follows whatever that lookup returns at the
            // time.
            get { return municipios.ObtienePoblacion(CodigoMunicipio); }
        }

        [NotMapped]
        public virtual string Provincia
        {
            // Computed on each read through municipios.ObtieneProvincia, in the same way as
            // Poblacion.
            get { return municipios.ObtieneProvincia(CodigoMunicipio); }
        }

        /// <summary>
        /// Devuelve la población y provincia del cliente en un sólo campo. Si coinciden devuelve sólo la población, en otro caso: Poblacion (Provincia)
        /// </summary>
        [NotMapped]
        public virtual string PoblacionProvincia
        {
            get
            {
                try
                {
                    // Nulls become "" only for the comparison. Town "A" with province "A" gives
                    // "A", town "A" with province "B" gives "A (B)", and two nulls return the null
                    // Poblacion. Any exception thrown by either lookup gives the placeholder text
                    // instead.
                    if ((this.Poblacion ?? "") == (this.Provincia ?? "")) { return this.Poblacion; }
                    else { return this.Poblacion + " (" + this.Provincia + ")"; }
                }
                catch (Exception) { return "** DESCONOCIDO **"; }
            }
        }

        /// <summary>
        /// Devuelve el código postal, la población y la provincia del cliente
        /// </summary>
        [NotMapped]
        public virtual string DireccionCompleta
        {
            get {
                try
                {
                    // Postal code "28001" with PoblacionProvincia "A (B)" gives "28001 A (B)". A
                    // null postal code leaves a leading space, and any exception returns the same
                    // placeholder used above.
                    return this.CodigoPostal + " " + this.PoblacionProvincia;
                }
                catch (Exception) { return "** DESCONOCIDO **"; }
            }
        }

        /// <summary>
        /// Devuelve la lista de clientes que en la actualidad no tienen fecha de baja
        /// </summary>
        /// <param name="bd">objeto de base de datos en el que zapatear</param>
        public static List<entidades> ObtieneClientesActuales(tscFactu bd) => bd.entidades.Where(x => x.EsCliente && x.FechaBaja == null).ToList();

        /// <summary>
        /// Declared nullable because the event has no subscribers until someone attaches one.
        /// </summary>
        public event PropertyChangedEventHandler? PropertyChanged;

        /// <summary>
        /// CallerMemberName would fill in the calling member's name when no name is passed, but
        /// every call in this class passes one explicitly. The null-conditional invoke does nothing
        /// while no handler is attached.
        /// </summary>
        protected void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string? name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        /// <summary>
        /// Refresca los valores atenecientes a campos de sólo lectura calculados a partir del código postal y código de municipio
        /// </summary>
        public void RefrescaCamposSoloLectura()
        {
            // The names are passed as string literals rather than nameof, so renaming a property
            // will not update them. This method does not notify PoblacionProvincia or
            // DireccionCompleta, which are derived from the same code.
            OnPropertyChanged("Provincia");
            OnPropertyChanged("Poblacion");
            OnPropertyChanged("PendientePago");
        }

        public string Advertencias
        { 
            get
            {
                // The local variable shares the property's name and shadows it inside this getter.
                // The result is rebuilt from scratch on every read.
                string Advertencias = "";

                // Filters the related records in memory, keeping whatever the collection currently
                // holds with EsAdvertencia set. ToList takes a snapshot before the loop, and each
                // description is appended after " -- ", with a null description adding nothing.
                foreach (expedientesentidades item in expedientesentidades.Where(x => x.EsAdvertencia).ToList()) { Advertencias += " -- " + item.Descripcion; }

                // Drops the first four characters, the length of the leading " -- ", so separators
                // only fall between items. " -- A -- B" becomes "A -- B", and with no warnings the
                // empty string is returned unchanged.
                if (!string.IsNullOrEmpty(Advertencias)) { Advertencias = Advertencias[4..]; }

                return Advertencias;
            } 
        }

    }

}
