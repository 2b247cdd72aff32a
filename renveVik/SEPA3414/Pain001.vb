Imports System.Xml.Serialization

' Classes for the ISO 20022 message pain.001.001.03 (CustomerCreditTransferInitiationV03, SEPA credit
' transfers, AEB 34.14), for XmlSerializer: only the types and members GeneraXML uses, with the
' schema's element names and order. GeneraXML hands over the creation time, the header control sum
' and the amounts as text already in XML form, so those members are strings.
Namespace SEPA_3414

''' <summary>
''' The Document root holds one CustomerCreditTransferInitiationV03, which carries a GroupHeader32
''' and any number of PaymentInstructionInformation3 groups. Each group has its own debtor, account
''' and agent, and a list of CreditTransferTransactionInformation10 transfers. A member with a
''' matching Boolean ...Specified property is written only when that flag is True, and XmlIgnore
''' keeps the flag itself out of the XML. A property named Item takes its element name from its
''' XmlElement attribute.
''' </summary>
<XmlRoot("Document", [Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.001.001.03", IsNullable:=False)>
Public Class Document
    Public Property CstmrCdtTrfInitn As CustomerCreditTransferInitiationV03
End Class

Public Class CustomerCreditTransferInitiationV03
    Public Property GrpHdr As GroupHeader32
    ''' <summary>
    ''' Each group becomes its own PmtInf element directly under CstmrCdtTrfInitn, with no wrapping
    ''' element; Nothing writes no groups.
    ''' </summary>
    <XmlElement("PmtInf")> Public Property PmtInf As PaymentInstructionInformation3()
End Class

Public Class GroupHeader32
    Public Property MsgId As String
    Public Property CreDtTm As String
    Public Property NbOfTxs As String
    Public Property CtrlSum As String
    ''' <summary>
    ''' While this is False, the header CtrlSum is left out even if it holds text.
    ''' </summary>
    <XmlIgnore()> Public Property CtrlSumSpecified As Boolean
    Public Property InitgPty As PartyIdentification32
End Class

Public Class PartyIdentification32
    Public Property Nm As String
    Public Property PstlAdr As PostalAddress6
    Public Property Id As Party6Choice
End Class

Public Class PostalAddress6
    Public Property StrtNm As String
    Public Property BldgNb As String
    Public Property PstCd As String
    Public Property TwnNm As String
    Public Property Ctry As String
End Class

Public Class Party6Choice
    ''' <summary>
    ''' The only choice here is written as OrgId, giving Id/OrgId/Othr/Id in the XML.
    ''' </summary>
    <XmlElement("OrgId")> Public Property Item As OrganisationIdentification4
End Class

Public Class OrganisationIdentification4
    <XmlElement("Othr")> Public Property Othr As GenericOrganisationIdentification1()
End Class

Public Class GenericOrganisationIdentification1
    Public Property Id As String
End Class

Public Class PaymentInstructionInformation3
    Public Property PmtInfId As String
    ''' <summary>
    ''' There is no Specified flag, so PmtMtd is always written; left unset it is CHK, the enum's
    ''' first member.
    ''' </summary>
    Public Property PmtMtd As PaymentMethod3Code
    Public Property BtchBookg As Boolean
    ''' <summary>
    ''' BtchBookg is written only when this is True, whatever its own value.
    ''' </summary>
    <XmlIgnore()> Public Property BtchBookgSpecified As Boolean
    Public Property NbOfTxs As String
    ''' <summary>
    ''' Unlike the header total, this is a Decimal that XmlSerializer writes in invariant form with
    ''' a point, and only when CtrlSumSpecified is True.
    ''' </summary>
    Public Property CtrlSum As Decimal
    <XmlIgnore()> Public Property CtrlSumSpecified As Boolean
    Public Property PmtTpInf As PaymentTypeInformation19
    ''' <summary>
    ''' DataType date writes only the date part, as yyyy-MM-dd, and drops the time.
    ''' </summary>
    <XmlElement(DataType:="date")> Public Property ReqdExctnDt As Date
    Public Property Dbtr As PartyIdentification32
    Public Property DbtrAcct As CashAccount16
    Public Property DbtrAgt As BranchAndFinancialInstitutionIdentification4
    <XmlElement("CdtTrfTxInf")> Public Property CdtTrfTxInf As CreditTransferTransactionInformation10()
End Class

Public Class PaymentTypeInformation19
    Public Property SvcLvl As ServiceLevel8Choice
    Public Property LclInstrm As LocalInstrument2Choice
    Public Property CtgyPurp As CategoryPurpose1Choice
End Class

Public Class ServiceLevel8Choice
    <XmlElement("Cd")> Public Property Item As String
End Class

Public Class LocalInstrument2Choice
    <XmlElement("Cd")> Public Property Item As String
End Class

Public Class CategoryPurpose1Choice
    <XmlElement("Cd")> Public Property Item As String
End Class

Public Class CashAccount16
    Public Property Id As AccountIdentification4Choice
End Class

Public Class AccountIdentification4Choice
    <XmlElement("IBAN")> Public Property Item As String
End Class

Public Class BranchAndFinancialInstitutionIdentification4
    Public Property FinInstnId As FinancialInstitutionIdentification7
End Class

Public Class FinancialInstitutionIdentification7
    Public Property BIC As String
End Class

Public Class CreditTransferTransactionInformation10
    Public Property PmtId As PaymentIdentification1
    Public Property PmtTpInf As PaymentTypeInformation19
    Public Property Amt As AmountType3Choice
    ''' <summary>
    ''' There is no Specified flag, so ChrgBr is always written; left unset it is DEBT.
    ''' </summary>
    Public Property ChrgBr As ChargeBearerType1Code
    Public Property CdtrAgt As BranchAndFinancialInstitutionIdentification4
    Public Property Cdtr As PartyIdentification32
    Public Property CdtrAcct As CashAccount16
    Public Property RmtInf As RemittanceInformation5
End Class

Public Class PaymentIdentification1
    Public Property InstrId As String
    Public Property EndToEndId As String
End Class

Public Class AmountType3Choice
    <XmlElement("InstdAmt")> Public Property Item As ActiveOrHistoricCurrencyAndAmount
End Class

Public Class ActiveOrHistoricCurrencyAndAmount
    <XmlAttribute()> Public Property Ccy As String
    ''' <summary>
    ''' The text is written verbatim with Ccy as an attribute, so "12.50" with "EUR" gives
    ''' &lt;InstdAmt Ccy="EUR"&gt;12.50&lt;/InstdAmt&gt;; nothing here formats the number.
    ''' </summary>
    <XmlText()> Public Property Value As String
End Class

Public Class RemittanceInformation5
    ''' <summary>
    ''' Each string in the array is written as its own Ustrd element.
    ''' </summary>
    <XmlElement("Ustrd")> Public Property Ustrd As String()
End Class

Public Enum PaymentMethod3Code
    CHK
    TRF
    TRA
End Enum

Public Enum ChargeBearerType1Code
    DEBT
    CRED
    SHAR
    SLEV
End Enum

End Namespace
