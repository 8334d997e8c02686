' Maps a set of banking message parts to and from XML through System.Xml.Serialization. Each class
' only stores values in private fields behind plain get/set properties, with no logic or
' validation, and the serializer builds or reads the element tree by walking those properties.
' Classes nest by reference: TransactionQuantities3Choice can hold a
' FinancialInstrumentQuantity1Choice, Price7 holds a YieldedOrValueType1Choice and a
' PriceRateOrAmount3Choice, and TransactionDates3 holds ProprietaryDate3 entries that hold a
' DateAndDateTime2Choice. Choice classes keep one value in an Item property, and the element name
' comes either from its runtime type or from a companion ItemElementName enum. Optional value-type
' elements pair with an ignored Specified flag that governs whether they are written, and every
' type maps to elements with no XML namespace.
Namespace BankingSchemas
''' <summary>
''' Groups an identifier string with an optional suffix and a source type. SecurityIdentification19
''' holds any number of these as repeated OthrId elements. Nothing here checks the strings, so any
''' length or content passes straight into the XML.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class OtherIdentification1
    
    Private idField As String
    
    Private sfxField As String
    
    ''' <summary>
    ''' A reference-typed child: left as Nothing, the serializer omits the Tp element rather than
    ''' writing an empty one.
    ''' </summary>
    Private tpField As IdentificationSource3Choice
    
    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    Public Property Sfx() As String
        Get
            Return Me.sfxField
        End Get
        Set
            Me.sfxField = value
        End Set
    End Property
    
    Public Property Tp() As IdentificationSource3Choice
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
End Class

''' <summary>
''' Identifies a security by up to three optional parts: an ISIN string, a list of other identifiers
''' and a free-text description. Any member left as Nothing produces no element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class SecurityIdentification19
    
    Private iSINField As String
    
    ''' <summary>
    ''' Holds the OthrId entries in document order; on deserialization the serializer fills this
    ''' from every OthrId element it reads.
    ''' </summary>
    Private othrIdField() As OtherIdentification1
    
    Private descField As String
    
    Public Property ISIN() As String
        Get
            Return Me.iSINField
        End Get
        Set
            Me.iSINField = value
        End Set
    End Property
    
    ''' <summary>
    ''' With no wrapper element, each array entry becomes its own OthrId sibling. An array of three
    ''' entries writes three consecutive OthrId elements, and a Nothing or empty array writes none,
    ''' so readers must handle Nothing here after a round trip.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("OthrId")>  _
    Public Property OthrId() As OtherIdentification1()
        Get
            Return Me.othrIdField
        End Get
        Set
            Me.othrIdField = value
        End Set
    End Property
    
    Public Property Desc() As String
        Get
            Return Me.descField
        End Get
        Set
            Me.descField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries a quantity in proprietary form as two strings, a type label and the quantity itself. Qty
''' stays text, so no numeric parsing or range check happens here, and any arithmetic on it needs a
''' conversion first.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class ProprietaryQuantity1
    
    Private tpField As String
    
    Private qtyField As String
    
    Public Property Tp() As String
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    Public Property Qty() As String
        Get
            Return Me.qtyField
        End Get
        Set
            Me.qtyField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs two decimal amounts, FaceAmt and AmtsdVal. Neither has a Specified flag, so both elements
''' are always written; an instance with only FaceAmt set to 1000 still emits AmtsdVal with 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class OriginalAndCurrentQuantities1
    
    Private faceAmtField As Decimal
    
    Private amtsdValField As Decimal
    
    Public Property FaceAmt() As Decimal
        Get
            Return Me.faceAmtField
        End Get
        Set
            Me.faceAmtField = value
        End Set
    End Property
    
    Public Property AmtsdVal() As Decimal
        Get
            Return Me.amtsdValField
        End Get
        Set
            Me.amtsdValField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds a single decimal that may be written under any of three element names. All three names
