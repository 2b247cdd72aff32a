' Holds the declarant record of model 190 as string fields with preset defaults: "1" for the
' record type, "190" for the model, "T" for the support type and spaces for the trailing filler.
Namespace Modelo190
Public Class RegistroDeclarante
    Public Property TipoRegistro As String = "1"
    Public Property ModeloDeclaracion As String = "190"
    Public Property Ejercicio As String = ""
    Public Property NifDeclarante As String = ""
    Public Property ApeNombreRsoDeclarante As String = ""
    Public Property TipodeSoporte As String = "T"
    Public Property PerConQuienRelacionarseTlf As String = ""
    Public Property PerConQuienRelacionarseNom As String = ""
    Public Property NumIdenDecla As String = ""
    Public Property DeclComploSust As String = ""
    Public Property NumIdenDeclaAnt As String = ""
    Public Property NumTotaldePercepciones As String = ""
    ''' <summary>
    ''' The total of perceptions is held as separate sign, integer part and decimal part strings,
    ''' while the retention total below has only integer and decimal parts.
    ''' </summary>
    Public Property ImpTotPercepcionesSigno As String = ""
    Public Property ImpTotPercepcionesParEnt As String = ""
    Public Property ImpTotPercepcionesParDec As String = ""
    Public Property ImpTotRetencionesParEnt As String = ""
    Public Property ImpTotRetencionesParDec As String = ""
    Public Property CorreoElectronicoPerConQuienRelacionarse As String = ""
    ''' <summary>
    ''' PadRight widens the one-space string to a total width, so this default is 262 spaces, not
    ''' 263; SelloElectronico below works the same way, giving 13.
    ''' </summary>
    Public Property Blancos As String = " ".PadRight(262, " "c)
    Public Property SelloElectronico As String = " ".PadRight(13, " "c)
End Class
End Namespace
