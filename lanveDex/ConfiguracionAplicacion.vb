''' <summary>
''' Serializable container holding three path strings as public read-write properties.
''' </summary>
<Serializable()>
Public Class ConfiguracionAplicacion
    Public Property RutaAplicacion As String
    Public Property RutaActualizador As String
    Public Property RutaPublicado As String
End Class
