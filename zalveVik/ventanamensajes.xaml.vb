''' <summary>
''' Code-behind for the messages window, with no members of its own.
''' </summary>
Public Class VentanaMensajes
End Class
