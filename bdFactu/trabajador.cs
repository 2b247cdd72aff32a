/*
 * Stores a worker's identity document, surname, name, email, two phone numbers, and hire and
 * leaving dates, as an entity whose properties raise change notification through the class
 * attribute. Each text property wraps a private backing field, and its setter returns early when
 * the incoming string is ordinally equal to the stored one, so assigning the same text again
 * leaves the field as it is. The two dates are plain nullable properties with no such check.
 */
using System;
using Microsoft.EntityFrameworkCore;
using PropertyChanged;

namespace bdFactu.db
{
    [AddINotifyPropertyChangedInterface]
    public partial class trabajador
    {
        /// <summary>
        /// ID del trabajador. Clave primaria.
        /// </summary>
        public int idTrabajador { get; set; }

        /// <summary>
        /// Documento de identidad del trabajador.
        /// </summary>
        private string xDocumentoIdentidad = null;
        public string DocumentoIdentidad
        {
            get { return xDocumentoIdentidad; }
            set
            {
                // Ordinal equality is exact and case-sensitive: a value that differs only in
                // letter case is still stored, and because null equals null, assigning null to an
                // empty field is skipped.
                if (string.Equals(xDocumentoIdentidad, value, StringComparison.Ordinal)) { return; }
                xDocumentoIdentidad = value;
            }
        }

        /// <summary>
        /// Apellidos del trabajador
        /// </summary>
        private string xApellidos = null;
        public string Apellidos
        {
            get { return xApellidos; }
            set
            {
                if (string.Equals(xApellidos, value, StringComparison.Ordinal)) { return; }
                xApellidos = value;
            }
        }

        /// <summary>
        /// Nombre del trabajador
        /// </summary>
        private string xNombre = null;
        public string Nombre
        {
            get { return xNombre; }
            set
            {
                if (string.Equals(xNombre, value, StringComparison.Ordinal)) { return; }
                xNombre = value;
            }
        }

        private string xCorreoElectronico = null;
        /// <summary>
        /// Correo electrónico del trabajador
        /// </summary>
        public string CorreoElectronico
        {
            get { return xCorreoElectronico; }
            set
            {
                if (string.Equals(xCorreoElectronico, value, StringComparison.Ordinal)) { return; }
                xCorreoElectronico = value;
            }
        }

        /// <summary>
        /// Telefono1 and Telefono2 are independent fields with the same setter rule; nothing here
        /// ties one to the other or requires either to be set.
        /// </summary>
        private string xTelefono1 = null;
        /// <summary>
        /// Teléfono del trabajador
        /// </summary>
        public string Telefono1
        {
            get { return xTelefono1; }
            set
            {
                if (string.Equals(xTelefono1, value, StringComparison.Ordinal)) { return; }
                xTelefono1 = value;
            }
        }

        private string xTelefono2 = null;
        /// <summary>
        /// Teléfono del trabajador
        /// </summary>
        public string Telefono2
        {
            get { return xTelefono2; }
            set
            {
                if (string.Equals(xTelefono2, value, StringComparison.Ordinal)) { return; }
                xTelefono2 = value;
            }
        }

        /// <summary>
        /// Fecha de alta del trabajador
        /// </summary>
        public DateOnly? FechaAlta { get; set; }

        /// <summary>
        /// Fecha de baja del trabajador
        /// </summary>
        public DateOnly? FechaBaja { get; set; }
    }
}
