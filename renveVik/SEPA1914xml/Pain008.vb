Imports System.Xml.Serialization

' Classes for the ISO 20022 message pain.008.001.02 (CustomerDirectDebitInitiationV02, SEPA direct
' debits, AEB 19.14 XML), for XmlSerializer: only the types and members GeneraFichero19_14xml uses,
' with the schema's element names and order.
Namespace SEPA_1914XML

''' <summary>
''' XmlSerializer writes objects of this class as the root element Document in the pain.008.001.02
''' namespace.
''' </summary>
<XmlRoot("Document", [Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02", IsNullable:=False)>
Public Class Document
    Public Property CstmrDrctDbtInitn As CustomerDirectDebitInitiationV02
End Class

Public Class CustomerDirectDebitInitiationV02
    Public Property GrpHdr As GroupHeader39
    ''' <summary>
    ''' XmlElement on the array writes each item as its own PmtInf element with no wrapping element
    ''' around the list, so an array of two gives two sibling PmtInf elements.
    ''' </summary>
    <XmlElement("PmtInf")> Public Property PmtInf As PaymentInstructionInformation4()
End Class

Public Class GroupHeader39
    Public Property MsgId As String
    ''' <summary>
    ''' A Date without a DataType is written as a full xs:dateTime with its time, unlike the
    ''' date-only fields below.
    ''' </summary>
    Public Property CreDtTm As Date
    ''' <summary>
    ''' The count is a String, so it is written exactly as the caller formats it.
    ''' </summary>
    Public Property NbOfTxs As String
    Public Property CtrlSum As Decimal
    ''' <summary>
    ''' XmlSerializer writes CtrlSum only when CtrlSumSpecified is True, and XmlIgnore keeps the
    ''' flag itself out of the XML. The flag starts False, so a caller that sets only CtrlSum gets
    ''' no CtrlSum element.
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
    Public Property PstCd As String
    Public Property TwnNm As String
    Public Property Ctry As String
    ''' <summary>
    ''' Each string of the array becomes its own AdrLine element, and Nothing writes none.
    ''' </summary>
    <XmlElement("AdrLine")> Public Property AdrLine As String()
End Class

Public Class Party6Choice
    ''' <summary>
    ''' The element name follows the runtime type of Item: an OrganisationIdentification4 is written
    ''' as OrgId and a PersonIdentification5 as PrvtId. Any other type makes serialization fail.
    ''' </summary>
    <XmlElement("OrgId", GetType(OrganisationIdentification4)), XmlElement("PrvtId", GetType(PersonIdentification5))>
    Public Property Item As Object
End Class

Public Class OrganisationIdentification4
    <XmlElement("Othr")> Public Property Othr As GenericOrganisationIdentification1()
End Class

Public Class GenericOrganisationIdentification1
    Public Property Id As String
    Public Property SchmeNm As OrganisationIdentificationSchemeName1Choice
End Class

Public Class OrganisationIdentificationSchemeName1Choice
    ''' <summary>
    ''' Both choices are strings, so the type cannot tell them apart. XmlChoiceIdentifier takes the
    ''' element name from ItemElementName instead, whose member name Cd or Prtry becomes the tag.
    ''' </summary>
    <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
    Public Property Item As String
    ''' <summary>
    ''' Left unset, this holds the enum's first member, so Item is written as Cd.
    ''' </summary>
    <XmlIgnore()> Public Property ItemElementName As ItemChoiceType
End Class

Public Class PersonIdentification5
    <XmlElement("Othr")> Public Property Othr As GenericPersonIdentification1()
End Class

Public Class GenericPersonIdentification1
    Public Property Id As String
    Public Property SchmeNm As PersonIdentificationSchemeName1Choice
End Class

Public Class PersonIdentificationSchemeName1Choice
    <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
    Public Property Item As String
    <XmlIgnore()> Public Property ItemElementName As ItemChoiceType1
End Class

Public Class PaymentInstructionInformation4
    Public Property PmtInfId As String
    Public Property PmtMtd As PaymentMethod2Code
    ''' <summary>
    ''' With no Specified flag, BtchBookg is always written, as true or false.
    ''' </summary>
    Public Property BtchBookg As Boolean
    Public Property NbOfTxs As String
    Public Property CtrlSum As Decimal
    Public Property PmtTpInf As PaymentTypeInformation20
    ''' <summary>
    ''' DataType date writes only the day in yyyy-MM-dd form and drops any time the Date carries.
    ''' </summary>
    <XmlElement(DataType:="date")> Public Property ReqdColltnDt As Date
    Public Property Cdtr As PartyIdentification32
    Public Property CdtrAcct As CashAccount16
    Public Property CdtrAgt As BranchAndFinancialInstitutionIdentification4
    Public Property ChrgBr As ChargeBearerType1Code
    ''' <summary>
    ''' ChrgBr is written only when this is True; otherwise the element is left out whatever its
    ''' value.
    ''' </summary>
    <XmlIgnore()> Public Property ChrgBrSpecified As Boolean
    Public Property CdtrSchmeId As PartyIdentification32
    <XmlElement("DrctDbtTxInf")> Public Property DrctDbtTxInf As DirectDebitTransactionInformation9()
End Class

Public Class PaymentTypeInformation20
    Public Property LclInstrm As LocalInstrument2Choice
    Public Property SeqTp As SequenceType1Code
    ''' <summary>
    ''' SeqTp is written only when this is True, so with the flag left False even the default FRST
    ''' does not appear.
    ''' </summary>
    <XmlIgnore()> Public Property SeqTpSpecified As Boolean
    Public Property CtgyPurp As CategoryPurpose1Choice
End Class

Public Class LocalInstrument2Choice
    <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
    Public Property Item As String
    <XmlIgnore()> Public Property ItemElementName As ItemChoiceType5
End Class

Public Class CategoryPurpose1Choice
    <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
    Public Property Item As String
    <XmlIgnore()> Public Property ItemElementName As ItemChoiceType6
End Class

Public Class CashAccount16
    Public Property Id As AccountIdentification4Choice
    Public Property Ccy As String
End Class

Public Class AccountIdentification4Choice
    ''' <summary>
    ''' The account is always written as an IBAN element, the only choice these classes have.
    ''' </summary>
    <XmlElement("IBAN")> Public Property Item As String
End Class

Public Class BranchAndFinancialInstitutionIdentification4
    Public Property FinInstnId As FinancialInstitutionIdentification7
End Class

Public Class FinancialInstitutionIdentification7
    Public Property BIC As String
End Class

Public Class DirectDebitTransactionInformation9
    Public Property PmtId As PaymentIdentification1
    Public Property InstdAmt As ActiveOrHistoricCurrencyAndAmount
    Public Property DrctDbtTx As DirectDebitTransaction6
    Public Property DbtrAgt As BranchAndFinancialInstitutionIdentification4
    Public Property Dbtr As PartyIdentification32
    Public Property DbtrAcct As CashAccount16
    Public Property Purp As Purpose2Choice
    Public Property RmtInf As RemittanceInformation5
End Class

Public Class PaymentIdentification1
    Public Property InstrId As String
    Public Property EndToEndId As String
End Class

Public Class ActiveOrHistoricCurrencyAndAmount
    ''' <summary>
    ''' Ccy becomes an attribute of the amount element, and Value becomes the element's text.
    ''' </summary>
    <XmlAttribute()> Public Property Ccy As String
    ''' <summary>
    ''' The text follows the Decimal's own scale in invariant culture, so 12.5 is written as 12.5
    ''' and 12.50 as 12.50; the number of decimals depends on how the value was produced.
    ''' </summary>
    <XmlText()> Public Property Value As Decimal
End Class

Public Class DirectDebitTransaction6
    Public Property MndtRltdInf As MandateRelatedInformation6
End Class

Public Class MandateRelatedInformation6
    Public Property MndtId As String
    <XmlElement(DataType:="date")> Public Property DtOfSgntr As Date
    ''' <summary>
    ''' DtOfSgntr is left out unless this is True.
    ''' </summary>
    <XmlIgnore()> Public Property DtOfSgntrSpecified As Boolean
    ''' <summary>
    ''' There is no Specified flag, so this is always written, as true or false.
    ''' </summary>
    Public Property AmdmntInd As Boolean
End Class

Public Class Purpose2Choice
    <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
    Public Property Item As String
    <XmlIgnore()> Public Property ItemElementName As ItemChoiceType8
End Class

Public Class RemittanceInformation5
    ''' <summary>
    ''' Each string becomes one Ustrd element.
    ''' </summary>
    <XmlElement("Ustrd")> Public Property Ustrd As String()
End Class

''' <summary>
''' XmlSerializer writes an enum member's name as the element text, so renaming a member changes the
''' file; DD is the only payment method here.
''' </summary>
Public Enum PaymentMethod2Code
    DD
End Enum

''' <summary>
''' SeqTp's text is the member name, for example RCUR.
''' </summary>
Public Enum SequenceType1Code
    FRST
    RCUR
    FNAL
    OOFF
End Enum

''' <summary>
''' ChrgBr's text is the member name, for example SLEV.
''' </summary>
Public Enum ChargeBearerType1Code
    DEBT
    CRED
    SHAR
    SLEV
End Enum

''' <summary>Element of OrganisationIdentificationSchemeName1Choice.</summary>
Public Enum ItemChoiceType
    ''' <summary>
    ''' XmlChoiceIdentifier writes these member names as the element names, so Cd and Prtry must
    ''' match the schema tags exactly.
    ''' </summary>
    Cd
    Prtry
End Enum

''' <summary>Element of PersonIdentificationSchemeName1Choice.</summary>
Public Enum ItemChoiceType1
    ''' <summary>
    ''' Same two names as ItemChoiceType; each choice class points its ItemElementName at its own
    ''' enum.
    ''' </summary>
    Cd
    Prtry
End Enum

''' <summary>Element of LocalInstrument2Choice.</summary>
Public Enum ItemChoiceType5
    ''' <summary>
    ''' The member chosen here picks whether LclInstrm's Item is written as Cd or Prtry.
    ''' </summary>
    Cd
    Prtry
End Enum

''' <summary>Element of CategoryPurpose1Choice.</summary>
Public Enum ItemChoiceType6
    ''' <summary>
    ''' The member chosen here picks whether CtgyPurp's Item is written as Cd or Prtry.
    ''' </summary>
    Cd
    Prtry
End Enum

''' <summary>Element of Purpose2Choice.</summary>
Public Enum ItemChoiceType8
    ''' <summary>
    ''' The member chosen here picks whether Purp's Item is written as Cd or Prtry.
    ''' </summary>
    Cd
    Prtry
End Enum

End Namespace
