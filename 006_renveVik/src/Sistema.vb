''' <summary>
''' Acceso al sistema operativo.
''' </summary>
Public Class Sistema
    ''' <summary>
    ''' Abre el fichero con el programa que el sistema tiene asociado a su extensión.
    ''' </summary>
    Public Shared Sub EjecutaFichero(Fichero As String)
        Process.Start(New ProcessStartInfo(Fichero) With {.UseShellExecute = True})
    End Sub
End Class
