Imports renveVik.Extensiones

Namespace SEPA3414

Public Class Utilidades
    Sub New()
    End Sub

    ''' <summary>
    ''' Checks every beneficiary IBAN first. It then builds a SEPA credit-transfer initiation
    ''' document with one group header and a single payment block for the ordering party, adds one
    ''' transaction for each beneficiary with a positive amount, and serializes the result to
    ''' FicheroXML. Any failure is rethrown as a new Exception that keeps the original message and
    ''' nests the original as its inner exception.
    ''' </summary>
    Public Shared Sub GeneraXML(Ordenante As Ordenante, ListaBeneficiarios As List(Of Beneficiario), FicheroXML As String, FechaEnvio As Date, FechaEjecucion As Date)
        Try
            Dim Errores As String
            Dim ListaBeneficiariosIBANErroneo As List(Of Beneficiario)
            ' Beneficiaries whose amounts are zero or negative are checked too, even though they
            ' are left out of the file later, so one bad IBAN anywhere stops the whole generation
            ' before anything is built.
            ListaBeneficiariosIBANErroneo = ListaBeneficiarios.Where(Function(x) renveVik.Bancos.Genericas.IBANCorrecto(x.IBAN) = False).ToList()
            Errores = ""
            If ListaBeneficiariosIBANErroneo.Count > 0 Then
                For Each Beneficiario In ListaBeneficiariosIBANErroneo
                    ' Messages build up one line per faulty beneficiary, so the thrown exception
                    ' reports all of them together; for example, two bad IBANs give a two-line
                    ' message.
                    Errores = Errores + "El beneficiacio " + Beneficiario.NOMBRE + " Pago: " + Beneficiario.IdentificacionPago + " tiene un IBAN Incorrecto." + vbCrLf
                Next
            End If
            ' This runs only when at least one IBAN failed; the outer Catch then wraps this
            ' exception again with the same text.
            If Errores <> "" Then Throw New Exception(Errores)
            Dim UltimateGenericOrganisationIdentification1 As SEPA_3414.GenericOrganisationIdentification1()

            ' This one-element array holds the ordering party's identifier, CIF followed by
            ' SUFIJO, and the same array is shared by the initiating party and the debtor below.
            ReDim UltimateGenericOrganisationIdentification1(0)
            UltimateGenericOrganisationIdentification1(0) = New SEPA_3414.GenericOrganisationIdentification1 With {.Id = Ordenante.CIF & Ordenante.SUFIJO}

            Dim xmlObj As New SEPA_3414.Document()
            xmlObj.CstmrCdtTrfInitn = New SEPA_3414.CustomerCreditTransferInitiationV03()
            xmlObj.CstmrCdtTrfInitn.GrpHdr = New SEPA_3414.GroupHeader32()
            xmlObj.CstmrCdtTrfInitn.GrpHdr.MsgId = Now.ToString
            xmlObj.CstmrCdtTrfInitn.GrpHdr.CreDtTm = FechaEnvio.ToString("yyyy-MM-ddTHH:mm:ss")
            ' Only positive amounts are counted, which matches the filter in the transaction loop;
            ' for example, amounts 100, 0 and 25.5 give NbOfTxs "2".
            xmlObj.CstmrCdtTrfInitn.GrpHdr.NbOfTxs = ListaBeneficiarios.Where(Function(X) X.ImporteTransferencia > 0).Count.ToString 'Número transferencias
            ' Formatting with F2 and swapping a comma for a dot forces a dot decimal separator
            ' whatever the current culture; with the amounts above, the sum 125.5 becomes
            ' "125.50".
            xmlObj.CstmrCdtTrfInitn.GrpHdr.CtrlSum = ListaBeneficiarios.Where(Function(X) X.ImporteTransferencia > 0).Sum(Function(x) x.ImporteTransferencia).ToString("F2").Replace(",", ".")
            xmlObj.CstmrCdtTrfInitn.GrpHdr.CtrlSumSpecified = True
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty = New SEPA_3414.PartyIdentification32()
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.Nm = Ordenante.NOMBRE
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.Id = New SEPA_3414.Party6Choice With {.Item = New SEPA_3414.OrganisationIdentification4 With {.Othr = UltimateGenericOrganisationIdentification1}}
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr = New SEPA_3414.PostalAddress6()
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.StrtNm = Ordenante.DOMICILIO
            ' The building number is written only when it is non-empty, so otherwise the element
            ' is left out; the debtor address follows the same rule.
            If Ordenante.NUMERO <> "" Then xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.BldgNb = Ordenante.NUMERO
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.PstCd = Ordenante.CPO
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.TwnNm = Ordenante.CIUDAD
            xmlObj.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.Ctry = Ordenante.PAIS
            '' DATOS EMPRESA
            Dim listaPaymentInstructionInformation3 As New List(Of SEPA_3414.PaymentInstructionInformation3)
            Dim PaymentInstructionInformation3 As New SEPA_3414.PaymentInstructionInformation3
            PaymentInstructionInformation3.PmtInfId = Ordenante.CIF
            PaymentInstructionInformation3.PmtMtd = SEPA_3414.PaymentMethod3Code.TRF 'FIJO
            ' Batch booking, the payment-level count and sum, the service level and the local
            ' instrument are filled only for this one BIC value; for any other BIC the payment
            ' block carries none of them.
            If Ordenante.BIC = "UCJAES2MXXX" Then
                PaymentInstructionInformation3.BtchBookg = False ' Valor Fijo
                PaymentInstructionInformation3.BtchBookgSpecified = True
                ' The group header string is reused here so that both transaction counts always
                ' agree.
                PaymentInstructionInformation3.NbOfTxs = xmlObj.CstmrCdtTrfInitn.GrpHdr.NbOfTxs
                PaymentInstructionInformation3.CtrlSum = ListaBeneficiarios.Where(Function(X) X.ImporteTransferencia > 0).Sum(Function(x) x.ImporteTransferencia)
                PaymentInstructionInformation3.CtrlSumSpecified = True
                PaymentInstructionInformation3.PmtTpInf = New SEPA_3414.PaymentTypeInformation19()
                PaymentInstructionInformation3.PmtTpInf.SvcLvl = New SEPA_3414.ServiceLevel8Choice With {.Item = "SEPA"} 'Valor Fijo
                PaymentInstructionInformation3.PmtTpInf.LclInstrm = New SEPA_3414.LocalInstrument2Choice With {.Item = "SDCL"} 'Valor Fijo
                '' TIPO TRANSFERENCIA
                If ListaBeneficiarios(0).Proposito IsNot Nothing AndAlso ListaBeneficiarios(0).Proposito <> "" Then
                    ' The category purpose for the whole block comes from the first beneficiary
                    ' only, even if that beneficiary's amount is zero; the index requires the list
                    ' to hold at least one element.
                    PaymentInstructionInformation3.PmtTpInf.CtgyPurp = New SEPA_3414.CategoryPurpose1Choice With {.Item = ListaBeneficiarios(0).Proposito}
                End If
            End If


            ' There is only one payment block, so this execution date applies to every
            ' transaction.
            PaymentInstructionInformation3.ReqdExctnDt = FechaEjecucion  'OK

            PaymentInstructionInformation3.Dbtr = New SEPA_3414.PartyIdentification32()
            PaymentInstructionInformation3.Dbtr.Id = New SEPA_3414.Party6Choice With {.Item = New SEPA_3414.OrganisationIdentification4 With {.Othr = UltimateGenericOrganisationIdentification1}}
            PaymentInstructionInformation3.Dbtr.Nm = Ordenante.NOMBRE
            PaymentInstructionInformation3.Dbtr.PstlAdr = New SEPA_3414.PostalAddress6
            PaymentInstructionInformation3.Dbtr.PstlAdr.StrtNm = Ordenante.DOMICILIO
            If Ordenante.NUMERO <> "" Then PaymentInstructionInformation3.Dbtr.PstlAdr.BldgNb = Ordenante.NUMERO
            PaymentInstructionInformation3.Dbtr.PstlAdr.PstCd = Ordenante.CPO
            PaymentInstructionInformation3.Dbtr.PstlAdr.TwnNm = Ordenante.CIUDAD
            PaymentInstructionInformation3.Dbtr.PstlAdr.Ctry = Ordenante.PAIS

            PaymentInstructionInformation3.DbtrAcct = New SEPA_3414.CashAccount16
            ' The ordering party's IBAN is used as it stands; only beneficiary IBANs are validated
            ' above.
            PaymentInstructionInformation3.DbtrAcct.Id = New SEPA_3414.AccountIdentification4Choice With {.Item = Ordenante.IBAN}

            PaymentInstructionInformation3.DbtrAgt = New SEPA_3414.BranchAndFinancialInstitutionIdentification4
            PaymentInstructionInformation3.DbtrAgt.FinInstnId = New SEPA_3414.FinancialInstitutionIdentification7
            PaymentInstructionInformation3.DbtrAgt.FinInstnId.BIC = Ordenante.BIC

            '' DATOS DEL PERCEPTOR
            Dim ListacreditTransferTransactionInformation10 As New List(Of SEPA_3414.CreditTransferTransactionInformation10)
            For Each Beneficiario In ListaBeneficiarios
                ' Beneficiaries with zero or negative amounts are skipped, which keeps the list
                ' consistent with NbOfTxs and CtrlSum in the header.
                If Beneficiario.ImporteTransferencia > 0 Then
                    Dim creditTransferTransactionInformation10 As New SEPA_3414.CreditTransferTransactionInformation10
                    creditTransferTransactionInformation10.PmtId = New SEPA_3414.PaymentIdentification1
                    ' Trimming, padding to 35 and cutting to 35 makes the identifier exactly 35
                    ' characters long. For example, "ABC" becomes ABC followed by 32 spaces, and a
                    ' 40-character value keeps its first 35 characters. The end-to-end id on the
                    ' next line gets the same value.
                    creditTransferTransactionInformation10.PmtId.InstrId = Beneficiario.IdentificacionPago.Trim.PadRight(35, " ").Substring(0, 35)
                    creditTransferTransactionInformation10.PmtId.EndToEndId = Beneficiario.IdentificacionPago.Trim.PadRight(35, " ").Substring(0, 35)

                    ' Unstructured remittance text is added only when a file-level payment
                    ' identification is present.
                    If Beneficiario.IdentificacionPagoFichero <> "" Then
                        creditTransferTransactionInformation10.RmtInf = New SEPA_3414.RemittanceInformation5()
                        creditTransferTransactionInformation10.RmtInf.Ustrd = {Beneficiario.IdentificacionPagoFichero}
                    End If
                    '' TIPO TRANSFERENCIA
                    If Beneficiario.Proposito <> "" Then
                        'FUNCIONALIDAD SALDO Y TRANSFERENCIA EN EL DIA(OBLIGATORIO EL PROPOSITO)
                        creditTransferTransactionInformation10.PmtTpInf = New SEPA_3414.PaymentTypeInformation19()
                        '' TIPO TRANSFERENCIA
                        If Ordenante.ENELMISMODIA Then
                            ' The per-transaction service level and local instrument are set only
                            ' when the ordering party asks for same-day execution and the
                            ' beneficiary has a purpose. The category purpose below is set
                            ' whenever the purpose is non-empty.
                            creditTransferTransactionInformation10.PmtTpInf.SvcLvl = New SEPA_3414.ServiceLevel8Choice With {.Item = "SEPA"}          'No obligatorio
                            creditTransferTransactionInformation10.PmtTpInf.LclInstrm = New SEPA_3414.LocalInstrument2Choice With {.Item = "SDCL"}    'No obligatorio
                        End If

                        creditTransferTransactionInformation10.PmtTpInf.CtgyPurp = New SEPA_3414.CategoryPurpose1Choice With {.Item = Beneficiario.Proposito}
                    End If

                    ' This uses the same culture-independent formatting as the header control sum;
                    ' for example, 1234.5 gives "1234.50".
                    Dim CtrlSum As String = Beneficiario.ImporteTransferencia.ToString("F2").Replace(",", ".")
                    creditTransferTransactionInformation10.Amt = New SEPA_3414.AmountType3Choice With {.Item = New SEPA_3414.ActiveOrHistoricCurrencyAndAmount With {.Ccy = "EUR", .Value = CtrlSum}}
                    ' The debtor bears the charges on every transaction.
                    creditTransferTransactionInformation10.ChrgBr = SEPA_3414.ChargeBearerType1Code.DEBT                              'OK

                    creditTransferTransactionInformation10.CdtrAgt = New SEPA_3414.BranchAndFinancialInstitutionIdentification4
                    ' The creditor agent gets an empty institution identification; no BIC is set
                    ' for beneficiaries.
                    creditTransferTransactionInformation10.CdtrAgt.FinInstnId = New SEPA_3414.FinancialInstitutionIdentification7

                    creditTransferTransactionInformation10.Cdtr = New SEPA_3414.PartyIdentification32()
                    creditTransferTransactionInformation10.Cdtr.Nm = Beneficiario.NOMBRE.ConvierteAAlfanumerico("ÁÉÍÓÚáéíóúÑñÜü", "AEIOUaeiouNnUu", "ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyz0123456789,.")

                    creditTransferTransactionInformation10.CdtrAcct = New SEPA_3414.CashAccount16
                    creditTransferTransactionInformation10.CdtrAcct.Id = New SEPA_3414.AccountIdentification4Choice With {.Item = Beneficiario.IBAN}


                    ListacreditTransferTransactionInformation10.Add(creditTransferTransactionInformation10)
                End If
            Next
            ' Transactions are attached only after the loop; if no beneficiary has a positive
            ' amount, the array is empty.
            PaymentInstructionInformation3.CdtTrfTxInf = ListacreditTransferTransactionInformation10.ToArray
            listaPaymentInstructionInformation3.Add(PaymentInstructionInformation3)
            xmlObj.CstmrCdtTrfInitn.PmtInf = listaPaymentInstructionInformation3.ToArray
            ' Serialization comes last, so no file is written when validation or building fails.
            renveVik.Utilidades.serializar(xmlObj, FicheroXML)

        Catch ex As Exception
            ' Wrapping keeps the message and nests the original exception as InnerException.
            Throw New Exception(ex.Message, ex)

        End Try

    End Sub
End Class

End Namespace
