/*
 * Holds one ready-made PropertyChangedEventArgs per property name, built once when the class is
 * first used and then handed out as often as needed, so raising a change does not allocate a new
 * argument each time. Every field is static readonly and carries the same string as its own name.
 * The class has no methods, and no field depends on another, so the order of the initializers does
 * not matter.
 */
using System.ComponentModel;

namespace bdfactu
{
    /// <summary>
    /// Cached change-notification arguments, one per property name, shared by the entities that
    /// raise PropertyChanged by hand (the same shape PropertyChanged.Fody emits).
    /// </summary>
    internal static class PropertyChangedArgs
    {
        /// <summary>
        /// The fields run in ordinal order of their names: names that start in upper case come
        /// first, then those that start in lower case. A new entry goes where that order places it.
        /// PropertyName has no setter, so a handler that receives one of these shared instances
        /// cannot change it for the next raise.
        /// </summary>
        internal static readonly PropertyChangedEventArgs CIF = new PropertyChangedEventArgs("CIF");
        internal static readonly PropertyChangedEventArgs Cantidad = new PropertyChangedEventArgs("Cantidad");
        internal static readonly PropertyChangedEventArgs CodigoConcepto = new PropertyChangedEventArgs("CodigoConcepto");
        internal static readonly PropertyChangedEventArgs ConceptoPropio = new PropertyChangedEventArgs("ConceptoPropio");
        /// <summary>
        /// The string keeps the _TMP suffix. A listener gets only this string, so it must equal the
        /// property name exactly, letter case included, or the change is not matched.
        /// </summary>
        internal static readonly PropertyChangedEventArgs ConciliacionActual_TMP = new PropertyChangedEventArgs("ConciliacionActual_TMP");
        internal static readonly PropertyChangedEventArgs Conciliado = new PropertyChangedEventArgs("Conciliado");
        internal static readonly PropertyChangedEventArgs ConciliadoEn = new PropertyChangedEventArgs("ConciliadoEn");
        internal static readonly PropertyChangedEventArgs DescAmpliadaEnFE = new PropertyChangedEventArgs("DescAmpliadaEnFE");
        internal static readonly PropertyChangedEventArgs Descripcion = new PropertyChangedEventArgs("Descripcion");
        internal static readonly PropertyChangedEventArgs DescripcionTipo = new PropertyChangedEventArgs("DescripcionTipo");
        internal static readonly PropertyChangedEventArgs Detalle = new PropertyChangedEventArgs("Detalle");
        internal static readonly PropertyChangedEventArgs Domicilio = new PropertyChangedEventArgs("Domicilio");
        /// <summary>
        /// Fecha, FechaBaja, FechaOperacion and FechaValor are separate names with separate
        /// instances. A shared prefix does not make one stand for another.
        /// </summary>
        internal static readonly PropertyChangedEventArgs Fecha = new PropertyChangedEventArgs("Fecha");
        internal static readonly PropertyChangedEventArgs FechaBaja = new PropertyChangedEventArgs("FechaBaja");
        internal static readonly PropertyChangedEventArgs FechaOperacion = new PropertyChangedEventArgs("FechaOperacion");
        internal static readonly PropertyChangedEventArgs FechaValor = new PropertyChangedEventArgs("FechaValor");
        internal static readonly PropertyChangedEventArgs Importe = new PropertyChangedEventArgs("Importe");
        internal static readonly PropertyChangedEventArgs NumeroDocumento = new PropertyChangedEventArgs("NumeroDocumento");
        internal static readonly PropertyChangedEventArgs Observaciones = new PropertyChangedEventArgs("Observaciones");
        internal static readonly PropertyChangedEventArgs Poblacion = new PropertyChangedEventArgs("Poblacion");
        internal static readonly PropertyChangedEventArgs PorcentajeIVA = new PropertyChangedEventArgs("PorcentajeIVA");
        internal static readonly PropertyChangedEventArgs Precio = new PropertyChangedEventArgs("Precio");
        internal static readonly PropertyChangedEventArgs RazonSocial = new PropertyChangedEventArgs("RazonSocial");
        internal static readonly PropertyChangedEventArgs ReferenciaBanco = new PropertyChangedEventArgs("ReferenciaBanco");
        internal static readonly PropertyChangedEventArgs Tipo = new PropertyChangedEventArgs("Tipo");
        /// <summary>
        /// From here on the names start in lower case, like navigation properties named after their
        /// tables, such as cajas or productos. A property spelled with another case would not match
        /// these strings.
        /// </summary>
        internal static readonly PropertyChangedEventArgs almacenes = new PropertyChangedEventArgs("almacenes");
        internal static readonly PropertyChangedEventArgs cajas = new PropertyChangedEventArgs("cajas");
        internal static readonly PropertyChangedEventArgs cuentascorreo = new PropertyChangedEventArgs("cuentascorreo");
        internal static readonly PropertyChangedEventArgs entidades = new PropertyChangedEventArgs("entidades");
        /// <summary>
        /// Keys and navigations come in pairs, such as idConciliacion and idConciliacionNavigation.
        /// Each name has its own instance, since a listener tells them apart by the string alone.
        /// </summary>
        internal static readonly PropertyChangedEventArgs idConciliacion = new PropertyChangedEventArgs("idConciliacion");
        internal static readonly PropertyChangedEventArgs idConciliacionNavigation = new PropertyChangedEventArgs("idConciliacionNavigation");
        /// <summary>
        /// idDetalle, idDocumento, idEmpresa and idMovimientoBancario have no ...Navigation partner
        /// in this list, unlike the other id names.
        /// </summary>
        internal static readonly PropertyChangedEventArgs idDetalle = new PropertyChangedEventArgs("idDetalle");
        internal static readonly PropertyChangedEventArgs idDocumento = new PropertyChangedEventArgs("idDocumento");
        internal static readonly PropertyChangedEventArgs idEmpresa = new PropertyChangedEventArgs("idEmpresa");
        internal static readonly PropertyChangedEventArgs idExtractoBancario = new PropertyChangedEventArgs("idExtractoBancario");
        internal static readonly PropertyChangedEventArgs idExtractoBancarioNavigation = new PropertyChangedEventArgs("idExtractoBancarioNavigation");
        internal static readonly PropertyChangedEventArgs idFactura = new PropertyChangedEventArgs("idFactura");
        internal static readonly PropertyChangedEventArgs idFacturaNavigation = new PropertyChangedEventArgs("idFacturaNavigation");
        internal static readonly PropertyChangedEventArgs idFichero = new PropertyChangedEventArgs("idFichero");
        internal static readonly PropertyChangedEventArgs idFicheroNavigation = new PropertyChangedEventArgs("idFicheroNavigation");
        /// <summary>
        /// idLogo1 and idLogo2 are two distinct keys, and each has its own navigation name.
        /// </summary>
        internal static readonly PropertyChangedEventArgs idLogo1 = new PropertyChangedEventArgs("idLogo1");
        internal static readonly PropertyChangedEventArgs idLogo1Navigation = new PropertyChangedEventArgs("idLogo1Navigation");
        internal static readonly PropertyChangedEventArgs idLogo2 = new PropertyChangedEventArgs("idLogo2");
        internal static readonly PropertyChangedEventArgs idLogo2Navigation = new PropertyChangedEventArgs("idLogo2Navigation");
        internal static readonly PropertyChangedEventArgs idMovimientoBancario = new PropertyChangedEventArgs("idMovimientoBancario");
        internal static readonly PropertyChangedEventArgs idPresupuesto = new PropertyChangedEventArgs("idPresupuesto");
        internal static readonly PropertyChangedEventArgs idPresupuestoNavigation = new PropertyChangedEventArgs("idPresupuestoNavigation");
        internal static readonly PropertyChangedEventArgs idProducto = new PropertyChangedEventArgs("idProducto");
        internal static readonly PropertyChangedEventArgs idProductoNavigation = new PropertyChangedEventArgs("idProductoNavigation");
        internal static readonly PropertyChangedEventArgs idTipoDocumento = new PropertyChangedEventArgs("idTipoDocumento");
        internal static readonly PropertyChangedEventArgs idTipoDocumentoNavigation = new PropertyChangedEventArgs("idTipoDocumentoNavigation");
        internal static readonly PropertyChangedEventArgs idTipoIva = new PropertyChangedEventArgs("idTipoIva");
        internal static readonly PropertyChangedEventArgs idTipoIvaNavigation = new PropertyChangedEventArgs("idTipoIvaNavigation");
        internal static readonly PropertyChangedEventArgs idUsuario = new PropertyChangedEventArgs("idUsuario");
        internal static readonly PropertyChangedEventArgs idUsuarioNavigation = new PropertyChangedEventArgs("idUsuarioNavigation");
        internal static readonly PropertyChangedEventArgs plantillas = new PropertyChangedEventArgs("plantillas");
        internal static readonly PropertyChangedEventArgs productos = new PropertyChangedEventArgs("productos");
        internal static readonly PropertyChangedEventArgs seriesfacturas = new PropertyChangedEventArgs("seriesfacturas");
    }
}
