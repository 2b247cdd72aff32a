Imports System.IO
Imports System.IO.Compression

Public Class zip
    ''' <summary>
    ''' Builds an in-memory ZIP with one entry for each file: the key is the entry name, the
    ''' value its content.
    ''' </summary>
    Public Shared Function ComprimirArchivos(Archivos As Dictionary(Of String, Byte())) As Byte()
        Dim ms As New MemoryStream
        ' The archive writes its central directory on Dispose, so ms is read only after that.
        Using archivo As New ZipArchive(ms, ZipArchiveMode.Create, True)
            For Each fichero As KeyValuePair(Of String, Byte()) In Archivos
                Using entrada As Stream = archivo.CreateEntry(fichero.Key).Open()
                    entrada.Write(fichero.Value, 0, fichero.Value.Length)
                End Using
            Next
        End Using
        Return ms.ToArray
    End Function
End Class
