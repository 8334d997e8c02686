' Defines the classes that XmlSerializer uses to read and write a nested XML tree. The tree has a
' group header with party and postal-address data, and a card-transaction structure holding card,
' point-of-interaction, payment-context and product details. Each class only keeps values in
' private fields behind public get/set properties, with no logic, so the serializer does all the
' work by reflection over the public properties. Optional value-typed members are paired with
' XmlIgnore'd Specified flags that callers must set before writing. The Choice classes carry one
' Object member whose runtime type decides which element name is written. Objects link only by
' reference, so a caller builds the tree top-down, starting at CardTransaction18 or GroupHeader81,
' before serializing it.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Serialization

Namespace BankingSchemas

''' <summary>
''' Every class in this file carries this same attribute set. Serializable allows runtime
''' serialization of the private fields, and DebuggerStepThrough makes the debugger step over these
''' one-line accessors. DesignerCategory("code") opens the file in the code editor instead of a
''' designer. XmlType with an empty Namespace places the type in no XML namespace. GroupHeader81
''' itself holds the heading data of a message, and its members are written in declaration order.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class GroupHeader81

    ''' <summary>
    ''' Reference-typed members such as this String stay Nothing until assigned. XmlSerializer omits
    ''' an element whose member is Nothing, so an unset MsgId produces no MsgId element at all.
    ''' </summary>
    Private msgIdField As String

    Private creDtTmField As Date

    Private msgRcptField As PartyIdentification135

    Private msgPgntnField As Pagination1

    Private orgnlBizQryField As OriginalBusinessQuery1

    Private addtlInfField As String

    Public Property MsgId() As String
        Get
            Return Me.msgIdField
        End Get
        Set(ByVal value As String)
            ' The setter stores whatever it is given without checks. An empty string is written as
            ' an empty MsgId element, which differs from leaving the property Nothing.
            Me.msgIdField = Value
        End Set
    End Property

    ''' <summary>
    ''' CreDtTm is a Date with no Specified companion, so XmlSerializer writes it every time, even
    ''' if it was never assigned. In that case it emits DateTime.MinValue. The written text follows
    ''' the value's Kind: Utc adds a trailing Z, Local adds the machine's offset, and Unspecified
    ''' adds no offset.
    ''' </summary>
    Public Property CreDtTm() As Date
        Get
            Return Me.creDtTmField
        End Get
        Set(ByVal value As Date)
            Me.creDtTmField = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a nested PartyIdentification135, written as a MsgRcpt element containing that object's
    ''' own members. Leaving it Nothing drops the whole element.
    ''' </summary>
    Public Property MsgRcpt() As PartyIdentification135
        Get
            Return Me.msgRcptField
        End Get
        Set(ByVal value As PartyIdentification135)
            Me.msgRcptField = Value
        End Set
    End Property

    Public Property MsgPgntn() As Pagination1
        Get
            Return Me.msgPgntnField
        End Get
        Set(ByVal value As Pagination1)
            Me.msgPgntnField = Value
        End Set
    End Property

    Public Property OrgnlBizQry() As OriginalBusinessQuery1
        Get
            Return Me.orgnlBizQryField
        End Get
        Set(ByVal value As OriginalBusinessQuery1)
            Me.orgnlBizQryField = Value
        End Set
    End Property

    ''' <summary>
    ''' AddtlInf is free text with no length or content check here. Nothing omits it, and an empty
    ''' string writes an empty element.
    ''' </summary>
    Public Property AddtlInf() As String
        Get
            Return Me.addtlInfField
        End Get
        Set(ByVal value As String)
            Me.addtlInfField = Value
        End Set
    End Property
End Class

