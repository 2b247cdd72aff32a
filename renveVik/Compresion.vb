' Turns a string into its UTF-8 bytes, gzip-compressed, and returns them as an array.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Public Class Compresion
	Public Shared Function ComprimirCadena(ByVal Cadena As String) As Byte()
		Dim ms As New MemoryStream()
		Dim gs As New GZipStream(ms, CompressionMode.Compress)
		Dim sw As New BinaryWriter(gs)
		sw.Write(Encoding.UTF8.GetBytes(Cadena))
		' Closing flushes the gzip footer before ToArray, which still works on the closed
		' MemoryStream.
		sw.Close()
		Return ms.ToArray()
	End Function
End Class
