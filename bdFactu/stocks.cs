using System.ComponentModel.DataAnnotations;
using PropertyChanged;

namespace bdFactu.db
{
    [AddINotifyPropertyChangedInterface]
    public partial class stocks
    {
        /// <summary>
        /// ID de la tabla stock. Clave primaria.
        /// </summary>
        public int idStock { get; set; }

        /// <summary>
        /// ID del almacén.
        /// </summary>
        public int idAlmacen { get; set; }

        /// <summary>
        /// Id del producto.
        /// </summary>
        public int idProducto { get; set; }

        /// <summary>
        /// Unidades en stock.
        /// </summary>
        public double Unidades { get; set; }

        /// <summary>
        /// Almacen and TipoAlmacen read through this reference, and Producto through
        /// idProductoNavigation, with no null check, so both must be loaded before those properties
        /// are read.
        /// </summary>
        public virtual almacenes idAlmacenNavigation { get; set; } = null;

        public virtual productos idProductoNavigation { get; set; } = null;

        public string Almacen
        {
            get { return idAlmacenNavigation.Descripcion; }
        }

        public string TipoAlmacen
        {
            get { return idAlmacenNavigation.DescripcionTipo; }
        }

        public string Producto
        {
            get { return idProductoNavigation.Descripcion; }
        }

    }
}