''' <summary>
''' All five members of this class are reference types, so each becomes optional in the XML simply
''' by staying Nothing. For the same reason, none of them needs a Specified flag.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class PartyIdentification135

    Private nmField As String

    Private pstlAdrField As PostalAddress24

    Private idField As Party38Choice

    Private ctryOfResField As String

    Private ctctDtlsField As Contact4

    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set(ByVal value As String)
            Me.nmField = Value
        End Set
    End Property

    ''' <summary>
    ''' A nested PostalAddress24 object. Setting it to an instance whose members are all Nothing
    ''' still writes an empty PstlAdr element, whereas Nothing writes none.
    ''' </summary>
    Public Property PstlAdr() As PostalAddress24
        Get
            Return Me.pstlAdrField
        End Get
        Set(ByVal value As PostalAddress24)
            Me.pstlAdrField = Value
        End Set
    End Property

    Public Property Id() As Party38Choice
        Get
            Return Me.idField
        End Get
        Set(ByVal value As Party38Choice)
            Me.idField = Value
        End Set
    End Property

    ''' <summary>
    ''' CtryOfRes is stored as plain text, and no check is made on its length or its characters
    ''' before it is written.
    ''' </summary>
    Public Property CtryOfRes() As String
        Get
            Return Me.ctryOfResField
        End Get
        Set(ByVal value As String)
            Me.ctryOfResField = Value
        End Set
    End Property

    Public Property CtctDtls() As Contact4
        Get
            Return Me.ctctDtlsField
        End Get
        Set(ByVal value As Contact4)
            Me.ctctDtlsField = Value
        End Set
    End Property
End Class

''' <summary>
''' Sixteen members: fourteen Strings, one AddressType3Choice and one String array. None of them is
''' a value type, so there are no Specified flags and presence is decided solely by Nothing.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class PostalAddress24

    ''' <summary>
    ''' AdrTp holds the Choice wrapper, not the chosen value. The real value sits in
    ''' AddressType3Choice.Item.
    ''' </summary>
    Private adrTpField As AddressType3Choice

    Private deptField As String

    Private subDeptField As String

    Private strtNmField As String

    Private bldgNbField As String

    Private bldgNmField As String

    Private flrField As String

    Private pstBxField As String

    Private roomField As String

    Private pstCdField As String

    Private twnNmField As String

    Private twnLctnNmField As String

    Private dstrctNmField As String

    Private ctrySubDvsnField As String

    Private ctryField As String

    Private adrLineField() As String

    Public Property AdrTp() As AddressType3Choice
        Get
            Return Me.adrTpField
        End Get
        Set(ByVal value As AddressType3Choice)
            Me.adrTpField = Value
        End Set
    End Property

    Public Property Dept() As String
        Get
            Return Me.deptField
        End Get
        Set(ByVal value As String)
            Me.deptField = Value
        End Set
    End Property

    Public Property SubDept() As String
        Get
            Return Me.subDeptField
        End Get
        Set(ByVal value As String)
            Me.subDeptField = Value
        End Set
    End Property

    Public Property StrtNm() As String
        Get
            Return Me.strtNmField
        End Get
        Set(ByVal value As String)
            Me.strtNmField = Value
        End Set
    End Property

    ''' <summary>
    ''' BldgNb is held as text rather than as a number, so a value such as 007 keeps its leading
    ''' zeros through a write and read.
    ''' </summary>
    Public Property BldgNb() As String
        Get
            Return Me.bldgNbField
        End Get
        Set(ByVal value As String)
            Me.bldgNbField = Value
        End Set
    End Property

    Public Property BldgNm() As String
        Get
            Return Me.bldgNmField
        End Get
        Set(ByVal value As String)
            Me.bldgNmField = Value
        End Set
    End Property

    Public Property Flr() As String
        Get
            Return Me.flrField
        End Get
        Set(ByVal value As String)
            Me.flrField = Value
        End Set
    End Property

    Public Property PstBx() As String
        Get
            Return Me.pstBxField
        End Get
        Set(ByVal value As String)
            Me.pstBxField = Value
        End Set
    End Property

    Public Property Room() As String
        Get
            Return Me.roomField
        End Get
        Set(ByVal value As String)
            Me.roomField = Value
        End Set
    End Property

    ''' <summary>
    ''' PstCd is text as well, so mixed letters and digits and leading zeros are kept exactly as
    ''' assigned.
    ''' </summary>
    Public Property PstCd() As String
        Get
            Return Me.pstCdField
        End Get
        Set(ByVal value As String)
            Me.pstCdField = Value
        End Set
    End Property

    Public Property TwnNm() As String
        Get
            Return Me.twnNmField
        End Get
        Set(ByVal value As String)
            Me.twnNmField = Value
        End Set
    End Property

    Public Property TwnLctnNm() As String
        Get
            Return Me.twnLctnNmField
        End Get
        Set(ByVal value As String)
            Me.twnLctnNmField = Value
        End Set
    End Property

    Public Property DstrctNm() As String
        Get
            Return Me.dstrctNmField
        End Get
        Set(ByVal value As String)
            Me.dstrctNmField = Value
        End Set
    End Property

    Public Property CtrySubDvsn() As String
        Get
            Return Me.ctrySubDvsnField
        End Get
        Set(ByVal value As String)
            Me.ctrySubDvsnField = Value
        End Set
    End Property

    Public Property Ctry() As String
        Get
            Return Me.ctryField
        End Get
        Set(ByVal value As String)
            Me.ctryField = Value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement("AdrLine") on an array property makes XmlSerializer write one AdrLine element per
    ''' array entry, directly inside the address with no wrapping element. For the array {"A", "B"}
    ''' that gives two sibling AdrLine elements. On read, the entries are collected back into an
    ''' array in document order. A Nothing array writes no AdrLine element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AdrLine")>
    Public Property AdrLine() As String()
        Get
            Return Me.adrLineField
        End Get
        Set(ByVal value As String())
            Me.adrLineField = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds exactly one of two alternatives in a single member. The element name written for it tells
''' a reader which alternative is present.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class AddressType3Choice

    ''' <summary>
    ''' itemField is typed as Object because the two alternatives, an enum and a class, share no
    ''' other common type. The property attributes below limit which types are accepted at
    ''' serialization time.
    ''' </summary>
    Private itemField As Object

    ''' <summary>
    ''' XmlSerializer maps the runtime type of Item to an element name: an AddressType2Code value is
    ''' written as Cd, and a GenericIdentification30 as Prtry. On read, the element name decides
    ''' which type is created and stored here. Any other type fails serialization with
    ''' InvalidOperationException. Nothing writes neither element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(AddressType2Code)),
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(GenericIdentification30))>
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As Object)
            Me.itemField = Value
        End Set
    End Property