''' share the Decimal type, so the serializer cannot choose by type; the XmlChoiceIdentifier ties
''' Item to ItemElementName, whose current value picks the tag.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class FinancialInstrumentQuantity1Choice
    
    ''' <summary>
    ''' Defaults to 0 when never assigned, and that 0 is still written under whichever tag
    ''' ItemElementName names.
    ''' </summary>
    Private itemField As Decimal
    
    ''' <summary>
    ''' Must name one of the three elements listed on Item. Setting only Item and leaving this at
    ''' its default writes the value under whatever element the enum's default member stands for.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType23
    
    ''' <summary>
    ''' Example: Item = 1500 with ItemElementName set to the member for FaceAmt writes a FaceAmt
    ''' element holding 1500. Reading that element back sets both properties, so code that reads
    ''' Item must check ItemElementName to know which kind of quantity it holds.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AmtsdVal", GetType(Decimal)),  _
     System.Xml.Serialization.XmlElementAttribute("FaceAmt", GetType(Decimal)),  _
     System.Xml.Serialization.XmlElementAttribute("Unit", GetType(Decimal)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As Decimal
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Kept out of the XML itself; the serializer only uses it to choose, or to record, the element
    ''' name for Item.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType23
        Get
            Return Me.itemElementNameField
        End Get
        Set
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds exactly one of three quantity forms in an Object. The serializer picks the element name
''' from the runtime type of Item: an OriginalAndCurrentQuantities1 goes out as OrgnlAndCurFaceAmt,
''' a ProprietaryQuantity1 as Prtry and a FinancialInstrumentQuantity1Choice as Qty.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class TransactionQuantities3Choice
    
    ''' <summary>
    ''' Typed as Object so one slot can carry any of the three forms; Nothing writes no child
    ''' element.
    ''' </summary>
    Private itemField As Object
    
    ''' <summary>
    ''' Assigning any type other than the three listed makes serialization fail with an
    ''' InvalidOperationException, since no element name maps to it. After reading, callers must
    ''' test the runtime type, for example with TypeOf ... Is, before casting.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("OrgnlAndCurFaceAmt", GetType(OriginalAndCurrentQuantities1)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(ProprietaryQuantity1)),  _
     System.Xml.Serialization.XmlElementAttribute("Qty", GetType(FinancialInstrumentQuantity1Choice))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds a price either as a currency amount object (Amt) or as a bare decimal rate (Rate). The two
''' mappings have different types, so the runtime type of Item alone selects the element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class PriceRateOrAmount3Choice
    
    Private itemField As Object
    
    ''' <summary>
    ''' A boxed Decimal goes out as Rate and an ActiveOrHistoricCurrencyAnd13DecimalAmount as Amt.
    ''' An Integer or Double matches neither mapping and makes serialization fail, so rates must be
    ''' assigned as Decimal, for example 2.5D.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Amt", GetType(ActiveOrHistoricCurrencyAnd13DecimalAmount)),  _
     System.Xml.Serialization.XmlElementAttribute("Rate", GetType(Decimal))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds either a Boolean yield flag (Yldd) or a PriceValueType1Code (ValTp), told apart by the
''' runtime type of Item; a boxed True writes a Yldd element with the value true.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class YieldedOrValueType1Choice
    
    Private itemField As Object
    
    <System.Xml.Serialization.XmlElementAttribute("ValTp", GetType(PriceValueType1Code)),  _
     System.Xml.Serialization.XmlElementAttribute("Yldd", GetType(Boolean))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
End Class

''' <summary>
''' Combines the kind of price (Tp) with its value (Val). Both are choice wrappers, so a full rate
''' price needs three objects: a Price7 whose Val is a PriceRateOrAmount3Choice with Item = 101.25D
''' writes a Val element containing a Rate element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class Price7
    
    Private tpField As YieldedOrValueType1Choice
    
    Private valField As PriceRateOrAmount3Choice
    
    Public Property Tp() As YieldedOrValueType1Choice
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    Public Property Val() As PriceRateOrAmount3Choice
        Get
            Return Me.valField
        End Get
        Set
            Me.valField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps price entries in an array rather than a single Item, and maps each entry by its own
