/*
 * Describes a delivery note as a mapped entity: plain properties hold its columns and keys, and
 * virtual properties reach related rows through them. The attribute makes PropertyChanged.Fody add
 * INotifyPropertyChanged and raise a change from each property setter.
 */
using System;
using System.Collections.Generic;
using PropertyChanged;

namespace bdFactu.db
{
    /// <summary>
    /// Delivery note: the columns that v_albaranesextendidos extends and the keys that almacenes,
    /// municipios, entidades, presupuestos, usuarios and detallesalbaranes navigate by.
    /// </summary>
    [AddINotifyPropertyChangedInterface]
    public class albaranes
    {
        public int idAlbaran { get; set; }
        /// <summary>
        /// Fecha is a DateOnly with no time part, while FechaCarga and FechaDescarga are nullable
        /// DateTime values that carry a time.
        /// </summary>
        public DateOnly Fecha { get; set; }
        public int? idPresupuesto { get; set; }
        public int? idValeTransporte { get; set; }
        public int Tipo { get; set; }
        public DateTime? FechaCarga { get; set; }
        public string LugarCarga { get; set; }
        public string Cargadores { get; set; }
        public DateTime? FechaDescarga { get; set; }
        public string LugarDescarga { get; set; }
        public string Descargadores { get; set; }
        public double Peso { get; set; }
        public double Volumen { get; set; }
        public double PorcentajeTransporte { get; set; }
        public double CostoEstimadoTransporte { get; set; }
        /// <summary>
        /// idUsuario is a non-null int, so every delivery note must have a user, unlike the
        /// nullable keys around it.
        /// </summary>
        public int idUsuario { get; set; }
        public int? idAlmacenOrigen { get; set; }
        public string CodigoPostalCarga { get; set; }
        public string CodigoMunicipioCarga { get; set; }
        public string CodigoPostalDescarga { get; set; }
        public string CodigoMunicipioDescarga { get; set; }
        public string Telefono1Carga { get; set; }
        public string Telefono2Carga { get; set; }
        public string EmailCarga { get; set; }
        public string Telefono1Descarga { get; set; }
        public string Telefono2Descarga { get; set; }
        public string EmailDescarga { get; set; }
        public int? idAlmacenDestino { get; set; }
        public int? idEntidad { get; set; }
        public int? idEvento { get; set; }

        /// <summary>
        /// By name, the two almacenes navigations go with idAlmacenOrigen and idAlmacenDestino.
        /// idValeTransporte and idEvento have no navigation in this class.
        /// </summary>
        public virtual almacenes idAlmacenOrigenNavigation { get; set; }
        public virtual almacenes idAlmacenDestinoNavigation { get; set; }
        /// <summary>
        /// By name, these municipios navigations go with the string codes CodigoMunicipioCarga and
        /// CodigoMunicipioDescarga, not with int keys.
        /// </summary>
        public virtual municipios CodigoMunicipioCargaNavigation { get; set; }
        public virtual municipios CodigoMunicipioDescargaNavigation { get; set; }
        public virtual entidades idEntidadNavigation { get; set; }
        public virtual presupuestos idPresupuestoNavigation { get; set; }
        public virtual usuarios idUsuarioNavigation { get; set; }
        /// <summary>
        /// Starts as an empty list, so lines can be added to a new note before it is saved.
        /// </summary>
        public virtual ICollection<detallesalbaranes> detallesalbaranes { get; set; } = new List<detallesalbaranes>();
    }
}
