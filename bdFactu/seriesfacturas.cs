using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using PropertyChanged;

namespace bdFactu.db
{
    [AddINotifyPropertyChangedInterface]
    public partial class seriesfacturas
    {
        /// <summary>
        /// ID serie de factura. Clave primaria.
        /// </summary>
        public int idSerieFactura { get; set; }

        /// <summary>
        /// Descripción de la serie de factura.
        /// </summary>
        public string Descripcion { get;set; }

        /// <summary>
        /// Fecha de  baja de la serie de facturación.
        /// </summary>
        public DateOnly? FechaBaja { get; set; }

        /// <summary>
        /// Serie de factura.
        /// </summary>
        private string xSerie= null;
        public string Serie
        {
            get { return xSerie; }
            set
            {
                // Ordinal comparison, so identical text is not reassigned, while a change in
                // letter case alone still counts as a new value.
                if (string.Equals(xSerie, value, StringComparison.Ordinal)) { return; }
                xSerie = value;
            }
        }


        /// <summary>
        /// Id de la empresa a la que pertenece la serie.
        /// </summary>
        public int idEmpresa { get; set; }

        /// <summary>
        /// 0: Automática con año (genera nº de factura automático incluyendo el año)
        /// 1: Automática sin año (genera nº de factura automático).
        /// 2: Emitida por cliente (el número de factura es externo).
        /// </summary>
        public int Tipo { get; set; }

        /// <summary>
        /// Descripción del tipo de serie de facturación.
        /// </summary>
        public string DescripcionTipo
        {
            get
            {
                // Shows the enum name with spaces, e.g. Tipo 1 gives "AUTOMÁTICA SIN AÑO"; a Tipo
                // outside 0 to 2 gives just the number as text.
                return ((TipoSerieFacturaEnum)Tipo).ToString().Replace("_", " ");
            }
        }

        /// <summary>
        /// Número de digitos que va a tener el número de factura. Solo aplica a los nº automáticos.
        /// </summary>
        public int NumeroDigitos { get; set; }

        /// <summary>
        /// Código de serie asignado por la AEAT.
        /// </summary>
        public int TipoVerifactu { get; set; }

        /// <summary>
        /// ID de la serie de facturación que se utiliza para las facturas rectificativas.
        /// </summary>
        public int? idSerieRectificativa { get; set; }

        /// <summary>
        /// Valor por defecto de las facturas recibidas por transcendencia tributaria.
        /// </summary>
        public int? TranscendenciaTributaria { get; set; }

        /// <summary>
        /// Cálificación de las operaciones o exención por defecto para las facturas emitidas.
        /// </summary>
        public int? CalificacionOperacionesOExencion { get; set; }


        /// <summary>
        /// The values match the numbers stored in Tipo.
        /// </summary>
        public enum TipoSerieFacturaEnum
        {
            AUTOMÁTICA_CON_AÑO=0,
            AUTOMÁTICA_SIN_AÑO=1,
            EMITIDA_POR_CLIENTE=2,
            FacturaSimplificada=EMITIDA_POR_CLIENTE
        }

        /// <summary>
        /// Series whose idSerieRectificativa points to this one.
        /// </summary>
        public virtual ICollection<seriesfacturas> InverseidSerieRectificativaNavigation { get; set; } = new List<seriesfacturas>();

        public virtual ICollection<facturas> facturas { get; set; } = new List<facturas>();

        private empresas xidEmpresaNavigation = null;
        public virtual empresas idEmpresaNavigation
        {
            get
            {
                return xidEmpresaNavigation;
            }
            set
            {
                // object.Equals accepts null on either side.
                if (Equals(xidEmpresaNavigation, value)) { return; }
                xidEmpresaNavigation = value;
            }
        }

        public virtual seriesfacturas idSerieRectificativaNavigation { get; set; } = null;

        /// <summary>
        /// Codigo+Descripción.
        /// </summary>
        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public string CodigoDescripcion
        {
            // Not mapped to a column. Serie "A" and Descripcion "Ventas" give "A Ventas"; a null
            // part becomes empty text.
            get { return Serie + " " + Descripcion; }
        }


        private static List<string> _ListadoSeries = null;
        /// <summary>
        /// Loaded from the database on first read and reused afterwards; ObtieneNumeroFactura reads
        /// it again for a series added later.
        /// </summary>
        public static List<string> ListadoSeries
        {
            get
            {
                if (_ListadoSeries == null)
                {
                    var db=tscFactu.NuevoContexto("");
                    _ListadoSeries=db.seriesfacturas.Select(x=>x.Serie).ToList();
                }
                return _ListadoSeries;
            }
        }

        /// <summary>
        /// Returns the next free invoice number of a series, or empty text for a series issued by
        /// the customer.
        /// </summary>
        public static string ObtieneNumeroFactura(string Serie, DateOnly FechaFactura)
        {
            try
            {
                string sNumeroFactura = "";
                // Locks on the string instance held in the cached list, so calls for the same
                // series run one at a time within this process. A series not in the list makes it
                // read again; First throws when Serie does not exist.
                if (!ListadoSeries.Contains(Serie)) _ListadoSeries = null;
                lock (ListadoSeries.First(x=>x==Serie))
                {
                    var db = tscFactu.NuevoContexto("");
                    var sf = db.seriesfacturas.FirstOrDefault(x=>x.Serie==Serie);
               
                    var eTipoSerie = (seriesfacturas.TipoSerieFacturaEnum)sf.Tipo;
                    if (eTipoSerie != seriesfacturas.TipoSerieFacturaEnum.EMITIDA_POR_CLIENTE)
                    {
                        string ssf = sf.Serie;
                        // Adds the last two digits of the year, unpadded: 2025 gives "25", 2005
                        // gives "5".
                        if (eTipoSerie == seriesfacturas.TipoSerieFacturaEnum.AUTOMÁTICA_CON_AÑO) { ssf += (FechaFactura.Year % 100).ToString(); }
                        ssf += "/";
                        var dbFact = tscFactu.NuevoContexto("");
                        // Ordering is on text, so the highest number comes first only while all
                        // numbers share the width set by NumeroDigitos.
                        var factura = dbFact.facturas.Where(x => x.idSerieFactura == sf.idSerieFactura && x.NumeroFactura.StartsWith(ssf)).OrderByDescending(x => x.NumeroFactura).FirstOrDefault();
                        int num = 0;
                        // Takes the text after the first "/": "A25/0007" gives 7. With no invoice
                        // yet, numbering starts at 1.
                        if (factura != null) { num = int.Parse(factura.NumeroFactura.Split("/")[1]); }
                        // Example: series "A", with year, 2025, four digits and last "A25/0007"
                        // gives "A25/0008". The loop moves past numbers already used in the
                        // series.
                        do
                        {
                            num+=1;
                            sNumeroFactura = ssf + num.ToString().PadLeft(sf.NumeroDigitos, '0');
                        } while (dbFact.facturas.Any(X => X.NumeroFactura == sNumeroFactura && X.idSerieFactura==sf.idSerieFactura));
                    }

                }
                
                return sNumeroFactura;
            }
            catch(Exception ex)
            {
                // Rethrows with the same message, keeping the caught exception as the inner
                // exception.
                throw new Exception(ex.Message, ex);
            }
        }
    }
}
