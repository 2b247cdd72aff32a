/*
 * Maps one row of the enumeraciones table, a generic lookup value that belongs to a group and
 * carries spare text, number and date slots. Each setter ignores a value equal to the current one;
 * otherwise it stores the value and raises OnPropertyChanged for the property and for any computed
 * property that reads it. The navigation members link this row to the tables that point at it and
 * to its group. The static members load fixed lookups (countries, Verifactu types, the company
 * CIF, Spain's id and the VF.SI- rows) from a fresh tscFactu context on first access. They then
 * keep them for the life of the process.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using renveVik.Extensiones;

namespace bdFactu.db
{
    /// <summary>
    /// Definción de entidad enumeraciones, del sistema FACTURAST
    /// </summary>
    public partial class enumeraciones : INotifyPropertyChanged
    {
        #region Campos _privados* protected* 
        /// <summary>
        /// Backing fields for the properties below; each property getter returns its field directly
        /// and each setter writes it.
        /// </summary>
        int campoIdEnumeracion;
        int campoIdGrupoEnumeracion;
        string campoCodigo;
        string campoDescripcion = null;
        string campoValorAlfabetico1;
        string campoValorAlfabetico2;
        double? campoValorNumerico1;
        double? campoValorNumerico2;
        int? campoOrden;
        bool campoOculto;
        string campoValorAlfabetico3;
        string campoValorAlfabetico4;
        string campoValorAlfabeticoLargo;
        double? campoValorNumerico3;
        double? campoValorNumerico4;
        DateTime? campoFechaBaja;
        DateTime? campoFecha1;
        DateTime? campoFecha2;
        DateTime? campoFecha3;
        /// <summary>
        /// Collection navigations start as empty lists, so a new instance can be added to or
        /// counted before anything is loaded into it.
        /// </summary>
        ICollection<detallesfacturas> campoDetallesfacturas = new List<detallesfacturas>();
        ICollection<detallesfacturasrecibidas> campoDetallesfacturasrecibidas = new List<detallesfacturasrecibidas>();
        ICollection<documentospresupuestos> campoDocumentospresupuestos = new List<documentospresupuestos>();
        ICollection<entidades> campoEntidadesidPaisNavigation = new List<entidades>();
        ICollection<entidades> campoEntidadesidTipoPagoNavigation = new List<entidades>();
        ICollection<facturas> campoFacturas = new List<facturas>();
        ICollection<facturasrecibidas> campoFacturasrecibidas = new List<facturasrecibidas>();
        ICollection<ficheros> campoFicheros = new List<ficheros>();
        /// <summary>
        /// The group reference stays null until it is assigned or loaded; idGrupoEnumeracion holds
        /// its key.
        /// </summary>
        gruposenumeraciones campoIdGrupoEnumeracionNavigation = null;
        ICollection<plantillas> campoPlantillas = new List<plantillas>();
        ICollection<procesos> campoProcesosidSubtipoNavigation = new List<procesos>();
        ICollection<procesos> campoProcesosidTipoNavigation = new List<procesos>();
        ICollection<usuarios> campoUsuarios = new List<usuarios>();

        #endregion Campos _privados* protected* 

        #region Propiedades
        /// <summary>
        /// Campo idEnumeracion, clave principal
        /// </summary>
        public int idEnumeracion
        {
            // OnModelCreating makes the first public instance property declared in the type the
            // primary key, so idEnumeracion must stay ahead of every other property, the NotMapped
            // ID included.
            get => campoIdEnumeracion;
            set
            {
                // The equality guard keeps a repeated assignment, such as one made while entities
                // are materialized, from raising change events.
                if (campoIdEnumeracion == value) return;
                campoIdEnumeracion = value;
                // Listeners bound to idPaisEspaña through this instance are told to re-read it,
                // but the static cached value behind it is not reset here.
                OnPropertyChanged(nameof(idPaisEspaña));
                OnPropertyChanged(nameof(idEnumeracion));
            }
        }

        /// <summary>
        /// idEnumeracion under the name lanveDex reads.
        /// </summary>
        [NotMapped]
        public int ID => idEnumeracion;

        /// <summary>
        /// Campo idGrupoEnumeracion, obligatori(a)o
        /// </summary>
        public int idGrupoEnumeracion
        {
            // OnModelCreating strips "Navigation" from idGrupoEnumeracionNavigation and uses this
            // property as that relationship's foreign key, so the two names must stay paired.
            get => campoIdGrupoEnumeracion;
            set
            {
                if (campoIdGrupoEnumeracion == value) return;
                campoIdGrupoEnumeracion = value;
                OnPropertyChanged(nameof(idGrupoEnumeracion));
            }
        }

        /// <summary>
        /// Campo Codigo, obligatori(a)o
        /// </summary>
        public string Codigo
        {
            get => campoCodigo;
            set
            {
                // Ordinal comparison is case-sensitive: changing "pais.es" to "PAIS.ES" counts as
                // a change and raises the event. LongitudCampo caps columns whose names start with
                // Codigo at 50 characters.
                if (string.Equals(campoCodigo, value, StringComparison.Ordinal)) return;
                campoCodigo = value;
                OnPropertyChanged(nameof(Codigo));
            }
        }

        /// <summary>
        /// Campo Descripcion, obligatori(a)o
        /// </summary>
        public string Descripcion
        {
            get => campoDescripcion;
            set
            {
                // Descripcion matches no named rule in LongitudCampo, so it falls to the default
                // length of 200.
                if (string.Equals(campoDescripcion, value, StringComparison.Ordinal)) return;
                campoDescripcion = value;
                // DescripcionMayusculas is derived from this field, so it is announced as well,
                // before Descripcion itself.
                OnPropertyChanged(nameof(DescripcionMayusculas));
                OnPropertyChanged(nameof(Descripcion));
            }
        }

        /// <summary>
        /// Campo ValorAlfabetico1
        /// </summary>
        public string ValorAlfabetico1
        {
            get => campoValorAlfabetico1;
            set
            {
                // Names starting with ValorAlfabetico get a 50-character column, so this slot and
                // slots 2 to 4 share that limit.
                if (string.Equals(campoValorAlfabetico1, value, StringComparison.Ordinal)) return;
                campoValorAlfabetico1 = value;
                OnPropertyChanged(nameof(ValorAlfabetico1));
            }
        }

        /// <summary>
        /// Campo ValorAlfabetico2
        /// </summary>
        public string ValorAlfabetico2
        {
            get => campoValorAlfabetico2;
            set
            {
                if (string.Equals(campoValorAlfabetico2, value, StringComparison.Ordinal)) return;
                campoValorAlfabetico2 = value;
                OnPropertyChanged(nameof(ValorAlfabetico2));
            }
        }

        /// <summary>
        /// Campo ValorNumerico1, define a ValorEntero1
        /// </summary>
        public double? ValorNumerico1
        {
            get => campoValorNumerico1;
            set
            {
                // The lifted comparison treats null and null as equal, so setting null twice
                // raises nothing. A real change also announces ValorEntero1, which rounds this
                // value.
                if (campoValorNumerico1 == value) return;
                campoValorNumerico1 = value;
                OnPropertyChanged(nameof(ValorEntero1));
                OnPropertyChanged(nameof(ValorNumerico1));
            }
        }

        /// <summary>
        /// Campo ValorNumerico2
        /// </summary>
        public double? ValorNumerico2
        {
            get => campoValorNumerico2;
            set
            {
                if (campoValorNumerico2 == value) return;
                campoValorNumerico2 = value;
                OnPropertyChanged(nameof(ValorNumerico2));
            }
        }

        /// <summary>
        /// Campo Orden
        /// </summary>
        public int? Orden
        {
            get => campoOrden;
            set
            {
                if (campoOrden == value) return;
                campoOrden = value;
                OnPropertyChanged(nameof(Orden));
            }
        }

        /// <summary>
        /// Campo Oculto, obligatori(a)o
        /// </summary>
        public bool Oculto
        {
            get => campoOculto;
            set
            {
                if (campoOculto == value) return;
                campoOculto = value;
                OnPropertyChanged(nameof(Oculto));
            }
        }

        /// <summary>
        /// Campo ValorAlfabetico3
        /// </summary>
        public string ValorAlfabetico3
        {
            get => campoValorAlfabetico3;
            set
            {
                if (string.Equals(campoValorAlfabetico3, value, StringComparison.Ordinal)) return;
                campoValorAlfabetico3 = value;
                OnPropertyChanged(nameof(ValorAlfabetico3));
            }
        }

        /// <summary>
        /// Campo ValorAlfabetico4
        /// </summary>
        public string ValorAlfabetico4
        {
            get => campoValorAlfabetico4;
            set
            {
                if (string.Equals(campoValorAlfabetico4, value, StringComparison.Ordinal)) return;
                campoValorAlfabetico4 = value;
                OnPropertyChanged(nameof(ValorAlfabetico4));
            }
        }

        /// <summary>
        /// Campo ValorAlfabeticoLargo
        /// </summary>
        public string ValorAlfabeticoLargo
        {
            get => campoValorAlfabeticoLargo;
            set
            {
                // LongitudCampo checks the unbounded names first, so ValorAlfabeticoLargo gets an
                // unbounded text column rather than the 50 characters given to the other
                // ValorAlfabetico names.
                if (string.Equals(campoValorAlfabeticoLargo, value, StringComparison.Ordinal)) return;
                campoValorAlfabeticoLargo = value;
                OnPropertyChanged(nameof(ValorAlfabeticoLargo));
            }
        }

        /// <summary>
        /// Campo ValorNumerico3
        /// </summary>
        public double? ValorNumerico3
        {
            get => campoValorNumerico3;
            set
            {
                if (campoValorNumerico3 == value) return;
                campoValorNumerico3 = value;
                OnPropertyChanged(nameof(ValorNumerico3));
            }
        }

        /// <summary>
        /// Campo ValorNumerico4
        /// </summary>
        public double? ValorNumerico4
        {
            get => campoValorNumerico4;
            set
            {
                if (campoValorNumerico4 == value) return;
                campoValorNumerico4 = value;
                OnPropertyChanged(nameof(ValorNumerico4));
            }
        }

        /// <summary>
        /// Campo FechaBaja
        /// </summary>
        public DateTime? FechaBaja
        {
            get => campoFechaBaja;
            set
            {
                if (campoFechaBaja == value) return;
                campoFechaBaja = value;
                OnPropertyChanged(nameof(FechaBaja));
            }
        }

        /// <summary>
        /// Campo Fecha1
        /// </summary>
        public DateTime? Fecha1
        {
            get => campoFecha1;
            set
            {
                if (campoFecha1 == value) return;
                campoFecha1 = value;
                OnPropertyChanged(nameof(Fecha1));
            }
        }

        /// <summary>
        /// Campo Fecha2
        /// </summary>
        public DateTime? Fecha2
        {
            get => campoFecha2;
            set
            {
                if (campoFecha2 == value) return;
                campoFecha2 = value;
                OnPropertyChanged(nameof(Fecha2));
            }
        }

        /// <summary>
        /// Campo Fecha3
        /// </summary>
        public DateTime? Fecha3
        {
            get => campoFecha3;
            set
            {
                if (campoFecha3 == value) return;
                campoFecha3 = value;
                OnPropertyChanged(nameof(Fecha3));
            }
        }

        #endregion Propiedades

        #region Propiedades de navegación
        
        public virtual ICollection<detallesfacturas> detallesfacturas
        {
            // OnModelCreating finds each navigation's backing field by taking the first field the
            // getter loads, so this getter must keep reading campoDetallesfacturas directly.
            get => campoDetallesfacturas;
            set
            {
                // The static object.Equals comparison uses reference equality for List, so
                // assigning a different list with the same items still counts as a change.
                if (Equals(campoDetallesfacturas, value)) return;
                campoDetallesfacturas = value;
                OnPropertyChanged(nameof(detallesfacturas));
            }
        }
         
        public virtual ICollection<detallesfacturasrecibidas> detallesfacturasrecibidas
        {
            get => campoDetallesfacturasrecibidas;
            set
            {
                if (Equals(campoDetallesfacturasrecibidas, value)) return;
                campoDetallesfacturasrecibidas = value;
                OnPropertyChanged(nameof(detallesfacturasrecibidas));
            }
        }
         
        public virtual ICollection<documentospresupuestos> documentospresupuestos
        {
            get => campoDocumentospresupuestos;
            set
            {
                if (Equals(campoDocumentospresupuestos, value)) return;
                campoDocumentospresupuestos = value;
                OnPropertyChanged(nameof(documentospresupuestos));
            }
        }
         
        /// <summary>
        /// The name follows the pattern table name + key + "Navigation" (entidades + idPais +
        /// Navigation). OnModelCreating looks for that pattern when pairing the entidades side with
        /// its inverse, so renaming breaks the pairing.
        /// </summary>
        public virtual ICollection<entidades> entidadesidPaisNavigation
        {
            get => campoEntidadesidPaisNavigation;
            set
            {
                if (Equals(campoEntidadesidPaisNavigation, value)) return;
                campoEntidadesidPaisNavigation = value;
                OnPropertyChanged(nameof(entidadesidPaisNavigation));
            }
        }
         
        /// <summary>
        /// Same pattern as above with the key idTipoPago, which keeps this inverse apart from
        /// entidadesidPaisNavigation although both hold entidades.
        /// </summary>
        public virtual ICollection<entidades> entidadesidTipoPagoNavigation
        {
            get => campoEntidadesidTipoPagoNavigation;
            set
            {
                if (Equals(campoEntidadesidTipoPagoNavigation, value)) return;
                campoEntidadesidTipoPagoNavigation = value;
                OnPropertyChanged(nameof(entidadesidTipoPagoNavigation));
            }
        }
         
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
         
        public virtual ICollection<facturasrecibidas> facturasrecibidas
        {
            get => campoFacturasrecibidas;
            set
            {
                if (Equals(campoFacturasrecibidas, value)) return;
                campoFacturasrecibidas = value;
                OnPropertyChanged(nameof(facturasrecibidas));
            }
        }
         
        public virtual ICollection<ficheros> ficheros
        {
            get => campoFicheros;
            set
            {
                if (Equals(campoFicheros, value)) return;
                campoFicheros = value;
                OnPropertyChanged(nameof(ficheros));
            }
        }
         
        /// <summary>
        /// Reference navigation to the owning group; its foreign key is idGrupoEnumeracion. The
        /// members are virtual so the lazy-loading proxies enabled by CargaDiferida can override
        /// them.
        /// </summary>
        public virtual gruposenumeraciones idGrupoEnumeracionNavigation
        {
            get => campoIdGrupoEnumeracionNavigation;
            set
            {
                if (Equals(campoIdGrupoEnumeracionNavigation, value)) return;
                campoIdGrupoEnumeracionNavigation = value;
                OnPropertyChanged(nameof(idGrupoEnumeracionNavigation));
            }
        }
         
        public virtual ICollection<plantillas> plantillas
        {
            get => campoPlantillas;
            set
            {
                if (Equals(campoPlantillas, value)) return;
                campoPlantillas = value;
                OnPropertyChanged(nameof(plantillas));
            }
        }
         
        /// <summary>
        /// Two collections of procesos are told apart only by their names, which embed the keys
        /// idSubtipo and idTipo.
        /// </summary>
        public virtual ICollection<procesos> procesosidSubtipoNavigation
        {
            get => campoProcesosidSubtipoNavigation;
            set
            {
                if (Equals(campoProcesosidSubtipoNavigation, value)) return;
                campoProcesosidSubtipoNavigation = value;
                OnPropertyChanged(nameof(procesosidSubtipoNavigation));
            }
        }
         
        public virtual ICollection<procesos> procesosidTipoNavigation
        {
            get => campoProcesosidTipoNavigation;
            set
            {
                if (Equals(campoProcesosidTipoNavigation, value)) return;
                campoProcesosidTipoNavigation = value;
                OnPropertyChanged(nameof(procesosidTipoNavigation));
            }
        }
         
        public virtual ICollection<usuarios> usuarios
        {
            get => campoUsuarios;
            set
            {
                if (Equals(campoUsuarios, value)) return;
                campoUsuarios = value;
                OnPropertyChanged(nameof(usuarios));
            }
        }

        #endregion Propiedades de navegación

        #region Métodos de clase

        /// <summary>
        /// Static caches are shared by all instances and every context in the process; once filled
        /// they are not reloaded, so rows added later do not appear until restart.
        /// </summary>
        static List<enumeraciones> _ListaPaises = null;
        /// <summary>
        /// Esta propiedad nterna contiene la lista de elementos cargados y ya ordenados en la base de datos.
        /// Ordenados por descripción. Si el programador necesita otro tipo de orden deberá realizarlo manualmente
        /// </summary>
        public static List <enumeraciones> ListaPaises {
            get {
                // The check-then-load is not locked, so two threads hitting an empty cache may
                // each query and assign the list; the last assignment wins.
                if (_ListaPaises == null) {
                    tscFactu db = tscFactu.NuevoContexto();
                    // The filter on the group's Grupo goes through the navigation, which EF
                    // translates into a join with gruposenumeraciones. Rows are sorted by
                    // Descripcion in the query.
                    _ListaPaises = db.enumeraciones.Where(x => x.idGrupoEnumeracionNavigation.Grupo == "PAIS").OrderBy(x => x.Descripcion).ToList();
                }
                return _ListaPaises;
            }
        }
        public static List<string> ListadoPaises {
            get {
                // Projects each country's ValorAlfabeticoLargo, applies RemoveDiacritics and
                // upper-cases it, in the same order as ListaPaises. A new list is built on every
                // access.
                return ListaPaises.Select(x => x.ValorAlfabeticoLargo).ToList().Select(x => x.RemoveDiacritics().ToUpper()).ToList();
            }
        }

        static List<enumeraciones> _ListaTiposVerifactu = null;
        /// <summary>
        /// Esta propiedad nterna contiene la lista de elementos cargados y ya ordenados en la base de datos.
        /// Ordenados por descripción. Si el programador necesita otro tipo de orden deberá realizarlo manualmente
        /// </summary>
        public static List <enumeraciones> ListaTiposVerifactu {
            get {
                if (_ListaTiposVerifactu == null) {
                    tscFactu db = tscFactu.NuevoContexto();
                    // Same loading scheme as ListaPaises, for the enumeraciones whose group is
                    // "TFVF".
                    _ListaTiposVerifactu = db.enumeraciones.Where(x => x.idGrupoEnumeracionNavigation.Grupo == "TFVF").OrderBy(x => x.Descripcion).ToList();
                }
                return _ListaTiposVerifactu;
            }
        }

        /// <summary>
        /// Válida sólo si el contenido de ValorNumérico es Integer
        /// </summary>
        [NotMapped]
        public int? ValorEntero1 {
            // Math.Round defaults to rounding halves to even: 2.5 gives 2, 3.5 gives 4, and 2.4
            // gives 2. Null stays null.
            get => ValorNumerico1.HasValue ? (int)Math.Round(ValorNumerico1.Value) : null;
            set {
                // Compares against the rounded value, so with ValorNumerico1 = 2.4, setting 2 does
                // nothing and 2.4 is kept. Setting 3 stores 3.0 through ValorNumerico1, whose
                // setter already announces ValorEntero1, so that event is raised twice.
                if (ValorEntero1 == value) return;
                ValorNumerico1 = value.HasValue ? (double)value.Value : null;
                OnPropertyChanged(nameof(ValorEntero1));
            }
        }

        static string _CIFEmpresa = "";
        public static string CIFEmpresa {
            get {
                // The empty string marks "not loaded yet"; if the stored CIF is null or empty,
                // every access queries the database again.
                if (string.IsNullOrEmpty(_CIFEmpresa)) {
                    var bd = tscFactu.NuevoContexto();
                    // First throws InvalidOperationException when the empresas table has no rows;
                    // with several rows, the row the database returns first is used.
                    _CIFEmpresa = bd.empresas.First().CIF;
                }
                return _CIFEmpresa;
            }
        }

        static int? _idEspaña;
        public static int idPaisEspaña {
            get {
                if (!_idEspaña.HasValue) {
                    // Depends on ListaPaises being loaded; First throws if no country has the
                    // Codigo "PAIS.ES". The id is kept even if ListaPaises were replaced.
                    _idEspaña = ListaPaises.First(x => x.Codigo == "PAIS.ES").idEnumeracion;
                }
                return _idEspaña.Value;
            }
        }

        [NotMapped]
        public string DescripcionMayusculas {
            get {
                // Descripcion must be set: a new instance starts with it null, and ToUpper on null
                // throws NullReferenceException. The conversion uses the current culture.
                return Descripcion.ToUpper();
            }
        }

        static List<enumeraciones> _LConfsi = null;

        // Clase específica para Verifactu
        public static List<enumeraciones> LConfsi {
            get {
                if (_LConfsi == null) {
                    tscFactu db = tscFactu.NuevoContexto();
                    // StartsWith is translated into a prefix match in SQL, so the rows are chosen
                    // by code, not by group, and the most recent Fecha1 comes first.
                    _LConfsi = db.enumeraciones.Where(x => x.Codigo.StartsWith("VF.SI-")).OrderByDescending(x=>x.Fecha1).ToList();
                }
                return _LConfsi;
            }
        }

        #endregion Métodos de clase
    }
}