End Class

''' <summary>
''' Three free-text members, written in the order Id, Issr, SchmeNm. GenericIdentification1 further
''' down has the same three names but declares SchmeNm before Issr. The two therefore produce
''' different element orders and cannot be swapped for each other.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class GenericIdentification30

    Private idField As String

    Private issrField As String

    Private schmeNmField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = Value
        End Set
    End Property

    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set(ByVal value As String)
            Me.issrField = Value
        End Set
    End Property

    Public Property SchmeNm() As String
        Get
            Return Me.schmeNmField
        End Get
        Set(ByVal value As String)
            Me.schmeNmField = Value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a text label with an XML fragment that is kept as a DOM node and not bound to any class.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class SupplementaryData1

    Private plcAndNmField As String

    ''' <summary>
    ''' Envlp is typed as XmlElement, so its content can be any XML element tree. XmlSerializer
    ''' carries that node into and out of the document without mapping it to properties. Callers
    ''' must build or inspect it through the System.Xml DOM.
    ''' </summary>
    Private envlpField As XmlElement

    Public Property PlcAndNm() As String
        Get
            Return Me.plcAndNmField
        End Get
        Set(ByVal value As String)
            Me.plcAndNmField = Value
        End Set
    End Property

    Public Property Envlp() As XmlElement
        Get
            Return Me.envlpField
        End Get
        Set(ByVal value As XmlElement)
            Me.envlpField = Value
        End Set
    End Property
End Class

''' <summary>
''' Mixes reference members, which are optional by being Nothing, with one enum and three Decimal
''' members. Those four cannot be Nothing, so each has its own Specified companion.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class Product2

    Private pdctCdField As String

    Private unitOfMeasrField As UnitOfMeasure1Code

    Private unitOfMeasrFieldSpecified As Boolean

    Private pdctQtyField As Decimal

    Private pdctQtyFieldSpecified As Boolean

    Private unitPricField As Decimal

    Private unitPricFieldSpecified As Boolean

    Private pdctAmtField As Decimal

    Private pdctAmtFieldSpecified As Boolean

    Private taxTpField As String

    Private addtlPdctInfField As String

    Public Property PdctCd() As String
        Get
            Return Me.pdctCdField
        End Get
        Set(ByVal value As String)
            Me.pdctCdField = Value
        End Set
    End Property

    Public Property UnitOfMeasr() As UnitOfMeasure1Code
        Get
            Return Me.unitOfMeasrField
        End Get
        Set(ByVal value As UnitOfMeasure1Code)
            Me.unitOfMeasrField = Value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer treats a public Boolean named &lt;member&gt;Specified as the presence flag for
    ''' &lt;member&gt;. While this flag is False, no UnitOfMeasr element is written, whatever
    ''' UnitOfMeasr holds. On read, the serializer sets it True when the element is present.
    ''' XmlIgnore keeps the flag itself out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property UnitOfMeasrSpecified() As Boolean
        Get
            Return Me.unitOfMeasrFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.unitOfMeasrFieldSpecified = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting PdctQty to 2.5 alone writes nothing. PdctQtySpecified must also be set to True,
    ''' after which the value is written with invariant formatting as 2.5.
    ''' </summary>
    Public Property PdctQty() As Decimal
        Get
            Return Me.pdctQtyField
        End Get
        Set(ByVal value As Decimal)
            Me.pdctQtyField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property PdctQtySpecified() As Boolean
        Get
            Return Me.pdctQtyFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.pdctQtyFieldSpecified = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing links UnitPric, PdctQty and PdctAmt. Assigning one neither computes nor flags
    ''' another, so a caller who wants all three in the XML must set each value and its Specified
    ''' flag.
    ''' </summary>
    Public Property UnitPric() As Decimal
        Get
            Return Me.unitPricField
        End Get
        Set(ByVal value As Decimal)
            Me.unitPricField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property UnitPricSpecified() As Boolean
        Get
            Return Me.unitPricFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.unitPricFieldSpecified = Value
        End Set
    End Property

    Public Property PdctAmt() As Decimal
        Get
            Return Me.pdctAmtField
        End Get
        Set(ByVal value As Decimal)
            Me.pdctAmtField = Value
        End Set
    End Property

    ''' <summary>
    ''' When a document lacking PdctAmt is read, this flag stays False and PdctAmt keeps the Decimal
    ''' default of zero. Callers should test the flag rather than compare the amount with zero.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property PdctAmtSpecified() As Boolean
        Get
            Return Me.pdctAmtFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.pdctAmtFieldSpecified = Value
        End Set
    End Property

    ''' <summary>
    ''' TaxTp is plain text. Unlike the Decimal members, it needs no Specified flag because Nothing
    ''' already means absent.
    ''' </summary>
    Public Property TaxTp() As String
        Get
            Return Me.taxTpField
        End Get
        Set(ByVal value As String)
            Me.taxTpField = Value
        End Set
    End Property

    Public Property AddtlPdctInf() As String
        Get
            Return Me.addtlPdctInfField
        End Get
        Set(ByVal value As String)
            Me.addtlPdctInfField = Value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a timestamp with a reference string. TxDtTm has no Specified flag and is always written as
''' a full date and time, while TxRef is omitted when Nothing.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class TransactionIdentifier1

    Private txDtTmField As Date

    Private txRefField As String

    Public Property TxDtTm() As Date
        Get
            ' An unassigned TxDtTm returns DateTime.MinValue, and that value is what gets
            ' serialized.
            Return Me.txDtTmField
        End Get
        Set(ByVal value As Date)
            Me.txDtTmField = Value
        End Set
    End Property

    Public Property TxRef() As String
        Get
            Return Me.txRefField
        End Get
        Set(ByVal value As String)
            Me.txRefField = Value
        End Set
    End Property