''' runtime type: Price7 to DealPric and ProprietaryPrice2 to Prtry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class TransactionPrice4Choice
    
    ''' <summary>
    ''' Because this is an array, a mix of both entry types can be present at the same time.
    ''' </summary>
    Private itemsField() As Object
    
    ''' <summary>
    ''' Entries are written as flat siblings in array order; an array holding a Price7 and then a
    ''' ProprietaryPrice2 writes DealPric followed by Prtry. Any other type in the array stops
    ''' serialization with an error.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DealPric", GetType(Price7)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(ProprietaryPrice2))>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a free-text type label with a date choice; TransactionDates3 keeps a list of these for
''' dates beyond its fixed set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class ProprietaryDate3
    
    Private tpField As String
    
    Private dtField As DateAndDateTime2Choice
    
    Public Property Tp() As String
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    Public Property Dt() As DateAndDateTime2Choice
        Get
            Return Me.dtField
        End Get
        Set
            Me.dtField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds one Date written either as a date-only Dt or as a full DtTm. Both names share the Date
''' type, so ItemElementName, not the value, decides which element is used.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class DateAndDateTime2Choice
    
    ''' <summary>
    ''' Defaults to Date.MinValue when unassigned, and with no Specified flag that value is written
    ''' like any other.
    ''' </summary>
    Private itemField As Date
    
    Private itemElementNameField As ItemChoiceType12
    
    ''' <summary>
    ''' The Dt mapping uses DataType date, so only the calendar day is written and any time of day
    ''' is dropped; DtTm keeps both. A value at 14:00 written as Dt reads back at midnight of the
    ''' same day.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Dt", GetType(Date), DataType:="date"),  _
     System.Xml.Serialization.XmlElementAttribute("DtTm", GetType(Date)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As Date
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Not part of the XML; records which of Dt and DtTm was read and decides which is written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType12
        Get
            Return Me.itemElementNameField
        End Get
        Set
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds seven optional timestamps plus any number of proprietary dates. Each Date has an ignored
''' Specified partner because a Date cannot be Nothing: the serializer writes a date only when its
''' flag is True and sets the flag on read when the element is present, so assigning a date without
''' setting its flag leaves it out of the output.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class TransactionDates3
    
    Private accptncDtTmField As Date
    
    ''' <summary>
    ''' Without this flag an absent acceptance time could not be told apart from Date.MinValue.
    ''' </summary>
    Private accptncDtTmFieldSpecified As Boolean
    
    Private tradActvtyCtrctlSttlmDtField As Date
    
    Private tradActvtyCtrctlSttlmDtFieldSpecified As Boolean
    
    Private tradDtField As Date
    
    Private tradDtFieldSpecified As Boolean
    
    Private intrBkSttlmDtField As Date
    
    Private intrBkSttlmDtFieldSpecified As Boolean
    
    Private startDtField As Date
    
    Private startDtFieldSpecified As Boolean
    
    Private endDtField As Date
    
    Private endDtFieldSpecified As Boolean
    
    Private txDtTmField As Date
    
    Private txDtTmFieldSpecified As Boolean
    
    Private prtryField() As ProprietaryDate3
    
    ''' <summary>
    ''' No DataType is given, so this and TxDtTm are written as full date-time values, while the
    ''' five properties marked DataType date keep only the day.
    ''' </summary>
    Public Property AccptncDtTm() As Date
        Get
            Return Me.accptncDtTmField
        End Get
        Set
            Me.accptncDtTmField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AccptncDtTmSpecified() As Boolean
        Get
            Return Me.accptncDtTmFieldSpecified
        End Get
        Set
            Me.accptncDtTmFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Date-only: any time part set here is lost on a round trip through XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property TradActvtyCtrctlSttlmDt() As Date
        Get
            Return Me.tradActvtyCtrctlSttlmDtField
        End Get
        Set
            Me.tradActvtyCtrctlSttlmDtField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: TradActvtyCtrctlSttlmDt set but this flag left False writes no element; setting it
    ''' True writes the date. Each Specified pair in this class follows the same rule.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TradActvtyCtrctlSttlmDtSpecified() As Boolean
        Get
            Return Me.tradActvtyCtrctlSttlmDtFieldSpecified
        End Get
        Set
            Me.tradActvtyCtrctlSttlmDtFieldSpecified = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property TradDt() As Date
        Get
            Return Me.tradDtField
        End Get
        Set
            Me.tradDtField = value
        End Set
    End Property
    
    ''' <summary>
    ''' After deserialization, a False here means the TradDt element was absent, and TradDt then
    ''' holds Date.MinValue rather than a real date.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TradDtSpecified() As Boolean
        Get
            Return Me.tradDtFieldSpecified
        End Get
        Set
            Me.tradDtFieldSpecified = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property IntrBkSttlmDt() As Date
        Get
            Return Me.intrBkSttlmDtField
        End Get
        Set
            Me.intrBkSttlmDtField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property IntrBkSttlmDtSpecified() As Boolean
        Get
            Return Me.intrBkSttlmDtFieldSpecified
        End Get
        Set
            Me.intrBkSttlmDtFieldSpecified = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property StartDt() As Date
        Get
            Return Me.startDtField
        End Get
        Set
            Me.startDtField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property StartDtSpecified() As Boolean
        Get
            Return Me.startDtFieldSpecified
        End Get
        Set
            Me.startDtFieldSpecified = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property EndDt() As Date
        Get
            Return Me.endDtField
        End Get
        Set
            Me.endDtField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property EndDtSpecified() As Boolean
        Get
            Return Me.endDtFieldSpecified
        End Get
        Set
            Me.endDtFieldSpecified = value
        End Set
    End Property
    
    Public Property TxDtTm() As Date
        Get
            Return Me.txDtTmField
        End Get
        Set
            Me.txDtTmField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TxDtTmSpecified() As Boolean
        Get
            Return Me.txDtTmFieldSpecified
        End Get
        Set
            Me.txDtTmFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each ProprietaryDate3 in the array becomes its own Prtry sibling in order, each with its own
    ''' label and date choice; Nothing writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Prtry")>  _
    Public Property Prtry() As ProprietaryDate3()
        Get
            Return Me.prtryField
        End Get
        Set
            Me.prtryField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a garnishment type choice with an optional issuer string. Both members are references, so
''' either may be Nothing and is then left out of the XML.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class GarnishmentType1
    
    Private cdOrPrtryField As GarnishmentType1Choice
    
    Private issrField As String
    
    Public Property CdOrPrtry() As GarnishmentType1Choice
        Get
            Return Me.cdOrPrtryField
        End Get
        Set
            Me.cdOrPrtryField = value
        End Set
    End Property
    
    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set
            Me.issrField = value
        End Set
    End Property
End Class

''' <summary>
''' Describes a garnishment: its type, two parties, a reference, a date, a remitted amount and two
''' indicator flags. Reference members are omitted when Nothing, while the date and both Booleans
''' carry Specified partners so that an absent value differs from a default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class Garnishment3
    
    Private tpField As GarnishmentType1
    
    Private grnsheeField As PartyIdentification135
    
    ''' <summary>
    ''' Grnshee and GrnshmtAdmstr share a type but are separate references; assigning one instance
    ''' to both writes two elements with identical content.
    ''' </summary>
    Private grnshmtAdmstrField As PartyIdentification135
    
    Private refNbField As String
    
    Private dtField As Date
    
    Private dtFieldSpecified As Boolean
    
    Private rmtdAmtField As ActiveOrHistoricCurrencyAndAmount
    
    ''' <summary>
    ''' A Boolean alone cannot mean not given, since False is also its default; the matching
    ''' Specified field decides whether a False is written or the element is skipped.
    ''' </summary>
    Private fmlyMdclInsrncIndField As Boolean
    
    Private fmlyMdclInsrncIndFieldSpecified As Boolean
    
    Private mplyeeTermntnIndField As Boolean
    
    Private mplyeeTermntnIndFieldSpecified As Boolean
    
    Public Property Tp() As GarnishmentType1
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    Public Property Grnshee() As PartyIdentification135
        Get
            Return Me.grnsheeField
        End Get
        Set
            Me.grnsheeField = value
        End Set
    End Property
    
    Public Property GrnshmtAdmstr() As PartyIdentification135
        Get
            Return Me.grnshmtAdmstrField
        End Get
        Set
            Me.grnshmtAdmstrField = value
        End Set
    End Property
    
    Public Property RefNb() As String
        Get
            Return Me.refNbField
        End Get
        Set
            Me.refNbField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Only the day is kept in the XML, so a time set here does not survive a round trip.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property Dt() As Date
        Get
            Return Me.dtField
        End Get
        Set
            Me.dtField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DtSpecified() As Boolean
        Get
            Return Me.dtFieldSpecified
        End Get
        Set
            Me.dtFieldSpecified = value
        End Set
    End Property
    
    Public Property RmtdAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.rmtdAmtField
        End Get
        Set
            Me.rmtdAmtField = value
        End Set
    End Property
    
    Public Property FmlyMdclInsrncInd() As Boolean
        Get
            Return Me.fmlyMdclInsrncIndField
        End Get
        Set
            Me.fmlyMdclInsrncIndField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Set True to write FmlyMdclInsrncInd even when its value is False; left False, the indicator
    ''' is omitted whatever its value.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property FmlyMdclInsrncIndSpecified() As Boolean
        Get
            Return Me.fmlyMdclInsrncIndFieldSpecified
        End Get
        Set
            Me.fmlyMdclInsrncIndFieldSpecified = value
        End Set
    End Property
    
    Public Property MplyeeTermntnInd() As Boolean
        Get
            Return Me.mplyeeTermntnIndField
        End Get
        Set
            Me.mplyeeTermntnIndField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The same rule for MplyeeTermntnInd: a True indicator with this flag False is not written at
    ''' all.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MplyeeTermntnIndSpecified() As Boolean
        Get
            Return Me.mplyeeTermntnIndFieldSpecified
        End Get
        Set
            Me.mplyeeTermntnIndFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Holds tax information: creditor, debtor and ultimate debtor parties, three text fields, two
''' total amounts, an optional date and sequence number, and repeated tax records. The creditor uses
''' TaxParty1 while both debtor roles use TaxParty2.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class TaxData1
    
    Private cdtrField As TaxParty1
    
    Private dbtrField As TaxParty2
    
    Private ultmtDbtrField As TaxParty2
    
    Private admstnZoneField As String
    
    Private refNbField As String
    
    Private mtdField As String
    
    Private ttlTaxblBaseAmtField As ActiveOrHistoricCurrencyAndAmount
    
    Private ttlTaxAmtField As ActiveOrHistoricCurrencyAndAmount
    
    Private dtField As Date
    
    Private dtFieldSpecified As Boolean
    
    ''' <summary>
    ''' Declared Decimal rather than an integer type, so fractional sequence numbers are accepted
    ''' here without complaint.
    ''' </summary>
    Private seqNbField As Decimal
    
    Private seqNbFieldSpecified As Boolean
    
    Private rcrdField() As TaxRecord3
    
    Public Property Cdtr() As TaxParty1
        Get
            Return Me.cdtrField
        End Get
        Set
            Me.cdtrField = value
        End Set
    End Property
    
    Public Property Dbtr() As TaxParty2
        Get
            Return Me.dbtrField
        End Get
        Set
            Me.dbtrField = value
        End Set
    End Property
    
    Public Property UltmtDbtr() As TaxParty2
        Get
            Return Me.ultmtDbtrField
        End Get
        Set
            Me.ultmtDbtrField = value
        End Set
    End Property
    
    Public Property AdmstnZone() As String
        Get
            Return Me.admstnZoneField
        End Get
        Set
            Me.admstnZoneField = value
        End Set
    End Property
    
    Public Property RefNb() As String
        Get
            Return Me.refNbField
        End Get
        Set
            Me.refNbField = value
        End Set
    End Property
    
    Public Property Mtd() As String
        Get
            Return Me.mtdField
        End Get
        Set
            Me.mtdField = value
        End Set
    End Property
    
    Public Property TtlTaxblBaseAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.ttlTaxblBaseAmtField
        End Get
        Set
            Me.ttlTaxblBaseAmtField = value
        End Set
    End Property
    
    Public Property TtlTaxAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.ttlTaxAmtField
        End Get
        Set
            Me.ttlTaxAmtField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Date-only, like the other DataType date members; DtSpecified governs whether it is written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property Dt() As Date
        Get
            Return Me.dtField
        End Get
        Set
            Me.dtField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DtSpecified() As Boolean
        Get
            Return Me.dtFieldSpecified
        End Get
        Set
            Me.dtFieldSpecified = value
        End Set
    End Property
    
    Public Property SeqNb() As Decimal
        Get
            Return Me.seqNbField
        End Get
        Set
            Me.seqNbField = value
        End Set
    End Property
    
    ''' <summary>
    ''' A SeqNb of 0 and an absent SeqNb are told apart only by this flag; after reading, False
    ''' means the element was missing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SeqNbSpecified() As Boolean
        Get
            Return Me.seqNbFieldSpecified
        End Get
        Set
            Me.seqNbFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each TaxRecord3 becomes its own Rcrd sibling in array order; Nothing writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Rcrd")>  _
    Public Property Rcrd() As TaxRecord3()
        Get
            Return Me.rcrdField
        End Get
        Set
            Me.rcrdField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds a document type either as a DocumentType3Code (Cd) or as a free String (Prtry), selected
''' by the runtime type of Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class CreditorReferenceType1Choice
    
    Private itemField As Object
    
    ''' <summary>
    ''' A String goes out as Prtry and an enum value as Cd; passing the enum's numeric value as an
    ''' Integer matches neither mapping and makes serialization fail.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(DocumentType3Code)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds an optional issuer string to the creditor reference type choice; either member may be
''' Nothing and is then omitted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class CreditorReferenceType2
    
    Private cdOrPrtryField As CreditorReferenceType1Choice
    
    Private issrField As String
    
    Public Property CdOrPrtry() As CreditorReferenceType1Choice
        Get
            Return Me.cdOrPrtryField
        End Get
        Set
            Me.cdOrPrtryField = value
        End Set
    End Property
    
    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set
            Me.issrField = value
        End Set
    End Property
End Class

''' <summary>
''' A creditor reference: a type descriptor plus the reference string, both optional and omitted
''' when Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class CreditorReferenceInformation2
    
    Private tpField As CreditorReferenceType2
    
    Private refField As String
    
    Public Property Tp() As CreditorReferenceType2
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    Public Property Ref() As String
        Get
            Return Me.refField
        End Get
        Set
            Me.refField = value
        End Set
    End Property
End Class

''' <summary>
''' Breaks a remittance into a due payable amount, lists of discounts, taxes and adjustments, a
''' credit note amount and a remitted amount. Each amount is stored on its own and none is computed
''' from the others, so a due amount of 100 with a discount of 5 and a remitted amount of 90
''' serializes exactly as given.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class RemittanceAmount2
    
    Private duePyblAmtField As ActiveOrHistoricCurrencyAndAmount
    
    ''' <summary>
    ''' The three array members write as flat repeated siblings, one element per entry in array
    ''' order, and Nothing writes none.
    ''' </summary>
    Private dscntApldAmtField() As DiscountAmountAndType1
    
    Private cdtNoteAmtField As ActiveOrHistoricCurrencyAndAmount
    
    Private taxAmtField() As TaxAmountAndType1
    
    Private adjstmntAmtAndRsnField() As DocumentAdjustment1
    
    Private rmtdAmtField As ActiveOrHistoricCurrencyAndAmount
    
    Public Property DuePyblAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.duePyblAmtField
        End Get
        Set
            Me.duePyblAmtField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each DiscountAmountAndType1 becomes its own DscntApldAmt element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DscntApldAmt")>  _
    Public Property DscntApldAmt() As DiscountAmountAndType1()
        Get
            Return Me.dscntApldAmtField
        End Get
        Set
            Me.dscntApldAmtField = value
        End Set
    End Property
    
    Public Property CdtNoteAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.cdtNoteAmtField
        End Get
        Set
            Me.cdtNoteAmtField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("TaxAmt")>  _
    Public Property TaxAmt() As TaxAmountAndType1()
        Get
            Return Me.taxAmtField
        End Get
        Set
            Me.taxAmtField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each DocumentAdjustment1 becomes its own AdjstmntAmtAndRsn element, carrying its own
    ''' direction and reason.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AdjstmntAmtAndRsn")>  _
    Public Property AdjstmntAmtAndRsn() As DocumentAdjustment1()
        Get
            Return Me.adjstmntAmtAndRsnField
        End Get
        Set
            Me.adjstmntAmtAndRsnField = value
        End Set
    End Property
    
    Public Property RmtdAmt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.rmtdAmtField
        End Get
        Set
            Me.rmtdAmtField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a discount amount with its type choice; both are references and may be Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class DiscountAmountAndType1
    
    Private tpField As DiscountAmountType1Choice
    
    Private amtField As ActiveOrHistoricCurrencyAndAmount
    
    Public Property Tp() As DiscountAmountType1Choice
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.amtField
        End Get
        Set
            Me.amtField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a tax amount with its type choice; both are references and may be Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class TaxAmountAndType1
    
    Private tpField As TaxAmountType1Choice
    
    Private amtField As ActiveOrHistoricCurrencyAndAmount
    
    Public Property Tp() As TaxAmountType1Choice
        Get
            Return Me.tpField
        End Get
        Set
            Me.tpField = value
        End Set
    End Property
    
    Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.amtField
        End Get
        Set
            Me.amtField = value
        End Set
    End Property
End Class

''' <summary>
''' An adjustment to a remittance: an amount, an optional credit or debit direction, a reason and
''' additional text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Public Class DocumentAdjustment1
    
    Private amtField As ActiveOrHistoricCurrencyAndAmount
    
    ''' <summary>
    ''' Being an enum, this always holds a value, the enum's default when never set;
    ''' CdtDbtIndSpecified decides whether that value is written.
    ''' </summary>
    Private cdtDbtIndField As CreditDebitCode
    
    Private cdtDbtIndFieldSpecified As Boolean
    
    Private rsnField As String
    
    Private addtlInfField As String
    
    Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.amtField
        End Get
        Set
            Me.amtField = value
        End Set
    End Property
    
    Public Property CdtDbtInd() As CreditDebitCode
        Get
            Return Me.cdtDbtIndField
        End Get
        Set
            Me.cdtDbtIndField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Left False, no CdtDbtInd element is written; set it True together with CdtDbtInd to state
    ''' the direction. After reading, False means the element was absent.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CdtDbtIndSpecified() As Boolean
        Get
            Return Me.cdtDbtIndFieldSpecified
        End Get
        Set
            Me.cdtDbtIndFieldSpecified = value
        End Set
    End Property
    
    Public Property Rsn() As String
        Get
            Return Me.rsnField
        End Get
        Set
            Me.rsnField = value
        End Set
    End Property
    
    Public Property AddtlInf() As String
        Get
            Return Me.addtlInfField
        End Get
        Set
            Me.addtlInfField = value
        End Set
    End Property
End Class

End Namespace
