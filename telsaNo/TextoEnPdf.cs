/*
 * A data holder with no logic of its own: every setting is a public read-write property and the
 * empty constructor sets none of them, so callers must fill each value they need.
 */
using System.Drawing;


namespace telsaNo
{
    public class TextoEnPdf
    {
        public string Texto { get; set; }
        public FuenteEnum Fuente { get; set; }
        public float TamañoFuente { get; set; }
        public Color Color { get; set; }     
        public double Transparencia { get; set; }   
        public EsquinaEnum EsquinaReferencia { get; set; }
        public float AnguloRotacion { get; set; }
        public AlineamientoEnum Alineamiento { get; set; }
        public float CoordenadaX { get; set; }
        public float CoordenadaY { get; set; }
        public int PaginaInicio { get; set; }
        public int PaginaFin { get; set; }
        public float anchoTexto  { get; set; }
        public float altoTexto { get; set; }

        /// <summary>
        /// Left unset, this holds NORMAL, as that is the enum's first member; likewise
        /// EsquinaReferencia starts at INFERIOR_IZQUIERDA and Alineamiento at IZQUIERDA.
        /// </summary>
        public TipoTextoEnum TipoTexto { get; set; }


        public TextoEnPdf()
        {
        }
    }

}