End Class

''' <summary>
''' Both members are enums with no Specified flags. Whenever an instance of this class is attached
''' to a PaymentContext3, both elements are written, using the enum's zero value for any member
''' never assigned.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class CardholderAuthentication2

    Private authntcnMtdField As AuthenticationMethod1Code

    Private authntcnNttyField As AuthenticationEntity1Code

    Public Property AuthntcnMtd() As AuthenticationMethod1Code
        Get
            Return Me.authntcnMtdField
        End Get
        Set(ByVal value As AuthenticationMethod1Code)
            Me.authntcnMtdField = Value
        End Set
    End Property

    Public Property AuthntcnNtty() As AuthenticationEntity1Code
        Get
            Return Me.authntcnNttyField
        End Get
        Set(ByVal value As AuthenticationEntity1Code)
            Me.authntcnNttyField = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds eight optional value-typed members, each paired with an XmlIgnore'd Specified flag. Three
''' more members have no flag: AttndntLang and AuthntcnMtd are omitted when Nothing, and
''' CardDataNtryMd is always written.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class PaymentContext3

    Private cardPresField As Boolean

    Private cardPresFieldSpecified As Boolean

    Private crdhldrPresField As Boolean

    Private crdhldrPresFieldSpecified As Boolean

    Private onLineCntxtField As Boolean

    Private onLineCntxtFieldSpecified As Boolean

    Private attndncCntxtField As AttendanceContext1Code

    Private attndncCntxtFieldSpecified As Boolean

    Private txEnvtField As TransactionEnvironment1Code

    Private txEnvtFieldSpecified As Boolean

    Private txChanlField As TransactionChannel1Code

    Private txChanlFieldSpecified As Boolean

    Private attndntMsgCpblField As Boolean

    Private attndntMsgCpblFieldSpecified As Boolean

    Private attndntLangField As String

    Private cardDataNtryMdField As CardDataReading1Code

    Private fllbckIndField As Boolean

    Private fllbckIndFieldSpecified As Boolean

    Private authntcnMtdField As CardholderAuthentication2

    ''' <summary>
    ''' A Boolean cannot by itself mean "not stated". With CardPresSpecified False nothing is
    ''' written. With it True, the value is written as true or false. So CardPres = False alone does
    ''' not mean the element is absent.
    ''' </summary>
    Public Property CardPres() As Boolean
        Get
            Return Me.cardPresField
        End Get
        Set(ByVal value As Boolean)
            Me.cardPresField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property CardPresSpecified() As Boolean
        Get
            Return Me.cardPresFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.cardPresFieldSpecified = Value
        End Set
    End Property

    Public Property CrdhldrPres() As Boolean
        Get
            Return Me.crdhldrPresField
        End Get
        Set(ByVal value As Boolean)
            Me.crdhldrPresField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property CrdhldrPresSpecified() As Boolean
        Get
            Return Me.crdhldrPresFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.crdhldrPresFieldSpecified = Value
        End Set
    End Property

    Public Property OnLineCntxt() As Boolean
        Get
            Return Me.onLineCntxtField
        End Get
        Set(ByVal value As Boolean)
            Me.onLineCntxtField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property OnLineCntxtSpecified() As Boolean
        Get
            Return Me.onLineCntxtFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.onLineCntxtFieldSpecified = Value
        End Set
    End Property

    ''' <summary>
    ''' AttndncCntxt is an enum, so it defaults to its zero value. It reaches the XML only after
    ''' AttndncCntxtSpecified is set to True.
    ''' </summary>
    Public Property AttndncCntxt() As AttendanceContext1Code
        Get
            Return Me.attndncCntxtField
        End Get
        Set(ByVal value As AttendanceContext1Code)
            Me.attndncCntxtField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property AttndncCntxtSpecified() As Boolean
        Get
            Return Me.attndncCntxtFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.attndncCntxtFieldSpecified = Value
        End Set
    End Property

    Public Property TxEnvt() As TransactionEnvironment1Code
        Get
            Return Me.txEnvtField
        End Get
        Set(ByVal value As TransactionEnvironment1Code)
            Me.txEnvtField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property TxEnvtSpecified() As Boolean
        Get
            Return Me.txEnvtFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.txEnvtFieldSpecified = Value
        End Set
    End Property

    ''' <summary>
    ''' The same Specified rule applies here: assign TxChanl and then set TxChanlSpecified, in
    ''' either order, before serializing.
    ''' </summary>
    Public Property TxChanl() As TransactionChannel1Code
        Get
            Return Me.txChanlField
        End Get
        Set(ByVal value As TransactionChannel1Code)
            Me.txChanlField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property TxChanlSpecified() As Boolean
        Get
            Return Me.txChanlFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.txChanlFieldSpecified = Value
        End Set
    End Property

    Public Property AttndntMsgCpbl() As Boolean
        Get
            Return Me.attndntMsgCpblField
        End Get
        Set(ByVal value As Boolean)
            Me.attndntMsgCpblField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property AttndntMsgCpblSpecified() As Boolean
        Get
            Return Me.attndntMsgCpblFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.attndntMsgCpblFieldSpecified = Value
        End Set
    End Property

    ''' <summary>
    ''' AttndntLang is text with no format check. Its presence depends only on whether it is
    ''' Nothing.
    ''' </summary>
    Public Property AttndntLang() As String
        Get
            Return Me.attndntLangField
        End Get
        Set(ByVal value As String)
            Me.attndntLangField = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other enums in this class, CardDataNtryMd has no Specified flag. It is written
    ''' every time a PaymentContext3 is serialized, even if it was never assigned.
    ''' </summary>
    Public Property CardDataNtryMd() As CardDataReading1Code
        Get
            Return Me.cardDataNtryMdField
        End Get
        Set(ByVal value As CardDataReading1Code)
            Me.cardDataNtryMdField = Value
        End Set
    End Property

    Public Property FllbckInd() As Boolean
        Get
            Return Me.fllbckIndField
        End Get
        Set(ByVal value As Boolean)
            Me.fllbckIndField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property FllbckIndSpecified() As Boolean
        Get
            Return Me.fllbckIndFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.fllbckIndFieldSpecified = Value
        End Set
    End Property

    ''' <summary>
    ''' AuthntcnMtd here holds a CardholderAuthentication2 object, not a code. It shares its name
    ''' with that class's own enum property. Leaving it Nothing omits the element, while attaching
    ''' an object writes both of that object's enum members.
    ''' </summary>
    Public Property AuthntcnMtd() As CardholderAuthentication2
        Get
            Return Me.authntcnMtdField
        End Get
        Set(ByVal value As CardholderAuthentication2)
            Me.authntcnMtdField = Value
        End Set
    End Property
