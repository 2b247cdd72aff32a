' Holds the values for one perceptor record of the Modelo 190 as mutable auto-properties, with no
' methods, validation or formatting of its own. Strings start with a value here except
' TipoRegistro, and every Double starts at zero. Most amounts are a Double paired with two strings
' ending in ParEnt/ParDec or Ent/Dec. Nothing in the class keeps those three values in step.
Namespace Modelo190
Public Class RegistroPerceptor
    ''' <summary>
    ''' TipoRegistro is the only String property without an initializer, so it starts as Nothing;
    ''' calling a string method on it before it is assigned throws NullReferenceException.
    ''' </summary>
    Property TipoRegistro As String
    ''' <summary>
    ''' Siempre "190"
    ''' </summary>
    Property ModeloDeclaracion As String = "190"
    ''' <summary>
    ''' Siempre "2024" o "0000" si es devengo
    ''' </summary>
    Property Ejercicio As String = ""
    ''' <summary>
    ''' Nif de la empresa
    ''' </summary>
    Property NifDeclarante As String = ""
    Property NifPerceptor As String = ""
    ''' <summary>
    ''' NIF del representante legal, solo si es rcargado al cobro
    ''' </summary>
    Property NifRepresentateLegal As String = ""
    ''' <summary>
    ''' Nombre perceptor (Posicionesl  44 en adelante) 
    ''' </summary>
    Property ApeNombreRsoPerceptor As String = ""
    ''' <summary>
    ''' CodigoProvincial defaults to "41" rather than empty, so a record built without setting it
    ''' still carries that code.
    ''' </summary>
    Property CodigoProvincial As String = "41"
    Property ClavePercepcion As String = ""
    Property SubClave As String = ""
    Property PerDineNoIncaLabSigno As String = ""
    ''' <summary>
    ''' The Double and its ParEnt and ParDec strings are independent auto-properties. Assigning
    ''' 1234.56 to PerDineNoIncaLabPerint leaves both strings empty, so whoever fills the record
    ''' must set all three together; the same holds for every such triplet below.
    ''' </summary>
    Property PerDineNoIncaLabPerint As Double = 0
    Property PerDineNoIncaLabPerintParEnt As String = ""
    Property PerDineNoIncaLabPerintParDec As String = ""
    Property PerDineNoIncaLabRetPra As Double = 0
    Property PerDineNoIncaLabRetPraParEnt As String = ""
    Property PerDineNoIncaLabRetPraParDec As String = ""
    Property PerEspNoIncaLabSigno As String = ""
    Property PerEspNoIncaLabPerint As Double = 0
    Property PerEspNoIncaLabPerintParEnt As String = ""
    Property PerEspNoIncaLabPerintParDec As String = ""
    Property PerEspNoIncaLabRetPra As Double = 0
    Property PerEspNoIncaLabRetPraParEnt As String = ""
    Property PerEspNoIncaLabRetPraParDec As String = ""
    Property PerEspNoIncaLabRetRep As Double = 0
    Property PerEspNoIncaLabRetRepParEnt As String = ""
    Property PerEspNoIncaLabRetRepParDec As String = ""
    ''' <summary>
    ''' EjercicioDevengo starts as "0000" while Ejercicio starts as an empty string, so each must be
    ''' assigned explicitly per record.
    ''' </summary>
    Property EjercicioDevengo As String = "0000"
    Property CeutaOMelilla As String = ""
    Property AñoNacimiento As String = ""
    Property SituacionFamilia As String = ""
    Property NifConyuge As String = ""
    Property Discapacidad As String = ""
    Property ContratoRelacion As String = ""
    Property Guion As String = ""
    Property MovilidadGeografica As String = ""
    Property ReduccionesAplicable As String = ""
    Property GastosDeducibles As Double = 0
    Property GastosDeduciblesEnt As String = ""
    Property GastosDeduciblesDec As String = ""
    Property PensionCompensatoria As Double = 0
    Property PensionCompensatoriaEnt As String = ""
    Property PensionCompensatoriaDec As String = ""
    Property AnualidadporAlimentos As Double = 0
    Property AnualidadporAlimentosEnt As String = ""
    Property AnualidadporAlimentosDec As String = ""
    Property HijosyOtrosDecendientes As String = ""
    Property HijosyOtrosDecendientesConDiscapacidad As String = ""
    Property Ascendientes As String = ""
    Property AscendientesConDiscapacidad As String = ""
    Property Com3PrimerosHijos As String = ""
    Property ComuPresVivHab As String = ""
    Property PerDineDerIncaLabSigno As String = ""
    Property PerDineIncaLabPerint As Double = 0
    Property PerDineIncaLabPerintParEnt As String = ""
    Property PerDineIncaLabPerintParDec As String = ""
    Property PerDineIncaLabRetPra As Double = 0
    Property PerDineIncaLabRetPraParEnt As String = ""
    Property PerDineIncaLabRetPraParDec As String = ""
    Property PerEspDerIncaLabSigno As String = ""
    Property PerEspIncaLabPerint As Double = 0
    Property PerEspIncaLabPerintParEnt As String = ""
    Property PerEspIncaLabPerintParDec As String = ""
    Property PerEspIncaLabRetPra As Double = 0
    Property PerEspIncaLabRetPraParEnt As String = ""
    Property PerEspIncaLabRetPraParDec As String = ""
    Property PerEspIncaLabRetRep As Double = 0
    Property PerEspIncaLabRetRepParEnt As String = ""
    Property PerEspIncaLabRetRepParDec As String = ""
    ''' <summary>
    ''' Both totals are plain Doubles without companion strings, and nothing in the class sums the
    ''' other amounts into them.
    ''' </summary>
    Property TotalPercepcionesIntegras As Double = 0
    Property TotalRetencionesIntegras As Double = 0
    ''' <summary>
    ''' PadRight(179, " "c) on a one-space string yields exactly 179 spaces; the property is
    ''' writable, and nothing here keeps that length fixed.
    ''' </summary>
    Property Blancos As String = " ".PadRight(179, " "c)
End Class
End Namespace
