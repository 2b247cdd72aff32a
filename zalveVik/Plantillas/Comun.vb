' Shares one dark-gray brush as a common text colour.
Imports System.Windows.Media
Namespace Plantillas
Public Class Comun
    Public Shared ColorTexto As New SolidColorBrush(Colors.DarkGray)
End Class
End Namespace
