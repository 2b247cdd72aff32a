Imports System.IO
Imports System.IO.Compression
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

''' <summary>
''' Tests for merging PDFs with pdf.UnePdfs and for building ZIP archives with
''' zip.ComprimirArchivos.
''' </summary>
Public Class PdfZipTests

    ' A PDF whose pages are as wide, in points, as the values given.
    Private Shared Function CreaPdf(ParamArray anchos As Integer()) As MemoryStream
        Dim ms As New MemoryStream
        Using doc As New PdfDocument
            For Each ancho As Integer In anchos
                doc.AddPage().Width = PdfSharp.Drawing.XUnit.FromPoint(ancho)
            Next
            ' Saving with False keeps the MemoryStream open after the document is disposed, so the
            ' stream can still be read after the Using block.
            doc.Save(ms, False)
        End Using
        ' The stream is rewound so that reading starts at the PDF header, not at the end where
        ' Save left it.
        ms.Position = 0
        Return ms
    End Function

    <Fact>
    Public Sub UnePdfs_UneLasPaginasEnOrden()
        Dim destino As String = Path.GetTempFileName()
        Dim origenes As MemoryStream() = {CreaPdf(200, 250), CreaPdf(300)}

        ' All pages of the first source come before those of the second, so the widths read back
        ' are 200, 250 and 300.
        pdf.UnePdfs(origenes, destino, True, True, Nothing, True)

        Using leido As PdfDocument = PdfReader.Open(destino, PdfDocumentOpenMode.Import)
            ' Widths come back as doubles in points, so they are rounded before they are compared.
            Assert.Equal({200.0, 250.0, 300.0}, leido.Pages.Cast(Of PdfPage).Select(Function(p) Math.Round(p.Width.Point)))
        End Using
        ' UnePdfs is expected to close the source streams once it has merged them.
        Assert.False(origenes(0).CanRead)
        File.Delete(destino)
    End Sub

    <Fact>
    Public Sub UnePdfs_SinSobrescribir_FalloSiElFicheroExiste()
        ' GetTempFileName creates the empty file, so the destination already exists when the merge
        ' starts.
        Dim destino As String = Path.GetTempFileName()

        Dim ex = Assert.Throws(Of tsPDFUtilException)(Sub() pdf.UnePdfs({CreaPdf(200)}, destino, False, True, Nothing, True))

        Assert.Equal("FICHERO_EXISTE", ex.ErrorCode)
        ' The length is still 0, which shows that nothing was written before the refusal.
        Assert.Equal(0, New FileInfo(destino).Length)
        File.Delete(destino)
    End Sub

    <Fact>
    Public Sub ComprimirArchivos_DaUnZipConCadaFichero()
        Dim archivos As New Dictionary(Of String, Byte()) From {{"a.pdf", {1, 2, 3}}, {"b.xml", {}}}

        ' Entries keep the dictionary's order, and the empty byte array gives an entry of length
        ' 0.
        Using archivo As New ZipArchive(New MemoryStream(zip.ComprimirArchivos(archivos)))
            Assert.Equal({"a.pdf", "b.xml"}, archivo.Entries.Select(Function(e) e.FullName))
            Dim contenido As New MemoryStream
            archivo.GetEntry("a.pdf").Open().CopyTo(contenido)
            Assert.Equal(New Byte() {1, 2, 3}, contenido.ToArray)
            Assert.Equal(0, archivo.GetEntry("b.xml").Length)
        End Using
    End Sub

End Class