End Class

''' <summary>
''' One of the two alternatives that CardTransaction3Choice.Item may hold, written there as Indv. It
''' shares AddtlSvc, TxCtgy and SaleRcncltnId with CardAggregated2, and adds data for a single
''' transaction.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class CardIndividualTransaction2

    Private iCCRltdDataField As String

    Private pmtCntxtField As PaymentContext3

    Private addtlSvcField As CardPaymentServiceType2Code

    Private addtlSvcFieldSpecified As Boolean

    Private txCtgyField As String

    Private saleRcncltnIdField As String

    Private saleRefNbField As String

    Private rePresntmntRsnField As String

    Private seqNbField As String

    Private txIdField As TransactionIdentifier1

    Private pdctField As Product2

    Private vldtnDtField As Date

    Private vldtnDtFieldSpecified As Boolean

    Private vldtnSeqNbField As String

    ''' <summary>
    ''' ICCRltdData is kept as one String. Its contents are written as element text without parsing
    ''' or checks.
    ''' </summary>
    Public Property ICCRltdData() As String
        Get
            Return Me.iCCRltdDataField
        End Get
        Set(ByVal value As String)
            Me.iCCRltdDataField = Value
        End Set
    End Property

    Public Property PmtCntxt() As PaymentContext3
        Get
            Return Me.pmtCntxtField
        End Get
        Set(ByVal value As PaymentContext3)
            Me.pmtCntxtField = Value
        End Set
    End Property

    Public Property AddtlSvc() As CardPaymentServiceType2Code
        Get
            Return Me.addtlSvcField
        End Get
        Set(ByVal value As CardPaymentServiceType2Code)
            Me.addtlSvcField = Value
        End Set
    End Property

    ''' <summary>
    ''' AddtlSvc is written only while this flag is True. After reading, a False flag means the
    ''' element was absent, not that the service value is zero.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property AddtlSvcSpecified() As Boolean
        Get
            Return Me.addtlSvcFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.addtlSvcFieldSpecified = Value
        End Set
    End Property

    Public Property TxCtgy() As String
        Get
            Return Me.txCtgyField
        End Get
        Set(ByVal value As String)
            Me.txCtgyField = Value
        End Set
    End Property

    Public Property SaleRcncltnId() As String
        Get
            Return Me.saleRcncltnIdField
        End Get
        Set(ByVal value As String)
            Me.saleRcncltnIdField = Value
        End Set
    End Property

    Public Property SaleRefNb() As String
        Get
            Return Me.saleRefNbField
        End Get
        Set(ByVal value As String)
            Me.saleRefNbField = Value
        End Set
    End Property

    Public Property RePresntmntRsn() As String
        Get
            Return Me.rePresntmntRsnField
        End Get
        Set(ByVal value As String)
            Me.rePresntmntRsnField = Value
        End Set
    End Property

    ''' <summary>
    ''' SeqNb is text, so ordering or arithmetic on it needs an explicit conversion by the caller.
    ''' </summary>
    Public Property SeqNb() As String
        Get
            Return Me.seqNbField
        End Get
        Set(ByVal value As String)
            Me.seqNbField = Value
        End Set
    End Property

    Public Property TxId() As TransactionIdentifier1
        Get
            Return Me.txIdField
        End Get
        Set(ByVal value As TransactionIdentifier1)
            Me.txIdField = Value
        End Set
    End Property

    Public Property Pdct() As Product2
        Get
            Return Me.pdctField
        End Get
        Set(ByVal value As Product2)
            Me.pdctField = Value
        End Set
    End Property

    ''' <summary>
    ''' DataType "date" writes only the date part of VldtnDt. A time of day stored on it is dropped
    ''' and does not survive a write and read. The element appears only while VldtnDtSpecified is
    ''' True.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
    Public Property VldtnDt() As Date
        Get
            Return Me.vldtnDtField
        End Get
        Set(ByVal value As Date)
            Me.vldtnDtField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property VldtnDtSpecified() As Boolean
        Get
            Return Me.vldtnDtFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.vldtnDtFieldSpecified = Value
        End Set
    End Property

    Public Property VldtnSeqNb() As String
        Get
            Return Me.vldtnSeqNbField
        End Get
        Set(ByVal value As String)
            Me.vldtnSeqNbField = Value
        End Set
    End Property
