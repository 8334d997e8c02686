' Defines plain data classes that XmlSerializer maps to and from XML elements for banking
' messages; each class keeps private backing fields behind get/set properties that only read or
' write that field. Classes nest by reference, for example PaymentReturnReason5 holds a
' BankTransactionCodeStructure4, which holds a BankTransactionCodeStructure5 and then a
' BankTransactionCodeStructure6, so one object becomes a tree of nested elements. Optional
' value-type members are paired with an XmlIgnore'd Boolean *Specified property, which the
' serializer checks before writing and sets when reading. Array properties carry XmlElement, so
' their items appear as repeated sibling elements with no wrapper element. No call order is
' required, and no value is validated or derived in these classes.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel

Namespace BankingSchemas
    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
   System.SerializableAttribute(),
   System.Diagnostics.DebuggerStepThroughAttribute(),
   System.ComponentModel.DesignerCategoryAttribute("code"),
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class GenericIdentification32

        ''' <summary>
        ''' Held exactly as assigned; when it is Nothing, XmlSerializer writes no Id element, so a
        ''' reference-typed member needs no separate presence flag.
        ''' </summary>
        Private idField As String

        ''' <summary>
        ''' Enum-typed, so it can never be Nothing and starts at the enum value zero; its presence
        ''' in XML is decided by tpFieldSpecified, not by this value.
        ''' </summary>
        Private tpField As PartyType3Code

        ''' <summary>
        ''' Starts False, so Tp is left out of the XML even after a value is assigned; for example,
        ''' setting Tp but not TpSpecified produces no Tp element.
        ''' </summary>
        Private tpFieldSpecified As Boolean

        ''' <summary>
        ''' Same presence pattern as tpField: this enum value is written only when
        ''' issrFieldSpecified is True.
        ''' </summary>
        Private issrField As PartyType4Code

        ''' <summary>
        ''' Presence flag for Issr, paired with it through the IssrSpecified property name that
        ''' XmlSerializer looks for.
        ''' </summary>
        Private issrFieldSpecified As Boolean

        ''' <summary>
        ''' Plain text; like Id, a Nothing value simply omits the element.
        ''' </summary>
        Private shrtNmField As String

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
        Public Property Tp() As PartyType3Code
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property TpSpecified() As Boolean
            Get
                ' XmlIgnore keeps the flag itself out of the XML; the serializer links it to Tp
                ' only by the Tp + "Specified" naming, so renaming either property breaks the
                ' pairing.
                Return Me.tpFieldSpecified
            End Get
            Set
                ' When reading XML that contains a Tp element, the serializer sets this to True,
                ' so a read-then-write round trip emits Tp again.
                Me.tpFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property Issr() As PartyType4Code
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property IssrSpecified() As Boolean
            Get
                ' Checked by the serializer before writing Issr; False means the Issr element is
                ' skipped whatever Issr holds.
                Return Me.issrFieldSpecified
            End Get
            Set
                ' Callers must set this to True together with Issr when building a message by
                ' hand, or the value is silently dropped.
                Me.issrFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property ShrtNm() As String
            Get
                Return Me.shrtNmField
            End Get
            Set
                Me.shrtNmField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
   System.SerializableAttribute(),
   System.Diagnostics.DebuggerStepThroughAttribute(),
   System.ComponentModel.DesignerCategoryAttribute("code"),
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class PointOfInteractionCapabilities1

        ''' <summary>
        ''' Each array item becomes its own CardRdngCpblties element in array order; both Nothing
        ''' and an empty array produce no elements.
        ''' </summary>
        Private cardRdngCpbltiesField() As CardDataReading1Code

        ''' <summary>
        ''' Same repeated-element mapping as cardRdngCpbltiesField; on read, the serializer builds
        ''' the array from every matching element in document order.
        ''' </summary>
        Private crdhldrVrfctnCpbltiesField() As CardholderVerificationCapability1Code

        ''' <summary>
        ''' Single enum value, written only when onLineCpbltiesFieldSpecified is True.
        ''' </summary>
        Private onLineCpbltiesField As OnLineCapability1Code

        ''' <summary>
        ''' Presence flag for OnLineCpblties; it starts False, so the element is omitted until a
        ''' caller sets it.
        ''' </summary>
        Private onLineCpbltiesFieldSpecified As Boolean

        ''' <summary>
        ''' Each DisplayCapabilities1 item is written as a nested DispCpblties element containing
        ''' that item's DispTp, NbOfLines and LineWidth.
        ''' </summary>
        Private dispCpbltiesField() As DisplayCapabilities1

        ''' <summary>
        ''' Kept as text, so any string passes through unchanged; no numeric parse or range check
        ''' happens in this class.
        ''' </summary>
        Private prtLineWidthField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("CardRdngCpblties")>
        Public Property CardRdngCpblties() As CardDataReading1Code()
            Get
                Return Me.cardRdngCpbltiesField
            End Get
            Set
                ' Stores the caller's array reference without copying, so later edits to that
                ' array are seen through this property and in later serialization.
                Me.cardRdngCpbltiesField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("CrdhldrVrfctnCpblties")>
        Public Property CrdhldrVrfctnCpblties() As CardholderVerificationCapability1Code()
            Get
                Return Me.crdhldrVrfctnCpbltiesField
            End Get
            Set
                Me.crdhldrVrfctnCpbltiesField = value
            End Set
        End Property

        '''<remarks/>
        Public Property OnLineCpblties() As OnLineCapability1Code
            Get
                Return Me.onLineCpbltiesField
            End Get
            Set
                Me.onLineCpbltiesField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property OnLineCpbltiesSpecified() As Boolean
            Get
                Return Me.onLineCpbltiesFieldSpecified
            End Get
            Set
                Me.onLineCpbltiesFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("DispCpblties")>
        Public Property DispCpblties() As DisplayCapabilities1()
            Get
                Return Me.dispCpbltiesField
            End Get
            Set
                Me.dispCpbltiesField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PrtLineWidth() As String
            Get
                Return Me.prtLineWidthField
            End Get
            Set
                Me.prtLineWidthField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
   System.SerializableAttribute(),
   System.Diagnostics.DebuggerStepThroughAttribute(),
   System.ComponentModel.DesignerCategoryAttribute("code"),
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class DisplayCapabilities1

        ''' <summary>
        ''' Enum with no presence flag, so XmlSerializer always writes DispTp, using the enum value
        ''' zero when it was never assigned.
        ''' </summary>
        Private dispTpField As UserInterface2Code

        ''' <summary>
        ''' Text rather than a number: the serializer writes the string as given and does not check
        ''' it as a count.
        ''' </summary>
        Private nbOfLinesField As String

        ''' <summary>
        ''' Text, like NbOfLines; the two values are not compared or checked against each other
        ''' here.
        ''' </summary>
        Private lineWidthField As String

        '''<remarks/>
        Public Property DispTp() As UserInterface2Code
            Get
                Return Me.dispTpField
            End Get
            Set
                Me.dispTpField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NbOfLines() As String
            Get
                Return Me.nbOfLinesField
            End Get
            Set
                Me.nbOfLinesField = value
            End Set
        End Property

        '''<remarks/>
        Public Property LineWidth() As String
            Get
                Return Me.lineWidthField
            End Get
            Set
                Me.lineWidthField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
   System.SerializableAttribute(),
   System.Diagnostics.DebuggerStepThroughAttribute(),
   System.ComponentModel.DesignerCategoryAttribute("code"),
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class PointOfInteractionComponent1

        ''' <summary>
        ''' Enum with no Specified companion, so POICmpntTp is always emitted, even when it was
        ''' never set.
        ''' </summary>
        Private pOICmpntTpField As POIComponentType1Code

        ''' <summary>
        ''' Reference-typed text; Nothing omits the ManfctrId element.
        ''' </summary>
        Private manfctrIdField As String

        Private mdlField As String

        Private vrsnNbField As String

        Private srlNbField As String

        ''' <summary>
        ''' Written as one ApprvlNb element per array entry, in order, with no wrapping element;
        ''' Nothing or an empty array writes none.
        ''' </summary>
        Private apprvlNbField() As String

        '''<remarks/>
        Public Property POICmpntTp() As POIComponentType1Code
            Get
                Return Me.pOICmpntTpField
            End Get
            Set
                Me.pOICmpntTpField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ManfctrId() As String
            Get
                Return Me.manfctrIdField
            End Get
            Set
                Me.manfctrIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Mdl() As String
            Get
                Return Me.mdlField
            End Get
            Set
                Me.mdlField = value
            End Set
        End Property

        '''<remarks/>
        Public Property VrsnNb() As String
            Get
                Return Me.vrsnNbField
            End Get
            Set
                Me.vrsnNbField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SrlNb() As String
            Get
                Return Me.srlNbField
            End Get
            Set
                Me.srlNbField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("ApprvlNb")>
        Public Property ApprvlNb() As String()
            Get
                Return Me.apprvlNbField
            End Get
            Set
                ' The array reference is kept as given, so the caller and this object share the
                ' same array instance.
                Me.apprvlNbField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
   System.SerializableAttribute(),
   System.Diagnostics.DebuggerStepThroughAttribute(),
   System.ComponentModel.DesignerCategoryAttribute("code"),
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class AccountIdentification4Choice

        ''' <summary>
        ''' Holds one of two alternatives, and the element name comes from the runtime type: a
        ''' String is written as IBAN, and a GenericAccountIdentification1 as Othr; a value of any
        ''' other type has no mapped element name, so serializing it fails.
        ''' </summary>
        Private itemField As Object

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("IBAN", GetType(String)),
       System.Xml.Serialization.XmlElementAttribute("Othr", GetType(GenericAccountIdentification1))>
        Public Property Item() As Object
            Get
                ' After deserialization this is a String if the XML had IBAN and a
                ' GenericAccountIdentification1 if it had Othr, so readers must test the type
                ' before casting.
                Return Me.itemField
            End Get
            Set
                ' Accepts any Object with no check; a wrong type goes unnoticed until the object
                ' is serialized.
                Me.itemField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class GenericAccountIdentification1

        ''' <summary>
        ''' Identifier text; it is used when the choice above holds this class, and is written
        ''' inside an Othr element.
        ''' </summary>
        Private idField As String

        ''' <summary>
        ''' Nested choice object written as a SchmeNm child element; Nothing omits it.
        ''' </summary>
        Private schmeNmField As AccountSchemeName1Choice

        ''' <summary>
        ''' Plain text issuer; it is separate from, and not checked against, SchmeNm.
        ''' </summary>
        Private issrField As String

        ''' <remarks/>
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property SchmeNm() As AccountSchemeName1Choice
            Get
                Return Me.schmeNmField
            End Get
            Set
                Me.schmeNmField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property

    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
   System.SerializableAttribute(),
   System.Diagnostics.DebuggerStepThroughAttribute(),
   System.ComponentModel.DesignerCategoryAttribute("code"),
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class ProxyAccountIdentification1

        ''' <summary>
        ''' Nested ProxyAccountType1Choice written as a Tp child element; unlike the enum-typed Tp
        ''' in GenericIdentification32, it needs no Specified flag because Nothing already means
        ''' absent.
        ''' </summary>
        Private tpField As ProxyAccountType1Choice

        ''' <summary>
        ''' Text identifier; nothing in this class ties its format to the value in Tp.
        ''' </summary>
        Private idField As String

        '''<remarks/>
        Public Property Tp() As ProxyAccountType1Choice
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class CashDeposit1

        ''' <summary>
        ''' Uses the same ActiveCurrencyAndAmount type as amtField, but the two are separate
        ''' references unless a caller assigns the same instance to both.
        ''' </summary>
        Private noteDnmtnField As ActiveCurrencyAndAmount

        ''' <summary>
        ''' Text count of notes; NbOfNotes, NoteDnmtn and Amt are not related or checked against
        ''' each other in this class, so callers must keep them consistent.
        ''' </summary>
        Private nbOfNotesField As String

        ''' <summary>
        ''' Written as its own Amt element; nothing here computes it from the note count and
        ''' denomination.
        ''' </summary>
        Private amtField As ActiveCurrencyAndAmount

        '''<remarks/>
        Public Property NoteDnmtn() As ActiveCurrencyAndAmount
            Get
                Return Me.noteDnmtnField
            End Get
            Set
                Me.noteDnmtnField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NbOfNotes() As String
            Get
                Return Me.nbOfNotesField
            End Get
            Set
                Me.nbOfNotesField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Amt() As ActiveCurrencyAndAmount
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property
    End Class

    ''' <remarks />
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class SecuritiesAccount19

        ''' <summary>
        ''' Plain text identifier, omitted from XML when Nothing.
        ''' </summary>
        Private idField As String

        ''' <summary>
        ''' Uses GenericIdentification30, a different class from GenericIdentification32 defined
        ''' above, so values of the two are not interchangeable.
        ''' </summary>
        Private tpField As GenericIdentification30

        Private nmField As String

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
        Public Property Tp() As GenericIdentification30
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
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
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class CorporateAction9

        ''' <summary>
        ''' Kept as text; any string is accepted and written verbatim.
        ''' </summary>
        Private evtTpField As String

        Private evtIdField As String

        '''<remarks/>
        Public Property EvtTp() As String
            Get
                Return Me.evtTpField
            End Get
            Set
                Me.evtTpField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EvtId() As String
            Get
                Return Me.evtIdField
            End Get
            Set
                Me.evtIdField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class PaymentReturnReason5

        ''' <summary>
        ''' Nested structure whose Domn and Prtry children can each be present or absent on their
        ''' own.
        ''' </summary>
        Private orgnlBkTxCdField As BankTransactionCodeStructure4

        ''' <summary>
        ''' Reference to a PartyIdentification135, written as a nested Orgtr element when not
        ''' Nothing.
        ''' </summary>
        Private orgtrField As PartyIdentification135

        ''' <summary>
        ''' Nested choice object that supplies the Rsn element; Nothing omits it.
        ''' </summary>
        Private rsnField As ReturnReason5Choice

        ''' <summary>
        ''' Each string becomes its own AddtlInf element, so three entries produce three sibling
        ''' AddtlInf elements in array order.
        ''' </summary>
        Private addtlInfField() As String

        '''<remarks/>
        Public Property OrgnlBkTxCd() As BankTransactionCodeStructure4
            Get
                Return Me.orgnlBkTxCdField
            End Get
            Set
                Me.orgnlBkTxCdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Orgtr() As PartyIdentification135
            Get
                Return Me.orgtrField
            End Get
            Set
                Me.orgtrField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Rsn() As ReturnReason5Choice
            Get
                Return Me.rsnField
            End Get
            Set
                Me.rsnField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("AddtlInf")>
        Public Property AddtlInf() As String()
            Get
                Return Me.addtlInfField
            End Get
            Set
                Me.addtlInfField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class BankTransactionCodeStructure4

        ''' <summary>
        ''' Both Domn and Prtry may be set at once; this class does not make them exclusive or
        ''' require either one.
        ''' </summary>
        Private domnField As BankTransactionCodeStructure5

        ''' <summary>
        ''' Alternative coding held independently of domnField; when both are set, both are
        ''' serialized.
        ''' </summary>
        Private prtryField As ProprietaryBankTransactionCodeStructure1

        '''<remarks/>
        Public Property Domn() As BankTransactionCodeStructure5
            Get
                Return Me.domnField
            End Get
            Set
                Me.domnField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Prtry() As ProprietaryBankTransactionCodeStructure1
            Get
                Return Me.prtryField
            End Get
            Set
                Me.prtryField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class BankTransactionCodeStructure5

        ''' <summary>
        ''' Top level of a three-level nesting: Cd here, then Fmly holding its own Cd and SubFmlyCd.
        ''' </summary>
        Private cdField As String

        ''' <summary>
        ''' Nested BankTransactionCodeStructure6 written as a Fmly child element; Nothing omits the
        ''' whole family level.
        ''' </summary>
        Private fmlyField As BankTransactionCodeStructure6

        '''<remarks/>
        Public Property Cd() As String
            Get
                Return Me.cdField
            End Get
            Set
                Me.cdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Fmly() As BankTransactionCodeStructure6
            Get
                Return Me.fmlyField
            End Get
            Set
                Me.fmlyField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class BankTransactionCodeStructure6

        Private cdField As String

        ''' <summary>
        ''' Text written as SubFmlyCd inside the Fmly element; it is not checked against Cd.
        ''' </summary>
        Private subFmlyCdField As String

        '''<remarks/>
        Public Property Cd() As String
            Get
                Return Me.cdField
            End Get
            Set
                Me.cdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SubFmlyCd() As String
            Get
                Return Me.subFmlyCdField
            End Get
            Set
                Me.subFmlyCdField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class ProprietaryBankTransactionCodeStructure1

        ''' <summary>
        ''' Text code, separate from the structured Domn path in BankTransactionCodeStructure4.
        ''' </summary>
        Private cdField As String

        Private issrField As String

        '''<remarks/>
        Public Property Cd() As String
            Get
                Return Me.cdField
            End Get
            Set
                Me.cdField = value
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

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class TaxInformation10

        ''' <summary>
        ''' Creditor party, typed TaxParty1, which differs from the debtor's TaxParty2 type.
        ''' </summary>
        Private cdtrField As TaxParty1

        Private dbtrField As TaxParty2

        Private admstnZoneField As String

        Private refNbField As String

        Private mtdField As String

        ''' <summary>
        ''' Total taxable base; it is not summed from the Rcrd entries here, so it can disagree with
        ''' them unless callers keep the two in step.
        ''' </summary>
        Private ttlTaxblBaseAmtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' Total tax amount, stored as given and not computed from ttlTaxblBaseAmtField or any
        ''' rate.
        ''' </summary>
        Private ttlTaxAmtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' Date is a value type, so it always holds some value; dtFieldSpecified alone decides
        ''' whether Dt is written.
        ''' </summary>
        Private dtField As Date

        ''' <summary>
        ''' Presence flag for Dt; it starts False, so an assigned date is dropped unless DtSpecified
        ''' is also set.
        ''' </summary>
        Private dtFieldSpecified As Boolean

        ''' <summary>
        ''' Decimal defaults to 0, so the flag below is what separates "no SeqNb" from a real
        ''' sequence number of 0: flag True with 0 writes 0, and flag False writes nothing.
        ''' </summary>
        Private seqNbField As Decimal

        Private seqNbFieldSpecified As Boolean

        ''' <summary>
        ''' Each TaxRecord3 is written as a separate Rcrd element in array order; Nothing writes
        ''' none.
        ''' </summary>
        Private rcrdField() As TaxRecord3

        '''<remarks/>
        Public Property Cdtr() As TaxParty1
            Get
                Return Me.cdtrField
            End Get
            Set
                Me.cdtrField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Dbtr() As TaxParty2
            Get
                Return Me.dbtrField
            End Get
            Set
                Me.dbtrField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AdmstnZone() As String
            Get
                Return Me.admstnZoneField
            End Get
            Set
                Me.admstnZoneField = value
            End Set
        End Property

        '''<remarks/>
        Public Property RefNb() As String
            Get
                Return Me.refNbField
            End Get
            Set
                Me.refNbField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Mtd() As String
            Get
                Return Me.mtdField
            End Get
            Set
                Me.mtdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TtlTaxblBaseAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlTaxblBaseAmtField
            End Get
            Set
                Me.ttlTaxblBaseAmtField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TtlTaxAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlTaxAmtField
            End Get
            Set
                Me.ttlTaxAmtField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property Dt() As Date
            Get
                ' DataType "date" makes the serializer write only the calendar date, so any time
                ' of day on this value is dropped; for example, 14:30 on a given day is written as
                ' that day alone.
                Return Me.dtField
            End Get
            Set
                Me.dtField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property DtSpecified() As Boolean
            Get
                Return Me.dtFieldSpecified
            End Get
            Set
                Me.dtFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property SeqNb() As Decimal
            Get
                Return Me.seqNbField
            End Get
            Set
                Me.seqNbField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property SeqNbSpecified() As Boolean
            Get
                ' Checked before SeqNb is written; reading XML that contains SeqNb sets it back to
                ' True.
                Return Me.seqNbFieldSpecified
            End Get
            Set
                Me.seqNbFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Rcrd")>
        Public Property Rcrd() As TaxRecord3()
            Get
                Return Me.rcrdField
            End Get
            Set
                Me.rcrdField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class TaxPeriod3

        ''' <summary>
        ''' A String with the gYear data type: the serializer writes the text as given, and this
        ''' class does no year parsing or range check.
        ''' </summary>
        Private yrField As String

        ''' <summary>
        ''' Enum value written only when tpFieldSpecified is True.
        ''' </summary>
        Private tpField As TaxRecordPeriod1Code

        ''' <summary>
        ''' Starts False, so Tp is omitted until TpSpecified is set.
        ''' </summary>
        Private tpFieldSpecified As Boolean

        ''' <summary>
        ''' Nested DatePeriod2 written as a FrToDt child element; it is not compared with Yr here.
        ''' </summary>
        Private frToDtField As DatePeriod2

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="gYear")>
        Public Property Yr() As String
            Get
                Return Me.yrField
            End Get
            Set
                Me.yrField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Tp() As TaxRecordPeriod1Code
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property TpSpecified() As Boolean
            Get
                Return Me.tpFieldSpecified
            End Get
            Set
                Me.tpFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property FrToDt() As DatePeriod2
            Get
                Return Me.frToDtField
            End Get
            Set
                Me.frToDtField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
    Public Class TaxAmount3

        ''' <summary>
        ''' Decimal rate with a default of 0; it is written only when rateFieldSpecified is True, so
        ''' an unset rate and a rate of 0 differ only by that flag.
        ''' </summary>
        Private rateField As Decimal

        ''' <summary>
        ''' Presence flag for Rate; for example, Rate set to 0.2 with RateSpecified still False
        ''' produces no Rate element.
        ''' </summary>
        Private rateFieldSpecified As Boolean

        Private taxblBaseAmtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' Total amount, stored as given; nothing here multiplies taxblBaseAmtField by Rate to
        ''' produce it.
        ''' </summary>
        Private ttlAmtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' Each TaxRecordDetails3 becomes a separate Dtls element; no check here makes the items
        ''' add up to TtlAmt.
        ''' </summary>
        Private dtlsField() As TaxRecordDetails3

        '''<remarks/>
        Public Property Rate() As Decimal
            Get
                Return Me.rateField
            End Get
            Set
                Me.rateField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property RateSpecified() As Boolean
            Get
                Return Me.rateFieldSpecified
            End Get
            Set
                Me.rateFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property TaxblBaseAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.taxblBaseAmtField
            End Get
            Set
                Me.taxblBaseAmtField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TtlAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlAmtField
            End Get
            Set
                Me.ttlAmtField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Dtls")>
        Public Property Dtls() As TaxRecordDetails3()
            Get
                Return Me.dtlsField
            End Get
            Set
                Me.dtlsField = value
            End Set
        End Property
    End Class

End Namespace
