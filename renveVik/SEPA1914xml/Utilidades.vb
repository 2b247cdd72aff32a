' Builds a SEPA CORE direct-debit initiation document from a DatosFichero and writes it as XML to
' the given path. The shared method first resolves the output file and then fills the group
' header. It then walks each creditor, building one payment-information block with one transaction
' per receipt. Receipt count and amount totals are gathered during that walk and copied into the
' header only afterwards. Serialization is the last step, so an exception while building writes no
' new file.
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports renveVik.Bancos.SEPA
Imports renveVik.Extensiones

Namespace SEPA1914xml

    Public Class Utilidades
        ''' <summary>
        ''' Genera el fichero XML con el formato especificado según las normas SEPA
        ''' </summary>
        Public Shared Sub GeneraFichero19_14xml(ByVal Datos As renveVik.Bancos.SEPA.DatosFichero, ByVal FicheroXML As String, Optional ByVal Sobreescribir As Boolean = True)
            ' Both totals grow across all creditors and reach the header only after the loop, so a
            ' file with no creditors reports zero transactions and a zero control sum.
            Dim TotalRecibos As Integer
            Dim TotalFichero As Decimal
            Try
                ' Si se ha de sobreescribir
                If Sobreescribir = True Then
                    ' Si el fichero existe
                    If System.IO.File.Exists(FicheroXML) Then
                        ' Lo borramos
                        System.IO.File.Delete(FicheroXML)
                    End If
                Else
                    ' Si el fichero existe
                    If System.IO.File.Exists(FicheroXML) Then
                        ' Lanzamos error
                        Throw New Exception("Fichero " & FicheroXML & " existente")
                    End If
                End If


                Dim SEPA_XML As New SEPA_1914XML.Document
                SEPA_XML.CstmrDrctDbtInitn = New SEPA_1914XML.CustomerDirectDebitInitiationV02

                SEPA_XML.CstmrDrctDbtInitn.GrpHdr = New SEPA_1914XML.GroupHeader39

                ' Referencia fichero
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.MsgId = Datos.ReferenciaIdentificativa.ToString
                ' Fecha creación del fichero
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.CreDtTm = Now
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.CtrlSumSpecified = True


                ' Presentador
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.InitgPty = New SEPA_1914XML.PartyIdentification32
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.InitgPty.Nm = Datos.Presentador.Nombre
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.InitgPty.Id = New SEPA_1914XML.Party6Choice
                Const TipoIdentificacion As String = "CORE" 'El único tipo de identificación para la domiciliación es el tipo Core y siempre debe reportarse.
                ' The initiating party is identified by a single Other entry whose Id is derived
                ' from the presenter's NIF, country ES and suffix, and which is tagged with the
                ' scheme code CORE.
                Dim OtroIDPart(0) As SEPA_1914XML.GenericOrganisationIdentification1
                Dim ProprietaryE As New SEPA_1914XML.OrganisationIdentificationSchemeName1Choice
                ProprietaryE.Item = TipoIdentificacion
                ProprietaryE.ItemElementName = SEPA_1914XML.ItemChoiceType.Cd
                OtroIDPart(0) = New SEPA_1914XML.GenericOrganisationIdentification1 With {
        .Id = renveVik.Bancos.Genericas.CalcularIdentificadorSEPA(Datos.Presentador.NIF, "ES", Datos.Presentador.Sufijo),
        .SchmeNm = ProprietaryE
      }
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.InitgPty.Id.Item = New SEPA_1914XML.OrganisationIdentification4 With {
        .Othr = OtroIDPart
      }

                ' Comenzamos a recorrer los grupos por acreedores
                Dim PmtInfs As New List(Of SEPA_1914XML.PaymentInstructionInformation4)
                Dim Acreedor As New DatosAcreedor
                For Each Acreedor In Datos.Acreedores
                    ' Each creditor becomes its own block, whose id joins the creditor's SEPA
                    ' identifier and the file reference with a hyphen. Every block gets the same
                    ' collection date, sequence type and category purpose.
                    Dim PmtInf As New SEPA_1914XML.PaymentInstructionInformation4

                    ' Referencia del grupo
                    PmtInf.PmtInfId = renveVik.Bancos.Genericas.CalcularIdentificadorSEPA(Acreedor.NIF, "ES", Acreedor.Sufijo) & "-" & Datos.ReferenciaIdentificativa.ToString
                    ' Forma de pago
                    PmtInf.PmtMtd = SEPA_1914XML.PaymentMethod2Code.DD
                    ' NbOfTxs is the receipt count, which matches the number of transactions
                    ' appended to this block further down.
                    PmtInf.BtchBookg = True
                    PmtInf.NbOfTxs = Acreedor.DatosRecibo.Count
                    ' Each amount is rounded away from zero to 2 decimals, as InstdAmt is, e.g. 10.125
                    ' becomes 10.13. The header totals below add up these group values, so the header
                    ' equals the sum of the group CtrlSums.
                    PmtInf.CtrlSum = Acreedor.DatosRecibo.Sum(Function(x) Math.Round(x.Importe, 2, MidpointRounding.AwayFromZero))
                    TotalRecibos += Acreedor.DatosRecibo.Count
                    ' The header total adds group sums that are already rounded. For example,
                    ' groups of 10.13 and 5.00 give 15.13.
                    TotalFichero += PmtInf.CtrlSum

                    PmtInf.PmtTpInf = New SEPA_1914XML.PaymentTypeInformation20
                    PmtInf.PmtTpInf.LclInstrm = New SEPA_1914XML.LocalInstrument2Choice With {
                        .ItemElementName = SEPA_1914XML.ItemChoiceType5.Cd,
                        .Item = "CORE"
                      }
                    PmtInf.PmtTpInf.SeqTpSpecified = True
                    ' Every transaction in every block is declared as a recurrent collection,
                    ' RCUR, with category purpose TRAD, and no per-receipt sequence type is
                    ' distinguished.
                    PmtInf.PmtTpInf.SeqTp = SEPA_1914XML.SequenceType1Code.RCUR
                    PmtInf.PmtTpInf.CtgyPurp = New SEPA_1914XML.CategoryPurpose1Choice With {
                        .ItemElementName = SEPA_1914XML.ItemChoiceType6.Cd,
                        .Item = "TRAD"
                      }


                    ' Fecha de cobro
                    PmtInf.ReqdColltnDt = Datos.FechaCargo

                    ' Acreedor
                    PmtInf.Cdtr = New SEPA_1914XML.PartyIdentification32
                    PmtInf.Cdtr.Nm = Acreedor.Nombre

                    PmtInf.Cdtr.PstlAdr = New SEPA_1914XML.PostalAddress6
                    PmtInf.Cdtr.PstlAdr.StrtNm = Acreedor.Direccion
                    PmtInf.Cdtr.PstlAdr.PstCd = Acreedor.CodigoPostal
                    PmtInf.Cdtr.PstlAdr.TwnNm = Acreedor.Municipio
                    PmtInf.Cdtr.PstlAdr.Ctry = Acreedor.CodigoPais

                    ' Cuenta del acreedor
                    PmtInf.CdtrAcct = New SEPA_1914XML.CashAccount16
                    PmtInf.CdtrAcct.Id = New SEPA_1914XML.AccountIdentification4Choice With {
                        .Item = Acreedor.CuentaAbono.IBAN
                      }
                    PmtInf.CdtrAcct.Ccy = "EUR"

                    ' Agente acreedor
                    PmtInf.CdtrAgt = New SEPA_1914XML.BranchAndFinancialInstitutionIdentification4
                    PmtInf.CdtrAgt.FinInstnId = New SEPA_1914XML.FinancialInstitutionIdentification7 With {
                        .BIC = Acreedor.CuentaAbono.BIC
                     }
                    ' The charge bearer is SLEV. Like the other Specified flags set here,
                    ' ChrgBrSpecified must be True for the XmlSerializer to emit the optional
                    ' value.
                    PmtInf.ChrgBr = SEPA_1914XML.ChargeBearerType1Code.SLEV
                    PmtInf.ChrgBrSpecified = True

                    ' Identificador del acreedor
                    PmtInf.CdtrSchmeId = New SEPA_1914XML.PartyIdentification32
                    PmtInf.CdtrSchmeId.Id = New SEPA_1914XML.Party6Choice
                    ' The creditor scheme id uses the same identifier calculation as the block id,
                    ' but it is tagged with the proprietary scheme name SEPA rather than a code.
                    Dim tmpID(0) As SEPA_1914XML.GenericOrganisationIdentification1
                    Dim tmpPROP As New SEPA_1914XML.OrganisationIdentificationSchemeName1Choice
                    tmpPROP.Item = "SEPA"
                    tmpPROP.ItemElementName = SEPA_1914XML.ItemChoiceType.Prtry
                    tmpID(0) = New SEPA_1914XML.GenericOrganisationIdentification1 With {
                        .Id = renveVik.Bancos.Genericas.CalcularIdentificadorSEPA(Acreedor.NIF, "ES", Acreedor.Sufijo),
                        .SchmeNm = tmpPROP
                      }
                    PmtInf.CdtrSchmeId.Id.Item = New SEPA_1914XML.OrganisationIdentification4 With {
                        .Othr = tmpID
                      }

                    ' Comenzamos a recorrer los recibos del acreedor
                    Dim Transacciones As New List(Of SEPA_1914XML.DirectDebitTransactionInformation9)
                    ' This variable is declared without an initializer inside the creditor loop,
                    ' so VB keeps its value between iterations. The counter therefore runs on
                    ' across creditors; for example, creditors with 3 and 2 receipts number them 1
                    ' to 5.
                    Dim Referencia As Integer
                    Dim DatosRecibo As DatosRecibo
                    For Each DatosRecibo In Acreedor.DatosRecibo
                        Referencia += 1
                        Dim DrctDbtTxInf1 As New SEPA_1914XML.DirectDebitTransactionInformation9

                        ' InstrId is the current time to the second plus the counter padded to
                        ' four digits, so receipt 7 ends in 0007. Now is read per receipt, so the
                        ' time part can differ within one file, and counters above 9999 simply use
                        ' more digits.
                        Dim tmpTrans As SEPA_1914XML.PaymentIdentification1 = New SEPA_1914XML.PaymentIdentification1 With {
                            .InstrId = Now.ToString("yyyyMMddHHmmss") & "-" & Referencia.ToString.PadLeft(4, "0"c),
                            .EndToEndId = DatosRecibo.CodigoReferencia
                        }
                        DrctDbtTxInf1.PmtId = tmpTrans

                        ' The amount uses the same rounding as the block CtrlSum, so each block's
                        ' transactions add up to its control sum.
                        Dim tmpAmt As New SEPA_1914XML.ActiveOrHistoricCurrencyAndAmount With {
                            .Ccy = "EUR",
                            .Value = Math.Round(DatosRecibo.Importe, 2, MidpointRounding.AwayFromZero)
                        }
                        DrctDbtTxInf1.InstdAmt = tmpAmt
                        DrctDbtTxInf1.DrctDbtTx = New SEPA_1914XML.DirectDebitTransaction6
                        DrctDbtTxInf1.DrctDbtTx.MndtRltdInf = New SEPA_1914XML.MandateRelatedInformation6 With {
            .MndtId = DatosRecibo.CodigoReferenciaMandato,
            .DtOfSgntr = DatosRecibo.FechaMandato,
            .DtOfSgntrSpecified = True,
            .AmdmntInd = False
          }
                        DrctDbtTxInf1.DbtrAgt = New SEPA_1914XML.BranchAndFinancialInstitutionIdentification4 With {
         .FinInstnId = New SEPA_1914XML.FinancialInstitutionIdentification7 With {
            .BIC = DatosRecibo.CuentaAdeudo.BIC
            }
       }
                        DrctDbtTxInf1.Dbtr = New SEPA_1914XML.PartyIdentification32
                        DrctDbtTxInf1.Dbtr.Nm = DatosRecibo.NombreTitularDomiciliacion
                        ' A receipt without a holder name aborts the whole generation. The
                        ' exception passes out through the Catch before serialization, so no file
                        ' is written for any creditor.
                        If DatosRecibo.NombreTitularDomiciliacion.NothingAVacio = "" Then
                            Throw New Exception("El recibo " & DatosRecibo.CodigoReferencia & " No tiene nombre del titular de la cuenta.")
                        End If


                        DrctDbtTxInf1.Dbtr.PstlAdr = New SEPA_1914XML.PostalAddress6
                        DrctDbtTxInf1.Dbtr.PstlAdr.Ctry = "ES"

                        If DatosRecibo.DireccionDeudor1 <> "" Then
                            Dim tmpAdrLine() As String = {DatosRecibo.DireccionDeudor1}
                            If DatosRecibo.DireccionDeudor2 <> "" Then
                                ReDim Preserve tmpAdrLine(1)
                                tmpAdrLine(1) = DatosRecibo.DireccionDeudor2
                            End If
                            If DatosRecibo.DireccionDeudor3 <> "" Then
                                ReDim Preserve tmpAdrLine(2)
                                tmpAdrLine(2) = DatosRecibo.DireccionDeudor3
                            End If
                            DrctDbtTxInf1.Dbtr.PstlAdr.AdrLine = tmpAdrLine
                        End If

                        DrctDbtTxInf1.Dbtr.Id = New SEPA_1914XML.Party6Choice
                        Dim tmpID2(0) As SEPA_1914XML.GenericPersonIdentification1
                        Dim tmpPROP2 As New SEPA_1914XML.PersonIdentificationSchemeName1Choice
                        tmpPROP2.Item = "CORE"
                        tmpPROP2.ItemElementName = SEPA_1914XML.ItemChoiceType1.Cd
                        tmpID2(0) = New SEPA_1914XML.GenericPersonIdentification1
                        ' The debtor id is computed from the debtor identification with the
                        ' creditor's suffix and is left unset when none is given. The CORE scheme
                        ' name is attached in both cases.
                        If DatosRecibo.IdentificacionDeudor <> "" Then
                            tmpID2(0).Id = renveVik.Bancos.Genericas.CalcularIdentificadorSEPA(DatosRecibo.IdentificacionDeudor, "ES", Acreedor.Sufijo)
                        End If
                        tmpID2(0).SchmeNm = tmpPROP2

                        DrctDbtTxInf1.Dbtr.Id.Item = New SEPA_1914XML.PersonIdentification5 With {
            .Othr = tmpID2
          }

                        DrctDbtTxInf1.DbtrAcct = New SEPA_1914XML.CashAccount16
                        DrctDbtTxInf1.DbtrAcct.Id = New SEPA_1914XML.AccountIdentification4Choice With {
                            .Item = DatosRecibo.CuentaAdeudo.IBAN
                          }


                        ' Every transaction has purpose CASH and a single unstructured remittance
                        ' line holding the receipt's Concepto.
                        Dim tmpPurp As New SEPA_1914XML.Purpose2Choice With {
                        .ItemElementName = SEPA_1914XML.ItemChoiceType8.Cd,
                        .Item = "CASH"
                       }

                        DrctDbtTxInf1.Purp = tmpPurp

                        Dim tmpRmt(0) As String
                        tmpRmt(0) = DatosRecibo.Concepto

                        DrctDbtTxInf1.RmtInf = New SEPA_1914XML.RemittanceInformation5 With {
                        .Ustrd = tmpRmt
                       }

                        Transacciones.Add(DrctDbtTxInf1)
                    Next
                    PmtInf.DrctDbtTxInf = Transacciones.ToArray

                    PmtInfs.Add(PmtInf)
                Next


                ' The header values are written only once every creditor has been visited.
                ' Rounding the control sum leaves it unchanged, because it is a sum of two-decimal
                ' amounts.
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.NbOfTxs = TotalRecibos
                SEPA_XML.CstmrDrctDbtInitn.GrpHdr.CtrlSum = Math.Round(TotalFichero, 2, MidpointRounding.AwayFromZero)
                SEPA_XML.CstmrDrctDbtInitn.PmtInf = PmtInfs.ToArray

                ' Serializamos
                renveVik.Utilidades.Serializar(SEPA_XML, FicheroXML)
            Catch ex As Exception
                ' Any failure is rethrown as a plain Exception with the same message and the
                ' original as InnerException, so callers cannot catch it by its original type.
                Throw New Exception(ex.Message, ex)
            End Try
        End Sub
    End Class


End Namespace
