' Holds one mail attachment: its path, file name and raw bytes.
Namespace Correo
Public Class FicheroAdjunto
    Public Property Ruta As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
End Class

End Namespace
