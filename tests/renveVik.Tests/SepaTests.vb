Imports System.Globalization
Imports System.IO
Imports renveVik.Bancos.SEPA
Imports renveVik.SEPA3414

Public Class SepaTests
    ''' <summary>
    ''' Both namespaces must match the ones the generators write. Otherwise every Element lookup
    ''' returns Nothing and reading its Value throws.
    ''' </summary>
    Private Shared ReadOnly Pain008 As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
    Private Shared ReadOnly Pain001 As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"

    ''' <summary>
    ''' Returns the value of every element with that name, in document order, so one check covers
    ''' all payment groups at once.
    ''' </summary>
    Private Shared Function Valores(doc As XDocument, nombre As XName) As String()
        Return doc.Descendants(nombre).Select(Function(x) x.Value).ToArray
    End Function

    ''' <summary>
    ''' The mandate id, concept and holder name are built from the reference, so each receipt can be
    ''' traced in the output.
    ''' </summary>
    Private Shared Function Recibo(referencia As String, importe As Decimal, iban As String) As DatosRecibo
        Return New DatosRecibo With {.CodigoReferencia = referencia, .Importe = importe, .Concepto = "Cuota " & referencia,
            .CodigoReferenciaMandato = "M-" & referencia, .FechaMandato = #2020-03-15#, .NombreTitularDomiciliacion = "Titular " & referencia,
            .CuentaAdeudo = New DatosCuenta With {.IBAN = iban, .BIC = "CAIXESBBXXX"}}
    End Function

    <Fact>
    Public Sub GeneraFichero19_14xml_EscribeUnGrupoPorAcreedorConTotalesYMandatos()
        ' The presenter's NIF is the same as the first creditor's, yet each creditor still gets
        ' its own group.
        Dim datos As New DatosFichero With {.ReferenciaIdentificativa = "REM-2026-01", .FechaCargo = #2026-12-20#,
            .Presentador = New DatosAcreedor With {.Nombre = "Presentador SL", .NIF = "B12345678", .Sufijo = "000"}}
        For Each nif In {"B12345678", "A87654321"}
            datos.Acreedores.Add(New DatosAcreedor With {.Nombre = "Acreedor " & nif, .NIF = nif, .Sufijo = "001", .CodigoPais = "ES",
                .CuentaAbono = New DatosCuenta With {.IBAN = "ES9121000418450200051332", .BIC = "CAIXESBBXXX"}})
        Next
        ' 10.125 is written as 10.13: the half cent rounds up, away from zero, not down to the
        ' even 10.12.
        datos.Acreedores(0).DatosRecibo.AddRange({Recibo("R1", 10.125D, "ES1700491500051234567890"), Recibo("R2", 20D, "ES7921000813610123456789")})
        datos.Acreedores(1).DatosRecibo.Add(Recibo("R3", 5.5D, "ES9121000418450200051332"))
        Dim fichero = Path.GetTempFileName()

        renveVik.SEPA1914xml.Utilidades.GeneraFichero19_14xml(datos, fichero)

        Dim doc = XDocument.Load(fichero)
        Dim cabecera = doc.Root.Element(Pain008 + "CstmrDrctDbtInitn").Element(Pain008 + "GrpHdr")
        Assert.Equal("REM-2026-01", cabecera.Element(Pain008 + "MsgId").Value)
        ' The header totals are 3 receipts and 10.13 + 20 + 5.5 = 35.63.
        Assert.Equal("3", cabecera.Element(Pain008 + "NbOfTxs").Value)
        Assert.Equal(35.63D, Decimal.Parse(cabecera.Element(Pain008 + "CtrlSum").Value, CultureInfo.InvariantCulture))
        Dim grupos = doc.Root.Descendants(Pain008 + "PmtInf").ToList
        ' There is one PmtInf per creditor, in insertion order. The first holds R1 and R2 (10.13 +
        ' 20 = 30.13); the second holds only R3.
        Assert.Equal({"2", "1"}, grupos.Select(Function(g) g.Element(Pain008 + "NbOfTxs").Value))
        Assert.Equal({30.13D, 5.5D}, grupos.Select(Function(g) Decimal.Parse(g.Element(Pain008 + "CtrlSum").Value, CultureInfo.InvariantCulture)))
        ' The creditor scheme id is the one CalcularIdentificadorSEPA builds from that creditor's
        ' NIF and its suffix 001, not from the presenter's suffix.
        Assert.Equal(renveVik.Bancos.Genericas.CalcularIdentificadorSEPA("A87654321", "ES", "001"), grupos(1).Element(Pain008 + "CdtrSchmeId").Descendants(Pain008 + "Id").Last.Value)
        Assert.Equal({"2026-12-20", "2026-12-20"}, Valores(doc, Pain008 + "ReqdColltnDt"))
        ' Each receipt is sent as a recurring collection on the given charge date.
        Assert.Equal({"RCUR", "RCUR"}, Valores(doc, Pain008 + "SeqTp"))
        ' Amounts are written with only the decimals they need, so 20 and 5.5 have no trailing
        ' zeros.
        Assert.Equal({"10.13", "20", "5.5"}, Valores(doc, Pain008 + "InstdAmt"))
        Assert.Equal({"M-R1", "M-R2", "M-R3"}, Valores(doc, Pain008 + "MndtId"))
        Assert.Equal({"2020-03-15", "2020-03-15", "2020-03-15"}, Valores(doc, Pain008 + "DtOfSgntr"))
        Assert.Equal({"ES1700491500051234567890", "ES7921000813610123456789", "ES9121000418450200051332"},
                     doc.Descendants(Pain008 + "DbtrAcct").Select(Function(x) x.Value))
        Assert.Equal({"Cuota R1", "Cuota R2", "Cuota R3"}, Valores(doc, Pain008 + "Ustrd"))
        ' Each group gets its own payment id.
        Assert.Equal(2, Valores(doc, Pain008 + "PmtInfId").Distinct.Count)
        ' A second half cent: the group total adds the amounts as written, 10.13 + 20 + 0.13.
        datos.Acreedores(0).DatosRecibo.Add(Recibo("R4", 0.125D, "ES9121000418450200051332"))
        ' The second run overwrites the same file.
        renveVik.SEPA1914xml.Utilidades.GeneraFichero19_14xml(datos, fichero)
        ' Rounding the exact sum of 30.25 would instead give 30.25.
        Assert.Equal("30.26", XDocument.Load(fichero).Root.Descendants(Pain008 + "PmtInf").First.Element(Pain008 + "CtrlSum").Value)
        File.Delete(fichero)
    End Sub

    Private Shared Function Ordenante() As Ordenante
        Return New Ordenante With {.CIF = "B12345678", .SUFIJO = "000", .NOMBRE = "Ordenante SL", .DOMICILIO = "Calle Uno",
            .NUMERO = "1", .CPO = "41001", .CIUDAD = "Sevilla", .PAIS = "ES", .IBAN = "ES9121000418450200051332", .BIC = "UCJAES2MXXX"}
    End Function

    <Fact>
    Public Sub GeneraXML_EnEspañol_EscribeImportesConPuntoYOmiteLosNoPositivos()
        ' The current culture is kept so it can be restored, since it belongs to the thread and
        ' later tests would otherwise see es-ES.
        Dim cultura = CultureInfo.CurrentCulture
        ' Spanish uses a comma for decimals, but the XML must still use a point.
        CultureInfo.CurrentCulture = New CultureInfo("es-ES")
        Dim fichero = Path.GetTempFileName()
        Try
            Dim beneficiarios As New List(Of Beneficiario) From {
                New Beneficiario With {.NOMBRE = "Peña & Cía, S.L.", .IBAN = "ES1700491500051234567890", .ImporteTransferencia = 1234.5, .IdentificacionPago = "PAGO1", .IdentificacionPagoFichero = "Factura 1"},
                New Beneficiario With {.NOMBRE = "Otro", .IBAN = "ES7921000813610123456789", .ImporteTransferencia = 100.25, .IdentificacionPago = "PAGO2"},
                New Beneficiario With {.NOMBRE = "Cero", .IBAN = "ES9121000418450200051332", .ImporteTransferencia = 0, .IdentificacionPago = "PAGO3"}}

            ' The creation time and the execution date are passed in so that the output can be
            ' compared exactly.
            SEPA3414.Utilidades.GeneraXML(Ordenante(), beneficiarios, fichero, #2026-12-15 10:30:00#, #2026-12-18#)

            Dim doc = XDocument.Load(fichero)
            Dim cabecera = doc.Root.Element(Pain001 + "CstmrCdtTrfInitn").Element(Pain001 + "GrpHdr")
            Assert.Equal("2026-12-15T10:30:00", cabecera.Element(Pain001 + "CreDtTm").Value)
            ' The zero transfer is left out, giving 2 transactions and 1234.5 + 100.25 = 1334.75.
            Assert.Equal("2", cabecera.Element(Pain001 + "NbOfTxs").Value)
            Assert.Equal("1334.75", cabecera.Element(Pain001 + "CtrlSum").Value)
            ' Everything goes into a single PmtInf whose totals repeat the header's.
            Assert.Equal({"2", "1334.75"}, {"NbOfTxs", "CtrlSum"}.Select(Function(n) doc.Root.Descendants(Pain001 + "PmtInf").Single.Element(Pain001 + n).Value))
            Assert.Equal({"2026-12-18"}, Valores(doc, Pain001 + "ReqdExctnDt"))
            ' These instructed amounts carry two decimals, so 1234.5 is written as 1234.50, unlike
            ' the pain.008 amounts.
            Assert.Equal({"1234.50", "100.25"}, Valores(doc, Pain001 + "InstdAmt"))
            Assert.Equal({"ES1700491500051234567890", "ES7921000813610123456789"}, doc.Descendants(Pain001 + "CdtrAcct").Select(Function(x) x.Value))
            ' Names are reduced to plain characters: ñ and í lose their accents and & becomes a
            ' space. "Peña & Cía" therefore has three spaces between Pena and Cia.
            Assert.Equal({"Pena   Cia, S.L.", "Otro"}, doc.Descendants(Pain001 + "Cdtr").Select(Function(x) x.Element(Pain001 + "Nm").Value))
        Finally
            ' The culture is restored in Finally so that a failed assertion cannot leave es-ES for
            ' other tests.
            CultureInfo.CurrentCulture = cultura
            File.Delete(fichero)
        End Try
    End Sub

    <Fact>
    Public Sub GeneraXML_RechazaBeneficiarioConIBANErroneo()
        ' This name does not exist yet, so the final check shows that no file is created when
        ' validation fails.
        Dim fichero = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString & ".xml")
        Dim beneficiarios As New List(Of Beneficiario) From {
            New Beneficiario With {.NOMBRE = "Bueno", .IBAN = "ES9121000418450200051332", .ImporteTransferencia = 10, .IdentificacionPago = "PAGO1"},
            New Beneficiario With {.NOMBRE = "Malo", .IBAN = "ES9121000418450200051333", .ImporteTransferencia = 10, .IdentificacionPago = "PAGO2"}}

        Dim ex = Assert.Throws(Of Exception)(Sub() SEPA3414.Utilidades.GeneraXML(Ordenante(), beneficiarios, fichero, Now, Today))

        ' The message names only the beneficiary with the wrong IBAN, together with its payment
        ' id.
        Assert.Contains("Malo Pago: PAGO2", ex.Message)
        Assert.DoesNotContain("Bueno", ex.Message)
        Assert.False(File.Exists(fichero))
    End Sub
End Class
