/*
 * Holds one row of a lookup table as an integer id, a code and a description, with change
 * notification added by the class attribute. Both text properties keep their value in a private
 * field that is replaced only when the new text differs.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.Xml.Serialization;
using Microsoft.EntityFrameworkCore;
using PropertyChanged;
using System.Reflection.Emit;
using System.ComponentModel.DataAnnotations.Schema;
namespace bdFactu.db
{
    [AddINotifyPropertyChangedInterface]
    public partial class tablas
    {
        /// <summary>
        /// ID de la tabla.
        /// </summary>
        public int idTabla { get; set; }

        /// <summary>
        /// Código de la tabla.
        /// </summary>
        private string xCodigo = null;
        public string Codigo
        {
            get { return xCodigo; }
            set
            {
                // Ordinal comparison is exact and case-sensitive, so "a" replacing "A" is stored,
                // while the same text leaves the field untouched.
                if (string.Equals(xCodigo, value, StringComparison.Ordinal)) { return; }
                xCodigo = value;
            }
        }


        /// <summary>
        /// Descripción del elemento de la tabla.
        /// </summary>
        private string xDescripcion = null;
        public string Descripcion
        {
            get { return xDescripcion; }
            set
            {
                if (string.Equals(xDescripcion, value, StringComparison.Ordinal)) { return; }
                xDescripcion = value;
            }
        }
    }
}
