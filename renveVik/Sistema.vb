''' <summary>
''' Access to the operating system.
''' </summary>
Public Class Sistema
    ''' <summary>
    ''' Opens the file with the program the system associates with its extension.
    ''' </summary>
    Public Shared Sub EjecutaFichero(Fichero As String)
        Process.Start(New ProcessStartInfo(Fichero) With {.UseShellExecute = True})
    End Sub
End Class
