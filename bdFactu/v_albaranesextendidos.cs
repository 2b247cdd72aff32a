/*
 * A flat record of one albaran that pulls together its load and unload details, transport figures,
 * warehouses, event contact data, entity identification and user fields. It holds only public
 * auto-properties and has no logic or methods of its own.
 */
using Microsoft.EntityFrameworkCore;
using System;
using MySqlConnector;
using System.Resources;
using rennoNo8;
using static rennoNo8.UtiBD8;
using PropertyChanged;
using System.Runtime.CompilerServices;
using System.ComponentModel.Design.Serialization;


namespace bdFactu.db
{
    /// <summary>
    /// The PropertyChanged attribute has Fody weave INotifyPropertyChanged into the class at build
    /// time, so each setter raises PropertyChanged when its value changes, without hand-written
    /// event code.
    /// </summary>
    [AddINotifyPropertyChangedInterface]
    public class v_albaranesextendidos
    {
        public int idAlbaran { get; set; }

        /// <summary>
        /// Fecha is a date only, while FechaCarga and FechaDescarga below are nullable DateTime
        /// values that can also carry a time of day.
        /// </summary>
        public DateOnly Fecha { get; set; }

        /// <summary>
        /// The int? references may be null, unlike idAlbaran, Tipo and idUsuario, which are plain
        /// ints and default to 0.
        /// </summary>
        public int? idPresupuesto { get; set; }

        public int? idValeTransporte { get; set; }

        public int Tipo { get; set; }

        public DateTime? FechaCarga { get; set; }

        public string? LugarCarga { get; set; }

        public string? Cargadores { get; set; }

        public DateTime? FechaDescarga { get; set; }

        public string? LugarDescarga { get; set; }

        public string? Descargadores { get; set; }

        /// <summary>
        /// Peso, Volumen and the transport figures are non-nullable doubles, so an unset value
        /// reads as 0 rather than null.
        /// </summary>
        public double Peso { get; set; }

        public double Volumen { get; set; }

        public double PorcentajeTransporte { get; set; }

        public double CostoEstimadoTransporte { get; set; }

        public int idUsuario { get; set; }

        public int? idAlmacenOrigen { get; set; }

        public string? CodigoPostalCarga { get; set; }

        public string? CodigoMunicipioCarga { get; set; }

        public string? CodigoPostalDescarga { get; set; }

        public string? CodigoMunicipioDescarga { get; set; }

        public string? Telefono1Carga { get; set; }

        public string? Telefono2Carga { get; set; }

        public string? EmailCarga { get; set; }

        public string? Telefono1Descarga { get; set; }

        public string? Telefono2Descarga { get; set; }

        public string? EmailDescarga { get; set; }

        public int? idAlmacenDestino { get; set; }

        public int? idEntidad { get; set; }

        public int? idEvento { get; set; }

        public string? DescripcionEvento { get; set; }

        public string? Telefono1Evento { get; set; }

        public string? Telefono2Evento { get; set; }

        public string? PersonaContactoEvento { get; set; }

        public string? DireccionEvento { get; set; }

        public string? CodigoPostalEvento { get; set; }

        public string? CodigoMunicipioEvento { get; set; }

        public string? ObservacionesEvento { get; set; }

        /// <summary>
        /// These entity fields are nullable, so code reading them must allow for null.
        /// </summary>
        public string? NIF { get; set; }

        public string? RazonSocial { get; set; }

        public string? Telefono1 { get; set; }

        public string? Telefono2 { get; set; }

        public string? Email { get; set; }

        public string? CodigoUsuario { get; set; }

        public string? Usuario { get; set; }
    }
}
