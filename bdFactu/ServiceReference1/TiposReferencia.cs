namespace ServiceReference1
{
    // Types that Reference.cs names and does not hold; nothing reads their members, so they stand
    // here empty (value types where Reference.cs pairs the member with a ...Specified flag or
    // needs no instance, classes otherwise).
    public partial class PersonaFisicaJuridicaESType { }
    public partial class PersonaFisicaJuridicaType { }
    public partial class CabeceraTypeRemisionVoluntaria { }
    public partial class CabeceraTypeRemisionRequerimiento { }
    public partial class IDFacturaExpedidaType { }
    public partial class IDFacturaExpedidaBajaType { }
    public partial class DatosPresentacionType { }
    public partial class RegistroFacturacionAnulacionTypeEncadenamiento { }
    public partial class SistemaInformaticoType { }
    public partial class SignatureType { }
    public partial class RespuestaRegFactuSistemaFacturacionType : RespuestaBaseType { }
    public enum TipoOperacionType { }
    public enum SubsanacionType { }
    public enum RechazoPrevioType { }
    public enum RechazoPrevioAnulacionType { }
    public enum SinRegistroPrevioType { }
    public enum GeneradoPorType { }
    public enum EstadoRegistroType { }
    public enum EstadoRegistroSFType { }
    public enum EstadoEnvioType { }
    public enum VersionType { }
    public enum TipoHuellaType { }
}
