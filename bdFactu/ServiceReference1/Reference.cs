namespace ServiceReference1
{

    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.Tools.ServiceModel.Svcutil", "2.2.0-preview1.23462.5")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicacion" +
        "es/es/aeat/tike/cont/ws/SuministroInformacion.xsd")]
    public partial class CabeceraType {

        private PersonaFisicaJuridicaESType obligadoEmisionField;

        private PersonaFisicaJuridicaESType representanteField;

        private CabeceraTypeRemisionVoluntaria remisionVoluntariaField;

        private CabeceraTypeRemisionRequerimiento remisionRequerimientoField;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public PersonaFisicaJuridicaESType ObligadoEmision {
            get {
                return this.obligadoEmisionField;
            }
            set {
                this.obligadoEmisionField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public PersonaFisicaJuridicaESType Representante {
            get {
                return this.representanteField;
            }
            set {
                this.representanteField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public CabeceraTypeRemisionVoluntaria RemisionVoluntaria {
            get {
                return this.remisionVoluntariaField;
            }
            set {
                this.remisionVoluntariaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public CabeceraTypeRemisionRequerimiento RemisionRequerimiento {
            get {
                return this.remisionRequerimientoField;
            }
            set {
                this.remisionRequerimientoField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.Tools.ServiceModel.Svcutil", "2.2.0-preview1.23462.5")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicacion" +
        "es/es/aeat/tike/cont/ws/SuministroInformacion.xsd")]
    public partial class RegistroDuplicadoType {

        private string idPeticionRegistroDuplicadoField;

        private EstadoRegistroSFType estadoRegistroDuplicadoField;

        private string codigoErrorRegistroField;

        private string descripcionErrorRegistroField;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string IdPeticionRegistroDuplicado {
            get {
                return this.idPeticionRegistroDuplicadoField;
            }
            set {
                this.idPeticionRegistroDuplicadoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public EstadoRegistroSFType EstadoRegistroDuplicado {
            get {
                return this.estadoRegistroDuplicadoField;
            }
            set {
                this.estadoRegistroDuplicadoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(DataType="integer", Order=2)]
        public string CodigoErrorRegistro {
            get {
                return this.codigoErrorRegistroField;
            }
            set {
                this.codigoErrorRegistroField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string DescripcionErrorRegistro {
            get {
                return this.descripcionErrorRegistroField;
            }
            set {
                this.descripcionErrorRegistroField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.Tools.ServiceModel.Svcutil", "2.2.0-preview1.23462.5")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicacion" +
        "es/es/aeat/tike/cont/ws/SuministroInformacion.xsd")]
    public partial class OperacionType {

        private TipoOperacionType tipoOperacionField;

        private SubsanacionType subsanacionField;

        private bool subsanacionFieldSpecified;

        private RechazoPrevioType rechazoPrevioField;

        private bool rechazoPrevioFieldSpecified;

        private SinRegistroPrevioType sinRegistroPrevioField;

        private bool sinRegistroPrevioFieldSpecified;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public TipoOperacionType TipoOperacion {
            get {
                return this.tipoOperacionField;
            }
            set {
                this.tipoOperacionField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public SubsanacionType Subsanacion {
            get {
                return this.subsanacionField;
            }
            set {
                this.subsanacionField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool SubsanacionSpecified {
            get {
                return this.subsanacionFieldSpecified;
            }
            set {
                this.subsanacionFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public RechazoPrevioType RechazoPrevio {
            get {
                return this.rechazoPrevioField;
            }
            set {
                this.rechazoPrevioField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool RechazoPrevioSpecified {
            get {
                return this.rechazoPrevioFieldSpecified;
            }
            set {
                this.rechazoPrevioFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public SinRegistroPrevioType SinRegistroPrevio {
            get {
                return this.sinRegistroPrevioField;
            }
            set {
                this.sinRegistroPrevioField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool SinRegistroPrevioSpecified {
            get {
                return this.sinRegistroPrevioFieldSpecified;
            }
            set {
                this.sinRegistroPrevioFieldSpecified = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.Tools.ServiceModel.Svcutil", "2.2.0-preview1.23462.5")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicacion" +
        "es/es/aeat/tike/cont/ws/RespuestaSuministro.xsd")]
    public partial class RespuestaExpedidaType {

        private IDFacturaExpedidaType iDFacturaField;

        private OperacionType operacionField;

        private string refExternaField;

        private EstadoRegistroType estadoRegistroField;

        private string codigoErrorRegistroField;

        private string descripcionErrorRegistroField;

        private RegistroDuplicadoType registroDuplicadoField;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public IDFacturaExpedidaType IDFactura {
            get {
                return this.iDFacturaField;
            }
            set {
                this.iDFacturaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public OperacionType Operacion {
            get {
                return this.operacionField;
            }
            set {
                this.operacionField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string RefExterna {
            get {
                return this.refExternaField;
            }
            set {
                this.refExternaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public EstadoRegistroType EstadoRegistro {
            get {
                return this.estadoRegistroField;
            }
            set {
                this.estadoRegistroField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(DataType="integer", Order=4)]
        public string CodigoErrorRegistro {
            get {
                return this.codigoErrorRegistroField;
            }
            set {
                this.codigoErrorRegistroField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string DescripcionErrorRegistro {
            get {
                return this.descripcionErrorRegistroField;
            }
            set {
                this.descripcionErrorRegistroField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public RegistroDuplicadoType RegistroDuplicado {
            get {
                return this.registroDuplicadoField;
            }
            set {
                this.registroDuplicadoField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.Tools.ServiceModel.Svcutil", "2.2.0-preview1.23462.5")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicacion" +
        "es/es/aeat/tike/cont/ws/RespuestaSuministro.xsd")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(RespuestaRegFactuSistemaFacturacionType))]
    public partial class RespuestaBaseType {

        private string cSVField;

        private DatosPresentacionType datosPresentacionField;

        private CabeceraType cabeceraField;

        private string tiempoEsperaEnvioField;

        private EstadoEnvioType estadoEnvioField;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string CSV {
            get {
                return this.cSVField;
            }
            set {
                this.cSVField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public DatosPresentacionType DatosPresentacion {
            get {
                return this.datosPresentacionField;
            }
            set {
                this.datosPresentacionField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public CabeceraType Cabecera {
            get {
                return this.cabeceraField;
            }
            set {
                this.cabeceraField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string TiempoEsperaEnvio {
            get {
                return this.tiempoEsperaEnvioField;
            }
            set {
                this.tiempoEsperaEnvioField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public EstadoEnvioType EstadoEnvio {
            get {
                return this.estadoEnvioField;
            }
            set {
                this.estadoEnvioField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.Tools.ServiceModel.Svcutil", "2.2.0-preview1.23462.5")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicacion" +
        "es/es/aeat/tike/cont/ws/SuministroInformacion.xsd")]
    public partial class RegistroFacturacionAnulacionType {

        private VersionType iDVersionField;

        private IDFacturaExpedidaBajaType iDFacturaField;

        private string refExternaField;

        private SinRegistroPrevioType sinRegistroPrevioField;

        private bool sinRegistroPrevioFieldSpecified;

        private RechazoPrevioAnulacionType rechazoPrevioField;

        private bool rechazoPrevioFieldSpecified;

        private GeneradoPorType generadoPorField;

        private bool generadoPorFieldSpecified;

        private PersonaFisicaJuridicaType generadorField;

        private RegistroFacturacionAnulacionTypeEncadenamiento encadenamientoField;

        private SistemaInformaticoType sistemaInformaticoField;

        private System.DateTime fechaHoraHusoGenRegistroField;

        private TipoHuellaType tipoHuellaField;

        private string huellaField;

        private SignatureType signatureField;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public VersionType IDVersion {
            get {
                return this.iDVersionField;
            }
            set {
                this.iDVersionField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public IDFacturaExpedidaBajaType IDFactura {
            get {
                return this.iDFacturaField;
            }
            set {
                this.iDFacturaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string RefExterna {
            get {
                return this.refExternaField;
            }
            set {
                this.refExternaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public SinRegistroPrevioType SinRegistroPrevio {
            get {
                return this.sinRegistroPrevioField;
            }
            set {
                this.sinRegistroPrevioField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool SinRegistroPrevioSpecified {
            get {
                return this.sinRegistroPrevioFieldSpecified;
            }
            set {
                this.sinRegistroPrevioFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public RechazoPrevioAnulacionType RechazoPrevio {
            get {
                return this.rechazoPrevioField;
            }
            set {
                this.rechazoPrevioField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool RechazoPrevioSpecified {
            get {
                return this.rechazoPrevioFieldSpecified;
            }
            set {
                this.rechazoPrevioFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public GeneradoPorType GeneradoPor {
            get {
                return this.generadoPorField;
            }
            set {
                this.generadoPorField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool GeneradoPorSpecified {
            get {
                return this.generadoPorFieldSpecified;
            }
            set {
                this.generadoPorFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public PersonaFisicaJuridicaType Generador {
            get {
                return this.generadorField;
            }
            set {
                this.generadorField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public RegistroFacturacionAnulacionTypeEncadenamiento Encadenamiento {
            get {
                return this.encadenamientoField;
            }
            set {
                this.encadenamientoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public SistemaInformaticoType SistemaInformatico {
            get {
                return this.sistemaInformaticoField;
            }
            set {
                this.sistemaInformaticoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public System.DateTime FechaHoraHusoGenRegistro {
            get {
                return this.fechaHoraHusoGenRegistroField;
            }
            set {
                this.fechaHoraHusoGenRegistroField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public TipoHuellaType TipoHuella {
            get {
                return this.tipoHuellaField;
            }
            set {
                this.tipoHuellaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string Huella {
            get {
                return this.huellaField;
            }
            set {
                this.huellaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Namespace="http://www.w3.org/2000/09/xmldsig#", Order=12)]
        public SignatureType Signature {
            get {
                return this.signatureField;
            }
            set {
                this.signatureField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.Tools.ServiceModel.Svcutil", "2.2.0-preview1.23462.5")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicacion" +
        "es/es/aeat/tike/cont/ws/SuministroInformacion.xsd")]
    public partial class EncadenamientoFacturaAnteriorType {

        private string iDEmisorFacturaField;

        private string numSerieFacturaField;

        private string fechaExpedicionFacturaField;

        private string huellaField;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string IDEmisorFactura {
            get {
                return this.iDEmisorFacturaField;
            }
            set {
                this.iDEmisorFacturaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string NumSerieFactura {
            get {
                return this.numSerieFacturaField;
            }
            set {
                this.numSerieFacturaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string FechaExpedicionFactura {
            get {
                return this.fechaExpedicionFacturaField;
            }
            set {
                this.fechaExpedicionFacturaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string Huella {
            get {
                return this.huellaField;
            }
            set {
                this.huellaField = value;
            }
        }
    }
}
