Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Public Class pdf
    ''' <summary>
    ''' Merges the PDFs, in the order given, into one file FicheroDestino. Throws
    ''' tsPDFUtilException when the file exists and Sobrescribir is False. Contraseña, when given,
    ''' is the password needed to open the result; CerrarOrigenes closes the source streams.
    ''' </summary>
    Public Shared Sub UnePdfs(Pdfs As Stream(), FicheroDestino As String, Sobrescribir As Boolean, Comprimir As Boolean, Contraseña As String, CerrarOrigenes As Boolean)
        If Not Sobrescribir AndAlso File.Exists(FicheroDestino) Then
            Throw New tsPDFUtilException("El fichero " & FicheroDestino & " ya existe", "FICHERO_EXISTE")
        End If
        Using destino As New PdfDocument
            For Each origen As Stream In Pdfs
                Using documento As PdfDocument = PdfReader.Open(origen, PdfDocumentOpenMode.Import)
                    For Each pagina As PdfPage In documento.Pages
                        destino.AddPage(pagina)
                    Next
                End Using
                If CerrarOrigenes Then origen.Close()
            Next
            destino.Options.CompressContentStreams = Comprimir
            If Not String.IsNullOrEmpty(Contraseña) Then destino.SecuritySettings.UserPassword = Contraseña
            destino.Save(FicheroDestino)
        End Using
    End Sub
End Class