End Class

''' <summary>
''' Wraps either an aggregated or an individual card transaction in one member. The element name in
''' the XML records which one it is.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class CardTransaction3Choice

    Private itemField As Object

    ''' <summary>
    ''' A CardAggregated2 in Item is written as Aggtd, and a CardIndividualTransaction2 as Indv. On
    ''' read, the element name picks the type. Code using a deserialized object must test the
    ''' runtime type, for example with TypeOf Item Is CardAggregated2, before casting. Any other
    ''' type fails serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Aggtd", GetType(CardAggregated2)),
     System.Xml.Serialization.XmlElementAttribute("Indv", GetType(CardIndividualTransaction2))>
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As Object)
            Me.itemField = Value
        End Set
    End Property
End Class

''' <summary>
''' Describes a group of transactions by a sequence-number range and a date range, instead of by one
''' transaction's identifiers.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class CardAggregated2

    Private addtlSvcField As CardPaymentServiceType2Code

    Private addtlSvcFieldSpecified As Boolean

    Private txCtgyField As String

    Private saleRcncltnIdField As String

    Private seqNbRgField As CardSequenceNumberRange1

    Private txDtRgField As DateOrDateTimePeriod1Choice

    Public Property AddtlSvc() As CardPaymentServiceType2Code
        Get
            Return Me.addtlSvcField
        End Get
        Set(ByVal value As CardPaymentServiceType2Code)
            Me.addtlSvcField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property AddtlSvcSpecified() As Boolean
        Get
            Return Me.addtlSvcFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.addtlSvcFieldSpecified = Value
        End Set
    End Property

    Public Property TxCtgy() As String
        Get
            Return Me.txCtgyField
        End Get
        Set(ByVal value As String)
            Me.txCtgyField = Value
        End Set
    End Property

    Public Property SaleRcncltnId() As String
        Get
            Return Me.saleRcncltnIdField
        End Get
        Set(ByVal value As String)
            Me.saleRcncltnIdField = Value
        End Set
    End Property

    ''' <summary>
    ''' A nested CardSequenceNumberRange1. Nothing omits the whole range.
    ''' </summary>
    Public Property SeqNbRg() As CardSequenceNumberRange1
        Get
            Return Me.seqNbRgField
        End Get
        Set(ByVal value As CardSequenceNumberRange1)
            Me.seqNbRgField = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the Choice wrapper. Whether the range is date-only or date-and-time depends on the
    ''' type placed in its Item.
    ''' </summary>
    Public Property TxDtRg() As DateOrDateTimePeriod1Choice
        Get
            Return Me.txDtRgField
        End Get
        Set(ByVal value As DateOrDateTimePeriod1Choice)
            Me.txDtRgField = Value
        End Set
    End Property
End Class

''' <summary>
''' Both bounds are Strings, so a value such as 0010 keeps its leading zeros. No check is made here
''' that FrstTx comes before LastTx.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class CardSequenceNumberRange1

    Private frstTxField As String

    Private lastTxField As String

    Public Property FrstTx() As String
        Get
            Return Me.frstTxField
        End Get
        Set(ByVal value As String)
            Me.frstTxField = Value
        End Set
    End Property

    Public Property LastTx() As String
        Get
            Return Me.lastTxField
        End Get
        Set(ByVal value As String)
            Me.lastTxField = Value
        End Set
    End Property
End Class

<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class DateOrDateTimePeriod1Choice

    Private itemField As Object

    ''' <summary>
    ''' A DatePeriod2 in Item is written as Dt, and a DateTimePeriod1 as DtTm. Reading reverses this
    ''' by element name. Other types make serialization fail.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Dt", GetType(DatePeriod2)),
     System.Xml.Serialization.XmlElementAttribute("DtTm", GetType(DateTimePeriod1))>
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As Object)
            Me.itemField = Value
        End Set
    End Property
