/*
 * Represents one detail row of a facturas record as a change-notifying entity and adds values
 * derived from its stored columns. Importe comes from Cantidad and Precio, Descripcion from the
 * product navigation plus Observaciones, and an RTF form of the row from an attached ficheros
 * record. Setters of source values also raise PropertyChanged for the values derived from them, so
 * bound views refresh both. DetalleRTF takes its bytes lazily from idDetalleRTFNavigation, and
 * DetalleRTFString decodes those bytes or, when there are none, builds a minimal RTF document from
 * Descripcion through ConvertToRtf.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using renveVik.Extensiones;

namespace bdFactu.db
{
    public class detallesfacturas : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Backing fields are hidden from debugger variable windows so that only the public
        /// properties appear.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _iddetalle;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idfactura;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idproducto;
        /// <summary>
        /// Optional link to a detallepresupuesto row; null means the row has none.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int? _iddetallepresupuesto;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _cantidad;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _precio;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _esventa;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _observaciones;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _idtipoiva;
        /// <summary>
        /// Nullable and kept apart from idTipoIVA; nothing in this class derives one from the
        /// other.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double? _porcentajeiva;
        /// <summary>
        /// Id of a ficheros record whose Fichero bytes hold this row's RTF text, read through
        /// idDetalleRTFNavigation by DetalleRTF and DetalleRTFString.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int? _iddetallertf;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private detallepresupuesto _iddetallepresupuestonavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ficheros _iddetallertfnavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private facturas _idfacturanavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private productos _idproductonavigation = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private enumeraciones _idtipoivanavigation = null;

        public int idDetalle
        {
            get => _iddetalle;
            set
            {
                if (_iddetalle != value)
                {
                    _iddetalle = value;
                    OnPropertyChanged(nameof(idDetalle));
                }
            }
        }

        public int idFactura
        {
            get => _idfactura;
            set
            {
                if (_idfactura != value)
                {
                    _idfactura = value;
                    OnPropertyChanged(nameof(idFactura));
                }
            }
        }

        public int idProducto
        {
            get => _idproducto;
            set
            {
                if (_idproducto != value)
                {
                    _idproducto = value;
                    OnPropertyChanged(nameof(idProducto));
                }
            }
        }

        public int? idDetallePresupuesto
        {
            get => _iddetallepresupuesto;
            set
            {
                if (_iddetallepresupuesto != value)
                {
                    _iddetallepresupuesto = value;
                    OnPropertyChanged(nameof(idDetallePresupuesto));
                }
            }
        }

        public double Cantidad
        {
            get => _cantidad;
            set
            {
                if (_cantidad != value)
                {
                    _cantidad = value;
                    // Importe is computed from Cantidad, so its listeners are told as well; both
                    // notifications go out only when the quantity really changes.
                    OnPropertyChanged(nameof(Importe));
                    OnPropertyChanged(nameof(Cantidad));
                }
            }
        }

        public double Precio
        {
            get => _precio;
            set
            {
                if (_precio != value)
                {
                    _precio = value;
                    // Same pairing as Cantidad, since Importe also depends on Precio.
                    OnPropertyChanged(nameof(Importe));
                    OnPropertyChanged(nameof(Precio));
                }
            }
        }

        public bool EsVenta
        {
            get => _esventa;
            set
            {
                if (_esventa != value)
                {
                    _esventa = value;
                    OnPropertyChanged(nameof(EsVenta));
                }
            }
        }

        public string Observaciones
        {
            get => _observaciones;
            set
            {
                if (_observaciones != value)
                {
                    _observaciones = value;
                    // Descripcion appends Observaciones, and DetalleRTFString can fall back to
                    // Descripcion, so both derived values are announced along with the raw one.
                    OnPropertyChanged(nameof(Descripcion));
                    OnPropertyChanged(nameof(DetalleRTFString));
                    OnPropertyChanged(nameof(Observaciones));
                }
            }
        }

        public int idTipoIVA
        {
            get => _idtipoiva;
            set
            {
                if (_idtipoiva != value)
                {
                    _idtipoiva = value;
                    OnPropertyChanged(nameof(idTipoIVA));
                }
            }
        }

        public double? PorcentajeIVA
        {
            get => _porcentajeiva;
            set
            {
                if (_porcentajeiva != value)
                {
                    _porcentajeiva = value;
                    OnPropertyChanged(nameof(PorcentajeIVA));
                }
            }
        }

        public int? idDetalleRTF
        {
            get => _iddetallertf;
            set
            {
                if (_iddetallertf != value)
                {
                    _iddetallertf = value;
                    OnPropertyChanged(nameof(idDetalleRTF));
                }
            }
        }

        public virtual detallepresupuesto idDetallePresupuestoNavigation
        {
            get => _iddetallepresupuestonavigation;
            set
            {
                if (_iddetallepresupuestonavigation != value)
                {
                    _iddetallepresupuestonavigation = value;
                    OnPropertyChanged(nameof(idDetallePresupuestoNavigation));
                }
            }
        }

        public virtual ficheros idDetalleRTFNavigation
        {
            get => _iddetallertfnavigation;
            set
            {
                if (_iddetallertfnavigation != value)
                {
                    _iddetallertfnavigation = value;
                    // A new file record changes both the raw bytes and their decoded text.
                    // DetalleRTF still returns whatever it already holds in _DetalleRTF, so after
                    // a first read or an assignment, listeners re-reading it get the earlier
                    // bytes.
                    OnPropertyChanged(nameof(DetalleRTF));
                    OnPropertyChanged(nameof(DetalleRTFString));
                    OnPropertyChanged(nameof(idDetalleRTFNavigation));
                }
            }
        }

        public virtual facturas idFacturaNavigation
        {
            get => _idfacturanavigation;
            set
            {
                if (_idfacturanavigation != value)
                {
                    _idfacturanavigation = value;
                    OnPropertyChanged(nameof(idFacturaNavigation));
                }
            }
        }

        public virtual productos idProductoNavigation
        {
            get => _idproductonavigation;
            set
            {
                if (_idproductonavigation != value)
                {
                    _idproductonavigation = value;
                    // Descripcion reads the product's Descripcion, and DetalleRTFString may fall
                    // back to it. Setting only idProducto raises neither notification.
                    OnPropertyChanged(nameof(Descripcion));
                    OnPropertyChanged(nameof(DetalleRTFString));
                    OnPropertyChanged(nameof(idProductoNavigation));
                }
            }
        }

        public virtual enumeraciones idTipoIVANavigation
        {
            get => _idtipoivanavigation;
            set
            {
                if (_idtipoivanavigation != value)
                {
                    _idtipoivanavigation = value;
                    OnPropertyChanged(nameof(idTipoIVANavigation));
                }
            }
        }

        /// <summary>
        /// Rounds the product to two decimals with midpoints going away from zero. Cantidad 1 and
        /// Precio 0.125 give 0.13, where the default banker's rounding would give 0.12. Nothing is
        /// cached, so every read recomputes it.
        /// </summary>
        public double Importe => Math.Round(Cantidad * Precio, 2, MidpointRounding.AwayFromZero);
        /// <summary>
        /// Joins the product's Descripcion and the result of Observaciones.NothingAVacio() with a
        /// space, then Trim strips outer whitespace such as that space when a side is empty. A null
        /// product Descripcion concatenates as empty. A null idProductoNavigation throws
        /// NullReferenceException, so the product must be loaded before this is read or bound.
        /// </summary>
        public string Descripcion => (idProductoNavigation.Descripcion + " " + Observaciones.NothingAVacio()).Trim();

        /// <summary>
        /// Cached RTF bytes; null until the first read or assignment.
        /// </summary>
        private byte[]? _DetalleRTF;
        /// <summary>
        /// Set by the setter once a value is stored, so the getter no longer loads from the
        /// navigation after an explicit assignment.
        /// </summary>
        private bool _DetalleRTFEstablecido = false;
        [NotMapped]
        public byte[] DetalleRTF
        {
            get
            {
                // Loads once. On the first read without a prior assignment it takes the
                // navigation's Fichero array, or an empty array when the record or its bytes are
                // missing; later reads return the cached value.
                if (_DetalleRTF == null && !_DetalleRTFEstablecido)
                {
                    if (idDetalleRTFNavigation != null && idDetalleRTFNavigation.Fichero != null)
                    {
                        _DetalleRTF = idDetalleRTFNavigation.Fichero;
                    }
                    else
                    {
                        _DetalleRTF = [];
                    }
                }

                return _DetalleRTF!;
            }
            set
            {
                // Arrays compare by reference, so assigning a different array with identical bytes
                // still notifies and sets the flag.
                if (_DetalleRTF != value)
                {
                    _DetalleRTF = value;
                    OnPropertyChanged(nameof(DetalleRTF));
                    _DetalleRTFEstablecido = true;
                }
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _DetalleRTFModificado = false;
        [NotMapped]
        public bool DetalleRTFModificado
        {
            get => _DetalleRTFModificado;
            set
            {
                if (_DetalleRTFModificado != value)
                {
                    _DetalleRTFModificado = value;
                    OnPropertyChanged(nameof(DetalleRTFModificado));
                }
            }
        }

        /// <summary>
        /// Reads idDetalleRTFNavigation directly rather than DetalleRTF, so bytes given to the
        /// DetalleRTF setter do not appear here.
        /// </summary>
        [NotMapped]
        public string DetalleRTFString
        {
            get
            {
                if (idDetalleRTFNavigation != null && idDetalleRTFNavigation.Fichero != null && idDetalleRTFNavigation.Fichero.Length != 0)
                {
                    // Decodes the stored bytes as UTF-8 text; an empty array takes the fallback
                    // branch instead.
                    UTF8Encoding encoding = new UTF8Encoding();
                    return encoding.GetString(idDetalleRTFNavigation.Fichero);
                }
                else
                {
                    // The fallback builds RTF from Descripcion at 9.5 points, which ConvertToRtf
                    // writes as \fs19. It needs idProductoNavigation loaded because Descripcion
                    // does.
                    return ConvertToRtf(Descripcion, 9.5);
                }
            }
        }

        /// <summary>
        /// Wraps plain text in a one-font RTF document: the header, an Arial font table, the size
        /// in half-points, a separating space, the text with each \n turned into \par, and a
        /// closing brace. For "A\nB" at 9.5 it returns {\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\fs19
        /// A\par B}. \r characters are left in place. A zero or negative size throws
        /// ArgumentException, and a null inputText throws at Replace.
        /// </summary>
        public static string ConvertToRtf(string inputText, double fontSize)
        {
            if (fontSize <= 0)
            {
                throw new ArgumentException("El tamaño de la fuente debe ser mayor que cero.");
            }

            StringBuilder rtfBuilder = new StringBuilder();

            // Iniciar estructura del documento RTF
            rtfBuilder.Append(@"{\rtf1\ansi\deff0");  // {\rtf1 indica que es un archivo RTF, deff0 establece la fuente por defecto
            // The Math.Round call below uses banker's rounding on the doubled size: 9.25 points
            // gives 18.5 and becomes \fs18, while 9.75 gives 19.5 and becomes \fs20.
            // InvariantCulture keeps the digits independent of the current locale.
            rtfBuilder.Append(@"{\fonttbl{\f0 Arial;}}"); // Tabla de fuentes: f0 es la fuente (Arial)

            // Ajustar el tamaño de la fuente: \fs es medido en medios-puntos (\fs2 = 1pt)
            rtfBuilder.Append(@"\fs").Append(Math.Round(fontSize * 2, 0).ToString(CultureInfo.InvariantCulture)); // Convertimos a medios-puntos

            // Insertar un espacio para separar las órdenes de tamaño de fuente del texto
            rtfBuilder.Append(" ");

            // Agregar el texto con el tamaño ajustado, y sustituir saltos de línea por \par
            rtfBuilder.Append(inputText.Replace("\n", @"\par "));

            // Finalizar documento RTF
            rtfBuilder.Append(@"}");

            return rtfBuilder.ToString();
        }

        /// <summary>
        /// Every setter passes nameof explicitly, so CallerMemberName only supplies a name when a
        /// caller omits the argument.
        /// </summary>
        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Overridable hook for all notifications; the null-conditional invoke skips the call when
        /// no handler is attached.
        /// </summary>
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            PropertyChanged?.Invoke(this, eventArgs);
        }
    }
}
