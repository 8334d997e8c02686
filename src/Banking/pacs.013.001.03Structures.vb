' Defines data classes that System.Xml.Serialization.XmlSerializer maps to and from the XML
' elements of a payment message. They cover remittance details, referred documents and their
' lines, remittance locations, payment type information, and the financial institutions that act
' as agents. Each class keeps private fields behind pass-through properties. A caller builds a
' graph by nesting instances, and the serializer walks it from the root down, for example
' RemittanceInformation21 to StructuredRemittanceInformation17 to ReferredDocumentInformation7 to
' DocumentLineInformation1 to RemittanceAmount3. No setter validates or copies anything, so
' required, exclusive or consistent elements depend entirely on the code that fills these objects.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization

Namespace BankingSchemas
'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class RemittanceAmount3
    
    ''' <summary>
    ''' A property without an XmlElementAttribute is written as an element named after the property.
    ''' XmlSerializer also writes child elements in the order the members are declared, so
    ''' reordering these properties changes the element order in the output. A Nothing reference,
    ''' like this field before it is set, leaves the element out rather than writing an empty one.
    ''' </summary>
    Private duePyblAmtField As ActiveOrHistoricCurrencyAndAmount
    
    ''' <summary>
    ''' This is an array so that the XmlElementAttribute on DscntApldAmt writes one DscntApldAmt
    ''' element per entry, as siblings with no wrapper. Two discounts give two sibling elements, and
    ''' a Nothing or empty array gives none.
    ''' </summary>
    Private dscntApldAmtField() As DiscountAmountAndType1
    
    Private cdtNoteAmtField As ActiveOrHistoricCurrencyAndAmount
    
    ''' <summary>
    ''' This follows the same repeated-sibling mapping as the discounts. Each TaxAmountAndType1
    ''' entry becomes its own TaxAmt element, in array order.
    ''' </summary>
    Private taxAmtField() As TaxAmountAndType1
    
    Private adjstmntAmtAndRsnField() As DocumentAdjustment1
    
    ''' <summary>
    ''' Each amount in this class is stored on its own. Nothing here derives RmtdAmt from DuePyblAmt
    ''' less discounts, credit notes, taxes and adjustments, so a caller that needs these figures to
    ''' agree must compute them before setting the properties.
    ''' </summary>
    Private rmtdAmtField As ActiveOrHistoricCurrencyAndAmount
    
    '''<remarks/>
    Public Property DuePyblAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.duePyblAmtField
        End Get
        Set
            Me.duePyblAmtField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("DscntApldAmt")>  _
    Public Property DscntApldAmt() As DiscountAmountAndType1()
        Get
            Return Me.dscntApldAmtField
        End Get
        Set
            ' The setter keeps the caller's array reference instead of a copy. Replacing an
            ' element of that array later still changes what gets serialized, and two objects
            ' given the same array share it.
            Me.dscntApldAmtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CdtNoteAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.cdtNoteAmtField
        End Get
        Set
            Me.cdtNoteAmtField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("TaxAmt")>  _
    Public Property TaxAmt() As TaxAmountAndType1()
        Get
            Return Me.taxAmtField
        End Get
        Set
            Me.taxAmtField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("AdjstmntAmtAndRsn")>  _
    Public Property AdjstmntAmtAndRsn() As DocumentAdjustment1()
        Get
            Return Me.adjstmntAmtAndRsnField
        End Get
        Set
            Me.adjstmntAmtAndRsnField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property RmtdAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.rmtdAmtField
        End Get
        Set
            Me.rmtdAmtField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class DocumentLineType1
    
    ''' <summary>
    ''' This choice object is the only thing that carries the line type's code or proprietary value.
    ''' When it is Nothing, no CdOrPrtry element is written, but Issr can still appear.
    ''' </summary>
    Private cdOrPrtryField As DocumentLineType1Choice
    
    Private issrField As String
    
    '''<remarks/>
    Public Property CdOrPrtry() As DocumentLineType1Choice
        Get
            Return Me.cdOrPrtryField
        End Get
        Set
            Me.cdOrPrtryField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set
            Me.issrField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class DocumentLineIdentification1
    
    Private tpField As DocumentLineType1
    
    Private nbField As String
    
    ''' <summary>
    ''' Date is a value type and can never be Nothing, so this field cannot signal whether the
    ''' element is absent. The companion flag rltdDtFieldSpecified carries that information instead.
    ''' </summary>
    Private rltdDtField As Date
    
    Private rltdDtFieldSpecified As Boolean
    
    '''<remarks/>
    Public Property Tp() As DocumentLineType1
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Nb() As String
        Get
            Return Me.nbField
        End Get
        Set
            Me.nbField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property RltdDt() As Date
        Get
            ' Because DataType is "date", XmlSerializer writes only the calendar part in xs:date
            ' form. A value holding 14:30 on some day comes back at midnight on that day after a
            ' round trip.
            Return Me.rltdDtField
        End Get
        Set
            Me.rltdDtField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property RltdDtSpecified() As Boolean
        Get
            ' XmlIgnore keeps this flag out of the XML, but XmlSerializer still uses it through
            ' the Specified naming pattern. RltdDt is written only while this is True, and reading
            ' a document that contains RltdDt sets it to True. Setting RltdDt alone therefore
            ' leaves the date out of the output.
            Return Me.rltdDtFieldSpecified
        End Get
        Set
            Me.rltdDtFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class DocumentLineInformation1
    
    ''' <summary>
    ''' Each DocumentLineIdentification1 in this array is written as a separate Id element. A single
    ''' line can therefore be identified under several line types at once, each with its own number
    ''' and optional date.
    ''' </summary>
    Private idField() As DocumentLineIdentification1
    
    Private descField As String
    
    ''' <summary>
    ''' The per-line amounts use the same RemittanceAmount3 structure, so due, discount, credit
    ''' note, tax, adjustment and remitted amounts can be given for each line, not just the whole
    ''' document.
    ''' </summary>
    Private amtField As RemittanceAmount3
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Id")>  _
    Public Property Id() As DocumentLineIdentification1()
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Desc() As String
        Get
            Return Me.descField
        End Get
        Set
            Me.descField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Amt() As RemittanceAmount3
        Get
            Return Me.amtField
        End Get
        Set
            Me.amtField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class ReferredDocumentType3Choice
    
    ''' <summary>
    ''' This single Object field holds one of two alternatives. The element name written for it is
    ''' chosen from the runtime type of the stored value, not from a separate discriminator field.
    ''' </summary>
    Private itemField As Object
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(DocumentType6Code)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String))>  _
    Public Property Item() As Object
        Get
            ' After deserialization, this returns a DocumentType6Code when the XML held Cd and a
            ' String when it held Prtry. Under Option Strict On, a caller must test the type and
            ' cast explicitly, for example with TypeOf Item Is String followed by CStr.
            Return Me.itemField
        End Get
        Set
            ' Any Object is accepted here, but only two kinds can be written. A String produces a
            ' Prtry element, and a DocumentType6Code value produces a Cd element. Any other type
            ' makes XmlSerializer throw an InvalidOperationException during serialization, not at
            ' this assignment. A Nothing value writes neither element.
            Me.itemField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class ReferredDocumentType4
    
    ''' <summary>
    ''' This wraps the code-or-proprietary choice for a referred document type. Issr sits beside it
    ''' as a free string, and no shown code checks whether the two are consistent.
    ''' </summary>
    Private cdOrPrtryField As ReferredDocumentType3Choice
    
    Private issrField As String
    
    '''<remarks/>
    Public Property CdOrPrtry() As ReferredDocumentType3Choice
        Get
            Return Me.cdOrPrtryField
        End Get
        Set
            Me.cdOrPrtryField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set
            Me.issrField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class ReferredDocumentInformation7
    
    Private tpField As ReferredDocumentType4
    
    Private nbField As String
    
    ''' <summary>
    ''' This has the same value-type presence problem as DocumentLineIdentification1, so it is
    ''' paired with rltdDtFieldSpecified. The two classes keep separate dates and flags, and setting
    ''' one has no effect on the other.
    ''' </summary>
    Private rltdDtField As Date
    
    Private rltdDtFieldSpecified As Boolean
    
    ''' <summary>
    ''' Each entry becomes a LineDtls element with its own identifications, description and
    ''' RemittanceAmount3. A referred document can therefore carry amounts line by line under a
    ''' single document number.
    ''' </summary>
    Private lineDtlsField() As DocumentLineInformation1
    
    '''<remarks/>
    Public Property Tp() As ReferredDocumentType4
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Nb() As String
        Get
            Return Me.nbField
        End Get
        Set
            Me.nbField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property RltdDt() As Date
        Get
            Return Me.rltdDtField
        End Get
        Set
            Me.rltdDtField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property RltdDtSpecified() As Boolean
        Get
            ' The serializer decides from this flag, not from the date value, whether RltdDt is
            ' written. A caller copying a ReferredDocumentInformation7 must copy both properties,
            ' or the date silently disappears from the copy's output.
            Return Me.rltdDtFieldSpecified
        End Get
        Set
            Me.rltdDtFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("LineDtls")>  _
    Public Property LineDtls() As DocumentLineInformation1()
        Get
            Return Me.lineDtlsField
        End Get
        Set
            Me.lineDtlsField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class StructuredRemittanceInformation17
    
    ''' <summary>
    ''' Several referred documents can be listed, each written as its own RfrdDocInf element. They
    ''' all share the single RfrdDocAmt and CdtrRefInf held by this object.
    ''' </summary>
    Private rfrdDocInfField() As ReferredDocumentInformation7
    
    ''' <summary>
    ''' The document-level amount uses RemittanceAmount2, a different type from the per-line
    ''' RemittanceAmount3. An instance of one cannot be assigned to the other, even though the two
    ''' appear to describe similar amounts.
    ''' </summary>
    Private rfrdDocAmtField As RemittanceAmount2
    
    Private cdtrRefInfField As CreditorReferenceInformation2
    
    Private invcrField As PartyIdentification135
    
    ''' <summary>
    ''' Invcr and Invcee share the PartyIdentification135 type. XmlSerializer does not keep object
    ''' identity, so assigning one instance to both writes its full contents twice, once under each
    ''' element name, and reading the XML back yields two separate objects.
    ''' </summary>
    Private invceeField As PartyIdentification135
    
    Private taxRmtField As TaxData1
    
    Private grnshmtRmtField As Garnishment3
    
    ''' <summary>
    ''' Free-text lines, each written as a separate AddtlRmtInf element in array order. No length or
    ''' count limit is applied by this class.
    ''' </summary>
    Private addtlRmtInfField() As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("RfrdDocInf")>  _
    Public Property RfrdDocInf() As ReferredDocumentInformation7()
        Get
            Return Me.rfrdDocInfField
        End Get
        Set
            Me.rfrdDocInfField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property RfrdDocAmt() As RemittanceAmount2
        Get
            Return Me.rfrdDocAmtField
        End Get
        Set
            Me.rfrdDocAmtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CdtrRefInf() As CreditorReferenceInformation2
        Get
            Return Me.cdtrRefInfField
        End Get
        Set
            Me.cdtrRefInfField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Invcr() As PartyIdentification135
        Get
            Return Me.invcrField
        End Get
        Set
            Me.invcrField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Invcee() As PartyIdentification135
        Get
            Return Me.invceeField
        End Get
        Set
            Me.invceeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property TaxRmt() As TaxData1
        Get
            Return Me.taxRmtField
        End Get
        Set
            Me.taxRmtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property GrnshmtRmt() As Garnishment3
        Get
            Return Me.grnshmtRmtField
        End Get
        Set
            Me.grnshmtRmtField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("AddtlRmtInf")>  _
    Public Property AddtlRmtInf() As String()
        Get
            Return Me.addtlRmtInfField
        End Get
        Set
            Me.addtlRmtInfField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class RemittanceInformation21
    
    ''' <summary>
    ''' RemittanceInformation21 offers unstructured text lines and structured blocks side by side.
    ''' Both arrays may be filled at once, and each entry becomes its own Ustrd or Strd element,
    ''' since nothing here makes them exclusive.
    ''' </summary>
    Private ustrdField() As String
    
    ''' <summary>
    ''' Each StructuredRemittanceInformation17 entry is the root of a deeper tree of referred
    ''' documents, amounts, parties, tax and garnishment data, and all of it is serialized under one
    ''' Strd element.
    ''' </summary>
    Private strdField() As StructuredRemittanceInformation17
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Ustrd")>  _
    Public Property Ustrd() As String()
        Get
            Return Me.ustrdField
        End Get
        Set
            Me.ustrdField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Strd")>  _
    Public Property Strd() As StructuredRemittanceInformation17()
        Get
            Return Me.strdField
        End Get
        Set
            Me.strdField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class NameAndAddress16
    
    Private nmField As String
    
    ''' <summary>
    ''' The postal address type here, PostalAddress24, is shared with the institution and branch
    ''' records further down. Assigning one instance in several places writes it out in full at each
    ''' place.
    ''' </summary>
    Private adrField As PostalAddress24
    
    '''<remarks/>
    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set
            Me.nmField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Adr() As PostalAddress24
        Get
            Return Me.adrField
        End Get
        Set
            Me.adrField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class RemittanceLocationData1
    
    ''' <summary>
    ''' Unlike the enum fields in PaymentTypeInformation27, Mtd has no Specified companion.
    ''' XmlSerializer therefore always writes an Mtd element using whatever value the field holds,
    ''' including the default when the property was never set.
    ''' </summary>
    Private mtdField As RemittanceLocationMethod2Code
    
    Private elctrncAdrField As String
    
    ''' <summary>
    ''' ElctrncAdr and PstlAdr are independent properties. Both, either or neither may be set, and
    ''' each non-Nothing one is written, so choosing the address that matches Mtd is left to the
    ''' caller.
    ''' </summary>
    Private pstlAdrField As NameAndAddress16
    
    '''<remarks/>
    Public Property Mtd() As RemittanceLocationMethod2Code
        Get
            Return Me.mtdField
        End Get
        Set
            Me.mtdField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property ElctrncAdr() As String
        Get
            Return Me.elctrncAdrField
        End Get
        Set
            Me.elctrncAdrField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property PstlAdr() As NameAndAddress16
        Get
            Return Me.pstlAdrField
        End Get
        Set
            Me.pstlAdrField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class RemittanceLocation7
    
    Private rmtIdField As String
    
    ''' <summary>
    ''' Several location entries can follow one RmtId, each written as its own RmtLctnDtls element.
    ''' This lets one remittance identifier point to more than one delivery method or address.
    ''' </summary>
    Private rmtLctnDtlsField() As RemittanceLocationData1
    
    '''<remarks/>
    Public Property RmtId() As String
        Get
            Return Me.rmtIdField
        End Get
        Set
            Me.rmtIdField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("RmtLctnDtls")>  _
    Public Property RmtLctnDtls() As RemittanceLocationData1()
        Get
            Return Me.rmtLctnDtlsField
        End Get
        Set
            Me.rmtLctnDtlsField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class PaymentTypeInformation27
    
    Private instrPrtyField As Priority2Code
    
    ''' <summary>
    ''' Because Priority2Code is an enum and cannot be Nothing, this flag alone decides whether
    ''' InstrPrty is written. The same pairing applies to ClrChanl and SeqTp below. On
    ''' deserialization, each flag becomes True only when its element was present.
    ''' </summary>
    Private instrPrtyFieldSpecified As Boolean
    
    Private clrChanlField As ClearingChannel2Code
    
    Private clrChanlFieldSpecified As Boolean
    
    ''' <summary>
    ''' Service levels are a repeatable list, written as one SvcLvl element per entry. LclInstrm and
    ''' CtgyPurp are single references that are omitted when Nothing.
    ''' </summary>
    Private svcLvlField() As ServiceLevel8Choice
    
    Private lclInstrmField As LocalInstrument2Choice
    
    Private seqTpField As SequenceType3Code
    
    Private seqTpFieldSpecified As Boolean
    
    Private ctgyPurpField As CategoryPurpose1Choice
    
    '''<remarks/>
    Public Property InstrPrty() As Priority2Code
        Get
            Return Me.instrPrtyField
        End Get
        Set
            Me.instrPrtyField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property InstrPrtySpecified() As Boolean
        Get
            Return Me.instrPrtyFieldSpecified
        End Get
        Set
            ' A caller that sets InstrPrty must also set this to True. Otherwise the chosen
            ' priority is kept in memory but never reaches the XML.
            Me.instrPrtyFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property ClrChanl() As ClearingChannel2Code
        Get
            Return Me.clrChanlField
        End Get
        Set
            Me.clrChanlField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ClrChanlSpecified() As Boolean
        Get
            Return Me.clrChanlFieldSpecified
        End Get
        Set
            Me.clrChanlFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("SvcLvl")>  _
    Public Property SvcLvl() As ServiceLevel8Choice()
        Get
            Return Me.svcLvlField
        End Get
        Set
            Me.svcLvlField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property LclInstrm() As LocalInstrument2Choice
        Get
            Return Me.lclInstrmField
        End Get
        Set
            Me.lclInstrmField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SeqTp() As SequenceType3Code
        Get
            Return Me.seqTpField
        End Get
        Set
            ' Assigning a sequence type here does not set SeqTpSpecified. The value is written
            ' only after that flag is set to True as well.
            Me.seqTpField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SeqTpSpecified() As Boolean
        Get
            Return Me.seqTpFieldSpecified
        End Get
        Set
            Me.seqTpFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CtgyPurp() As CategoryPurpose1Choice
        Get
            Return Me.ctgyPurpField
        End Get
        Set
            Me.ctgyPurpField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class ProprietaryAgent4
    
    ''' <summary>
    ''' Tp is a plain string that labels the proprietary agent role. Agt carries the institution
    ''' itself, using the same identification structure as the standard agent roles in
    ''' TransactionAgents5.
    ''' </summary>
    Private tpField As String
    
    Private agtField As BranchAndFinancialInstitutionIdentification6
    
    '''<remarks/>
    Public Property Tp() As String
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Agt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.agtField
        End Get
        Set
            Me.agtField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class BranchAndFinancialInstitutionIdentification6
    
    Private finInstnIdField As FinancialInstitutionIdentification18
    
    ''' <summary>
    ''' The branch is optional beside the institution. When it is Nothing, only FinInstnId is
    ''' written, and no shown code requires both to describe the same organisation.
    ''' </summary>
    Private brnchIdField As BranchData3
    
    '''<remarks/>
    Public Property FinInstnId() As FinancialInstitutionIdentification18
        Get
            Return Me.finInstnIdField
        End Get
        Set
            Me.finInstnIdField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property BrnchId() As BranchData3
        Get
            Return Me.brnchIdField
        End Get
        Set
            Me.brnchIdField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class FinancialInstitutionIdentification18
    
    ''' <summary>
    ''' These six fields are alternative or complementary ways to identify an institution. All are
    ''' optional and all are written when set, so this class enforces no minimum or exclusivity.
    ''' </summary>
    Private bICFIField As String
    
    ''' <summary>
    ''' A clearing system membership pairs the system identifier choice with the member identifier
    ''' string held in ClearingSystemMemberIdentification2.
    ''' </summary>
    Private clrSysMmbIdField As ClearingSystemMemberIdentification2
    
    Private lEIField As String
    
    Private nmField As String
    
    Private pstlAdrField As PostalAddress24
    
    Private othrField As GenericFinancialIdentification1
    
    '''<remarks/>
    Public Property BICFI() As String
        Get
            Return Me.bICFIField
        End Get
        Set
            Me.bICFIField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property ClrSysMmbId() As ClearingSystemMemberIdentification2
        Get
            Return Me.clrSysMmbIdField
        End Get
        Set
            Me.clrSysMmbIdField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property LEI() As String
        Get
            Return Me.lEIField
        End Get
        Set
            Me.lEIField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set
            Me.nmField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property PstlAdr() As PostalAddress24
        Get
            Return Me.pstlAdrField
        End Get
        Set
            Me.pstlAdrField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Othr() As GenericFinancialIdentification1
        Get
            Return Me.othrField
        End Get
        Set
            Me.othrField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class ClearingSystemMemberIdentification2
    
    Private clrSysIdField As ClearingSystemIdentification2Choice
    
    Private mmbIdField As String
    
    '''<remarks/>
    Public Property ClrSysId() As ClearingSystemIdentification2Choice
        Get
            Return Me.clrSysIdField
        End Get
        Set
            Me.clrSysIdField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property MmbId() As String
        Get
            Return Me.mmbIdField
        End Get
        Set
            Me.mmbIdField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class GenericFinancialIdentification1
    
    Private idField As String
    
    ''' <summary>
    ''' The scheme name choice says which identification scheme Id belongs to. Issr records who
    ''' issued it, and all three are stored without cross-checking.
    ''' </summary>
    Private schmeNmField As FinancialIdentificationSchemeName1Choice
    
    Private issrField As String
    
    '''<remarks/>
    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SchmeNm() As FinancialIdentificationSchemeName1Choice
        Get
            Return Me.schmeNmField
        End Get
        Set
            Me.schmeNmField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set
            Me.issrField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class BranchData3
    
    Private idField As String
    
    Private lEIField As String
    
    Private nmField As String
    
    Private pstlAdrField As PostalAddress24
    
    '''<remarks/>
    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property LEI() As String
        Get
            Return Me.lEIField
        End Get
        Set
            Me.lEIField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set
            Me.nmField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property PstlAdr() As PostalAddress24
        Get
            Return Me.pstlAdrField
        End Get
        Set
            Me.pstlAdrField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class TransactionAgents5
    
    ''' <summary>
    ''' TransactionAgents5 holds eleven agent roles, all of the same
    ''' BranchAndFinancialInstitutionIdentification6 type. Each role is written under its own
    ''' element name only when set. Reusing one instance for several roles writes a full copy under
    ''' each name.
    ''' </summary>
    Private instgAgtField As BranchAndFinancialInstitutionIdentification6
    
    Private instdAgtField As BranchAndFinancialInstitutionIdentification6
    
    Private dbtrAgtField As BranchAndFinancialInstitutionIdentification6
    
    Private cdtrAgtField As BranchAndFinancialInstitutionIdentification6
    
    ''' <summary>
    ''' The intermediary agents are three separate fields rather than an array. Their element names
    ''' IntrmyAgt1, IntrmyAgt2 and IntrmyAgt3 keep their positions fixed, so leaving IntrmyAgt2
    ''' Nothing still writes IntrmyAgt1 and IntrmyAgt3.
    ''' </summary>
    Private intrmyAgt1Field As BranchAndFinancialInstitutionIdentification6
    
    Private intrmyAgt2Field As BranchAndFinancialInstitutionIdentification6
    
    Private intrmyAgt3Field As BranchAndFinancialInstitutionIdentification6
    
    Private rcvgAgtField As BranchAndFinancialInstitutionIdentification6
    
    Private dlvrgAgtField As BranchAndFinancialInstitutionIdentification6
    
    Private issgAgtField As BranchAndFinancialInstitutionIdentification6
    
    Private sttlmPlcField As BranchAndFinancialInstitutionIdentification6
    
    ''' <summary>
    ''' Roles not covered by the named fields go here. Each ProprietaryAgent4 is written as a
    ''' repeated Prtry element pairing a free-text role label with an institution.
    ''' </summary>
    Private prtryField() As ProprietaryAgent4
    
    '''<remarks/>
    Public Property InstgAgt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.instgAgtField
        End Get
        Set
            Me.instgAgtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property InstdAgt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.instdAgtField
        End Get
        Set
            Me.instdAgtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property DbtrAgt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.dbtrAgtField
        End Get
        Set
            Me.dbtrAgtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CdtrAgt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.cdtrAgtField
        End Get
        Set
            Me.cdtrAgtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property IntrmyAgt1() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.intrmyAgt1Field
        End Get
        Set
            Me.intrmyAgt1Field = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property IntrmyAgt2() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.intrmyAgt2Field
        End Get
        Set
            Me.intrmyAgt2Field = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property IntrmyAgt3() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.intrmyAgt3Field
        End Get
        Set
            Me.intrmyAgt3Field = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property RcvgAgt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.rcvgAgtField
        End Get
        Set
            Me.rcvgAgtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property DlvrgAgt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.dlvrgAgtField
        End Get
        Set
            Me.dlvrgAgtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property IssgAgt() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.issgAgtField
        End Get
        Set
            Me.issgAgtField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SttlmPlc() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.sttlmPlcField
        End Get
        Set
            Me.sttlmPlcField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Prtry")>  _
    Public Property Prtry() As ProprietaryAgent4()
        Get
            Return Me.prtryField
        End Get
        Set
            ' As with the other array setters, the caller's array is kept by reference. Adding
            ' agents means assigning a new, larger array, because this class exposes no add
            ' method.
            Me.prtryField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Class ProprietaryParty5
    
    Private tpField As String
    
    ''' <summary>
    ''' Pty is a Party40Choice paired with the free-text role in Tp, mirroring ProprietaryAgent4 but
    ''' for parties instead of financial institutions.
    ''' </summary>
    Private ptyField As Party40Choice
    
    '''<remarks/>
    Public Property Tp() As String
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Pty() As Party40Choice
        Get
            Return Me.ptyField
        End Get
        Set
            Me.ptyField = value
        End Set
    End Property
End Class

End Namespace