End Class

''' <summary>
''' Both bounds use the date-only XML type. Neither is checked against the other, so FrDt may be
''' later than ToDt.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class DatePeriod2

    Private frDtField As Date

    Private toDtField As Date

    ''' <summary>
    ''' The time of day of FrDt is discarded on write because of DataType "date". Both dates lack
    ''' Specified flags, so they are always written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
    Public Property FrDt() As Date
        Get
            Return Me.frDtField
        End Get
        Set(ByVal value As Date)
            Me.frDtField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
    Public Property ToDt() As Date
        Get
            Return Me.toDtField
        End Get
        Set(ByVal value As Date)
            Me.toDtField = Value
        End Set
    End Property
End Class

''' <summary>
''' Both bounds are written as full date-time values and always appear, defaulting to
''' DateTime.MinValue when unset. No ordering between them is checked.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class DateTimePeriod1

    Private frDtTmField As Date

    Private toDtTmField As Date

    Public Property FrDtTm() As Date
        Get
            Return Me.frDtTmField
        End Get
        Set(ByVal value As Date)
            Me.frDtTmField = Value
        End Set
    End Property

    Public Property ToDtTm() As Date
        Get
            Return Me.toDtTmField
        End Get
        Set(ByVal value As Date)
            Me.toDtTmField = Value
        End Set
    End Property
End Class

''' <summary>
''' The root of the card-transaction tree. It links the card, the point of interaction, the
''' transaction choice and a prepaid account, all as optional nested objects.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class CardTransaction18

    Private cardField As PaymentCard4

    Private pOIField As PointOfInteraction1

    Private txField As CardTransaction3Choice

    Private prePdAcctField As CashAccount40

    Public Property Card() As PaymentCard4
        Get
            Return Me.cardField
        End Get
        Set(ByVal value As PaymentCard4)
            Me.cardField = Value
        End Set
    End Property

    Public Property POI() As PointOfInteraction1
        Get
            Return Me.pOIField
        End Get
        Set(ByVal value As PointOfInteraction1)
            Me.pOIField = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the Choice wrapper, so the actual transaction data is found in Tx.Item.
    ''' </summary>
    Public Property Tx() As CardTransaction3Choice
        Get
            Return Me.txField
        End Get
        Set(ByVal value As CardTransaction3Choice)
            Me.txField = Value
        End Set
    End Property

    ''' <summary>
    ''' A nested CashAccount40. Nothing omits the PrePdAcct element.
    ''' </summary>
    Public Property PrePdAcct() As CashAccount40
        Get
            Return Me.prePdAcctField
        End Get
        Set(ByVal value As CashAccount40)
            Me.prePdAcctField = Value
        End Set
    End Property
End Class

''' <summary>
''' Groups the card's data under PlainCardData with country, brand and extra text. All four members
''' are optional by being Nothing.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class PaymentCard4

    Private plainCardDataField As PlainCardData1

    Private cardCtryCdField As String

    Private cardBrndField As GenericIdentification1

    Private addtlCardDataField As String

    Public Property PlainCardData() As PlainCardData1
        Get
            Return Me.plainCardDataField
        End Get
        Set(ByVal value As PlainCardData1)
            Me.plainCardDataField = Value
        End Set
    End Property

    Public Property CardCtryCd() As String
        Get
            Return Me.cardCtryCdField
        End Get
        Set(ByVal value As String)
            Me.cardCtryCdField = Value
        End Set
    End Property

    ''' <summary>
    ''' CardBrnd uses GenericIdentification1, whose element order is Id, SchmeNm, Issr.
    ''' </summary>
    Public Property CardBrnd() As GenericIdentification1
        Get
            Return Me.cardBrndField
        End Get
        Set(ByVal value As GenericIdentification1)
            Me.cardBrndField = Value
        End Set
    End Property

    Public Property AddtlCardData() As String
        Get
            Return Me.addtlCardDataField
        End Get
        Set(ByVal value As String)
            Me.addtlCardDataField = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds card data as plain strings plus repeated track entries and a security-code object. None of
''' these members is a value type, so there are no Specified flags.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class PlainCardData1

    Private pANField As String

    Private cardSeqNbField As String

    Private fctvDtField As String

    Private xpryDtField As String

    Private svcCdField As String

    Private trckDataField() As TrackData1

    Private cardSctyCdField As CardSecurityInformation1

    ''' <summary>
    ''' PAN is stored and written exactly as assigned, with no formatting or length check in these
    ''' accessors.
    ''' </summary>
    Public Property PAN() As String
        Get
            Return Me.pANField
        End Get
        Set(ByVal value As String)
            Me.pANField = Value
        End Set
    End Property

    Public Property CardSeqNb() As String
        Get
            Return Me.cardSeqNbField
        End Get
        Set(ByVal value As String)
            Me.cardSeqNbField = Value
        End Set
    End Property

    ''' <summary>
    ''' DataType gYearMonth is set on a String property, so the value is kept as text. These
    ''' accessors do not check that it has year-month form.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="gYearMonth")>
    Public Property FctvDt() As String
        Get
            Return Me.fctvDtField
        End Get
        Set(ByVal value As String)
            Me.fctvDtField = Value
        End Set
    End Property

    ''' <summary>
    ''' XpryDt has the same text handling as FctvDt, and no comparison between the two dates is made
    ''' here.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="gYearMonth")>
    Public Property XpryDt() As String
        Get
            Return Me.xpryDtField
        End Get
        Set(ByVal value As String)
            Me.xpryDtField = Value
        End Set
    End Property

    Public Property SvcCd() As String
        Get
            Return Me.svcCdField
        End Get
        Set(ByVal value As String)
            Me.svcCdField = Value
        End Set
    End Property

    ''' <summary>
    ''' Each TrackData1 in the array becomes its own TrckData element, written side by side with no
    ''' wrapper. Nothing writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TrckData")>
    Public Property TrckData() As TrackData1()
        Get
            Return Me.trckDataField
        End Get
        Set(ByVal value As TrackData1())
            Me.trckDataField = Value
        End Set
    End Property

    Public Property CardSctyCd() As CardSecurityInformation1
        Get
            Return Me.cardSctyCdField
        End Get
        Set(ByVal value As CardSecurityInformation1)
            Me.cardSctyCdField = Value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a track number with its value, both as text and each omitted when Nothing.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class TrackData1

    Private trckNbField As String

    Private trckValField As String

    Public Property TrckNb() As String
        Get
            Return Me.trckNbField
        End Get
        Set(ByVal value As String)
            Me.trckNbField = Value
        End Set
    End Property

    Public Property TrckVal() As String
        Get
            Return Me.trckValField
        End Get
        Set(ByVal value As String)
            Me.trckValField = Value
        End Set
    End Property
End Class

''' <summary>
''' CSCMgmt is an enum without a Specified flag, so it is always written when this object is
''' attached. CSCVal is omitted when Nothing.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class CardSecurityInformation1

    Private cSCMgmtField As CSCManagement1Code

    Private cSCValField As String

    Public Property CSCMgmt() As CSCManagement1Code
        Get
            Return Me.cSCMgmtField
        End Get
        Set(ByVal value As CSCManagement1Code)
            Me.cSCMgmtField = Value
        End Set
    End Property

    Public Property CSCVal() As String
        Get
            Return Me.cSCValField
        End Get
        Set(ByVal value As String)
            Me.cSCValField = Value
        End Set
    End Property
End Class

''' <summary>
''' The same three members as GenericIdentification30, but declared so that SchmeNm is written
''' before Issr.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class GenericIdentification1

    Private idField As String

    Private schmeNmField As String

    Private issrField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = Value
        End Set
    End Property

    Public Property SchmeNm() As String
        Get
            Return Me.schmeNmField
        End Get
        Set(ByVal value As String)
            Me.schmeNmField = Value
        End Set
    End Property

    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set(ByVal value As String)
            Me.issrField = Value
        End Set
    End Property
End Class

''' <summary>
''' Identifies a point of interaction and lists its capabilities and components. Every member is a
''' reference type, so each is optional by being Nothing.
''' </summary>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>
Public Class PointOfInteraction1

    Private idField As GenericIdentification32

    Private sysNmField As String

    Private grpIdField As String

    Private cpbltiesField As PointOfInteractionCapabilities1

    Private cmpntField() As PointOfInteractionComponent1

    Public Property Id() As GenericIdentification32
        Get
            Return Me.idField
        End Get
        Set(ByVal value As GenericIdentification32)
            Me.idField = Value
        End Set
    End Property

    Public Property SysNm() As String
        Get
            Return Me.sysNmField
        End Get
        Set(ByVal value As String)
            Me.sysNmField = Value
        End Set
    End Property

    Public Property GrpId() As String
        Get
            Return Me.grpIdField
        End Get
        Set(ByVal value As String)
            Me.grpIdField = Value
        End Set
    End Property

    Public Property Cpblties() As PointOfInteractionCapabilities1
        Get
            Return Me.cpbltiesField
        End Get
        Set(ByVal value As PointOfInteractionCapabilities1)
            Me.cpbltiesField = Value
        End Set
    End Property

    ''' <summary>
    ''' Each PointOfInteractionComponent1 in the array is written as a separate Cmpnt element with
    ''' no wrapper. Reading rebuilds the array in document order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Cmpnt")>
    Public Property Cmpnt() As PointOfInteractionComponent1()
        Get
            Return Me.cmpntField
        End Get
        Set(ByVal value As PointOfInteractionComponent1())
            Me.cmpntField = Value
        End Set
    End Property
End Class


End Namespace
