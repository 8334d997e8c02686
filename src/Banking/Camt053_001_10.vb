Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

' ISO 20022 camt.053.001.10 (BankToCustomerStatementV10): the schema types that the other
' files of this folder refer to and that the xsd.exe 4.8 output spread over them lacks, in the
' same generated form. Like the rest of the folder every type is mapped to the XML namespace "";
' a statement file in urn:iso:std:iso:20022:tech:xsd:camt.053.001.10 has to be read with its
' namespace dropped (or the serializer given that namespace for all types) before it binds.

Namespace BankingSchemas

' ---- Statement

''' <summary>
''' One Stmt of BkToCstmrStmt: the account, its balances (Bal, at least one in a valid
''' statement) and its entries (Ntry). Optional numbers and dates are written only when their
''' Specified flag is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class AccountStatement11

    ''' <summary>
    ''' Holds the statement's Id text. As with every reference-typed field in these classes, Nothing
    ''' makes the serializer leave the element out entirely, while an empty string still writes an
    ''' empty Id element. That lets a reader tell a missing Id from a blank one.
    ''' </summary>
    Private idField As String

    ''' <summary>
    ''' Nothing leaves out the whole StmtPgntn element. When an object is assigned, its PgNb and
    ''' LastPgInd are written inside StmtPgntn.
    ''' </summary>
    Private stmtPgntnField As Pagination1

    ''' <summary>
    ''' A Decimal cannot be Nothing, so an absent ElctrncSeqNb and a real sequence number of 0 both
    ''' leave 0 here. Only elctrncSeqNbFieldSpecified tells the two cases apart.
    ''' </summary>
    Private elctrncSeqNbField As Decimal

    ''' <summary>
    ''' When reading, the serializer sets this to True as soon as it finds an ElctrncSeqNb element.
    ''' Code that builds a statement has to set it itself; otherwise the number never reaches the
    ''' output, whatever its value.
    ''' </summary>
    Private elctrncSeqNbFieldSpecified As Boolean

    ''' <summary>
    ''' Nothing leaves RptgSeq out. Otherwise the two parallel arrays of the choice object decide
    ''' which sequence elements appear inside it, and in what order.
    ''' </summary>
    Private rptgSeqField As SequenceRange1Choice

    ''' <summary>
    ''' Follows the same pairing as the electronic sequence number. The stored value only means
    ''' something while lglSeqNbFieldSpecified is True; a statement without LglSeqNb reads back as 0
    ''' with the flag False.
    ''' </summary>
    Private lglSeqNbField As Decimal

    ''' <summary>
    ''' Example: LglSeqNb = 5 with this flag False produces no LglSeqNb element at all on output.
    ''' </summary>
    Private lglSeqNbFieldSpecified As Boolean

    ''' <summary>
    ''' Starts as DateTime.MinValue, but that default only reaches the output if
    ''' creDtTmFieldSpecified is set. CreDtTm has no DataType override, so it is written as a full
    ''' date and time, and the value's Kind decides whether a zone offset is appended.
    ''' </summary>
    Private creDtTmField As Date

    ''' <summary>
    ''' Set to True by the serializer only when a CreDtTm element was actually read.
    ''' </summary>
    Private creDtTmFieldSpecified As Boolean

    ''' <summary>
    ''' Nothing omits FrToDt. Because this is a reference type, it needs no Specified partner,
    ''' unlike the Decimal, Date and enum fields around it.
    ''' </summary>
    Private frToDtField As DateTimePeriod1

    ''' <summary>
    ''' An enum field starts at its first member, CODU. Without the paired flag, every new statement
    ''' would therefore carry that code even though nobody chose it.
    ''' </summary>
    Private cpyDplctIndField As CopyDuplicate1Code

    ''' <summary>
    ''' Must be True for CpyDplctInd to be written. On read, the serializer sets it only when the
    ''' element is present.
    ''' </summary>
    Private cpyDplctIndFieldSpecified As Boolean

    ''' <summary>
    ''' Nothing leaves RptgSrc out. When an object is present, its Item and ItemElementName together
    ''' decide whether Cd or Prtry appears inside it.
    ''' </summary>
    Private rptgSrcField As ReportingSource1Choice

    ''' <summary>
    ''' The statement's own account uses CashAccount41, the variant that also carries Ownr and Svcr.
    ''' rltdAcctField uses CashAccount40, which stops before those two.
    ''' </summary>
    Private acctField As CashAccount41

    ''' <summary>
    ''' Nothing omits RltdAcct. Its contents are limited to the five members CashAccount40 declares.
    ''' </summary>
    Private rltdAcctField As CashAccount40

    ''' <summary>
    ''' Each array element is written as its own Intrst element directly under the statement, with
    ''' no wrapping list element, because the property carries XmlElementAttribute.
    ''' </summary>
    Private intrstField() As AccountInterest4

    ''' <summary>
    ''' Bal elements are read into this array in document order, so index 0 holds the first Bal of
    ''' the statement in the file. Code that wants a particular balance type has to scan the array
    ''' and inspect each element's type.
    ''' </summary>
    Private balField() As CashBalance8

    ''' <summary>
    ''' Nothing leaves TxsSummry out of the output.
    ''' </summary>
    Private txsSummryField As TotalTransactions6

    ''' <summary>
    ''' Holds the statement's Ntry elements in file order. Left Nothing, the property writes no
    ''' entry elements.
    ''' </summary>
    Private ntryField() As ReportEntry12

    ''' <summary>
    ''' Free text, written last among the statement's elements because it is the last property
    ''' declared.
    ''' </summary>
    Private addtlStmtInfField As String

    ''' <summary>
    ''' The serializer writes this class's elements in the order its properties are declared. Moving
    ''' a property therefore changes the element order of every statement written, and a consumer
    ''' that checks that order will notice.
    ''' </summary>
    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    Public Property StmtPgntn() As Pagination1
        Get
            Return Me.stmtPgntnField
        End Get
        Set(ByVal value As Pagination1)
            Me.stmtPgntnField = value
        End Set
    End Property

    ''' <summary>
    ''' Written with invariant formatting, so the decimal separator is always a period whatever the
    ''' current culture. A value carrying a scale, such as 7.0, keeps its trailing zero in the text.
    ''' </summary>
    Public Property ElctrncSeqNb() As Decimal
        Get
            Return Me.elctrncSeqNbField
        End Get
        Set(ByVal value As Decimal)
            Me.elctrncSeqNbField = value
        End Set
    End Property

    ''' <summary>
    ''' The serializer pairs this flag with ElctrncSeqNb only through the Specified suffix on the
    ''' same name. XmlIgnore keeps the flag itself out of the XML. Renaming either property breaks
    ''' the pairing, and then the number is always written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ElctrncSeqNbSpecified() As Boolean
        Get
            Return Me.elctrncSeqNbFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.elctrncSeqNbFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a SequenceRange1Choice here writes RptgSeq. Its Items and ItemsElementName arrays
    ''' must be filled in step for writing to succeed.
    ''' </summary>
    Public Property RptgSeq() As SequenceRange1Choice
        Get
            Return Me.rptgSeqField
        End Get
        Set(ByVal value As SequenceRange1Choice)
            Me.rptgSeqField = value
        End Set
    End Property

    Public Property LglSeqNb() As Decimal
        Get
            Return Me.lglSeqNbField
        End Get
        Set(ByVal value As Decimal)
            Me.lglSeqNbField = value
        End Set
    End Property

    ''' <summary>
    ''' Works like ElctrncSeqNbSpecified. Leaving it False drops LglSeqNb even when the stored value
    ''' is not zero.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property LglSeqNbSpecified() As Boolean
        Get
            Return Me.lglSeqNbFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.lglSeqNbFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Carries both a date and a time. Contrast DateAndPlaceOfBirth1.BirthDt, whose DataType limits
    ''' it to a date.
    ''' </summary>
    Public Property CreDtTm() As Date
        Get
            Return Me.creDtTmField
        End Get
        Set(ByVal value As Date)
            Me.creDtTmField = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning CreDtTm alone is not enough to write it; this flag must also be True. Forgetting
    ''' it silently drops the creation time.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CreDtTmSpecified() As Boolean
        Get
            Return Me.creDtTmFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.creDtTmFieldSpecified = value
        End Set
    End Property

    Public Property FrToDt() As DateTimePeriod1
        Get
            Return Me.frToDtField
        End Get
        Set(ByVal value As DateTimePeriod1)
            Me.frToDtField = value
        End Set
    End Property

    ''' <summary>
    ''' Only the member name is written, for example DUPL. A code in the input that has no matching
    ''' member makes deserialization throw rather than fall back to a default.
    ''' </summary>
    Public Property CpyDplctInd() As CopyDuplicate1Code
        Get
            Return Me.cpyDplctIndField
        End Get
        Set(ByVal value As CopyDuplicate1Code)
            Me.cpyDplctIndField = value
        End Set
    End Property

    ''' <summary>
    ''' True only when CpyDplctInd is meant to appear. A statement read without that element leaves
    ''' it False and CpyDplctInd at CODU.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CpyDplctIndSpecified() As Boolean
        Get
            Return Me.cpyDplctIndFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.cpyDplctIndFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing omits RptgSrc from the output.
    ''' </summary>
    Public Property RptgSrc() As ReportingSource1Choice
        Get
            Return Me.rptgSrcField
        End Get
        Set(ByVal value As ReportingSource1Choice)
            Me.rptgSrcField = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the reference it is given. Two statements assigned the same CashAccount41
    ''' instance therefore see each other's later changes to it.
    ''' </summary>
    Public Property Acct() As CashAccount41
        Get
            Return Me.acctField
        End Get
        Set(ByVal value As CashAccount41)
            Me.acctField = value
        End Set
    End Property

    Public Property RltdAcct() As CashAccount40
        Get
            Return Me.rltdAcctField
        End Get
        Set(ByVal value As CashAccount40)
            Me.rltdAcctField = value
        End Set
    End Property

    ''' <summary>
    ''' An empty array and Nothing both produce no Intrst element on output.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Intrst")>  _
    Public Property Intrst() As AccountInterest4()
        Get
            Return Me.intrstField
        End Get
        Set(ByVal value As AccountInterest4())
            Me.intrstField = value
        End Set
    End Property

    ''' <summary>
    ''' The element name Bal comes from the attribute, not from the property name. Renaming the
    ''' property leaves the XML unchanged, but changing the attribute text changes it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Bal")>  _
    Public Property Bal() As CashBalance8()
        Get
            Return Me.balField
        End Get
        Set(ByVal value As CashBalance8())
            Me.balField = value
        End Set
    End Property

    ''' <summary>
    ''' TxsSummry sits between the balances and the entries in the written order, following the
    ''' property declarations.
    ''' </summary>
    Public Property TxsSummry() As TotalTransactions6
        Get
            Return Me.txsSummryField
        End Get
        Set(ByVal value As TotalTransactions6)
            Me.txsSummryField = value
        End Set
    End Property

    ''' <summary>
    ''' As with Bal, the attribute fixes the element name Ntry. Every ReportEntry12 in the array
    ''' becomes one Ntry element, in array order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Ntry")>  _
    Public Property Ntry() As ReportEntry12()
        Get
            Return Me.ntryField
        End Get
        Set(ByVal value As ReportEntry12())
            Me.ntryField = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing omits AddtlStmtInf. An empty string writes an empty element.
    ''' </summary>
    Public Property AddtlStmtInf() As String
        Get
            Return Me.addtlStmtInfField
        End Get
        Set(ByVal value As String)
            Me.addtlStmtInfField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class Pagination1

    ''' <summary>
    ''' Kept as text rather than a number, so whatever characters the page number contains survive a
    ''' read and write unchanged.
    ''' </summary>
    Private pgNbField As String

    ''' <summary>
    ''' Has no Specified partner, so LastPgInd is always written. A Pagination1 created without
    ''' setting it states false.
    ''' </summary>
    Private lastPgIndField As Boolean

    Public Property PgNb() As String
        Get
            Return Me.pgNbField
        End Get
        Set(ByVal value As String)
            Me.pgNbField = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts true, false, 1 or 0 on read, as the XML boolean type allows. Writing always produces
    ''' true or false.
    ''' </summary>
    Public Property LastPgInd() As Boolean
        Get
            Return Me.lastPgIndField
        End Get
        Set(ByVal value As Boolean)
            Me.lastPgIndField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class OriginalBusinessQuery1

    ''' <summary>
    ''' Message identification of the query, kept as text. Nothing omits MsgId.
    ''' </summary>
    Private msgIdField As String

    ''' <summary>
    ''' Message name identification as text. Nothing omits MsgNmId.
    ''' </summary>
    Private msgNmIdField As String

    ''' <summary>
    ''' Uses the same Date-plus-flag pattern as AccountStatement11.CreDtTm.
    ''' </summary>
    Private creDtTmField As Date

    ''' <summary>
    ''' True once a CreDtTm element has been read. It has to be set by hand before writing one.
    ''' </summary>
    Private creDtTmFieldSpecified As Boolean

    ''' <summary>
    ''' Elements are written in declaration order: MsgId, MsgNmId, then CreDtTm when its flag
    ''' allows.
    ''' </summary>
    Public Property MsgId() As String
        Get
            Return Me.msgIdField
        End Get
        Set(ByVal value As String)
            Me.msgIdField = value
        End Set
    End Property

    Public Property MsgNmId() As String
        Get
            Return Me.msgNmIdField
        End Get
        Set(ByVal value As String)
            Me.msgNmIdField = value
        End Set
    End Property

    Public Property CreDtTm() As Date
        Get
            Return Me.creDtTmField
        End Get
        Set(ByVal value As Date)
            Me.creDtTmField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CreDtTmSpecified() As Boolean
        Get
            Return Me.creDtTmFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.creDtTmFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' FrSeq, ToSeq, FrToSeq, EQSeq or NEQSeq; the last three may repeat. ItemsElementName holds
''' the element name of each entry of Items at the same index.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class SequenceRange1Choice

    ''' <summary>
    ''' Each entry is a String for FrSeq, ToSeq, EQSeq or NEQSeq, or a SequenceRange1 for FrToSeq.
    ''' The entry at index i is written under the name held at index i of itemsElementNameField.
    ''' </summary>
    Private itemsField() As Object

    ''' <summary>
    ''' Must be as long as itemsField when writing. When reading, the serializer fills both arrays
    ''' in step.
    ''' </summary>
    Private itemsElementNameField() As ItemsChoiceType

    ''' <summary>
    ''' Four of the five names share GetType(String), so an entry's type cannot pick its name;
    ''' XmlChoiceIdentifierAttribute makes the serializer consult ItemsElementName instead. Example:
    ''' Items {"3", "9"} with ItemsElementName {FrSeq, ToSeq} writes FrSeq 3 and then ToSeq 9.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("EQSeq", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("FrSeq", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("FrToSeq", GetType(SequenceRange1)),  _
     System.Xml.Serialization.XmlElementAttribute("NEQSeq", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("ToSeq", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemsElementName")>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As Object())
            Me.itemsField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps this selector array out of the XML even though an element attribute is also
    ''' present. A FrToSeq entry here requires a SequenceRange1 at the same index of Items; a String
    ''' there makes writing fail.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ItemsElementName"),  _
     System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemsElementName() As ItemsChoiceType()
        Get
            Return Me.itemsElementNameField
        End Get
        Set(ByVal value As ItemsChoiceType())
            Me.itemsElementNameField = value
        End Set
    End Property
End Class

' ---- Accounts

''' <summary>
''' The reported account (Stmt/Acct), with its owner and servicer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class CashAccount41

    ''' <summary>
    ''' Nothing omits the account's Id element.
    ''' </summary>
    Private idField As AccountIdentification4Choice

    ''' <summary>
    ''' Nothing omits Tp. When set, the choice object writes either Cd or Prtry inside it.
    ''' </summary>
    Private tpField As CashAccountType2Choice

    ''' <summary>
    ''' Currency code, stored as plain text and written as given.
    ''' </summary>
    Private ccyField As String

    ''' <summary>
    ''' Account name as text. Nothing omits Nm.
    ''' </summary>
    Private nmField As String

    ''' <summary>
    ''' Nothing omits Prxy.
    ''' </summary>
    Private prxyField As ProxyAccountIdentification1

    ''' <summary>
    ''' Nothing omits Ownr. Only this account variant can carry an owner.
    ''' </summary>
    Private ownrField As PartyIdentification135

    ''' <summary>
    ''' Nothing omits Svcr. Only this account variant can carry a servicer.
    ''' </summary>
    Private svcrField As BranchAndFinancialInstitutionIdentification6

    ''' <summary>
    ''' The declaration order Id, Tp, Ccy, Nm, Prxy, Ownr, Svcr is the order in which the elements
    ''' are written.
    ''' </summary>
    Public Property Id() As AccountIdentification4Choice
        Get
            Return Me.idField
        End Get
        Set(ByVal value As AccountIdentification4Choice)
            Me.idField = value
        End Set
    End Property

    Public Property Tp() As CashAccountType2Choice
        Get
            Return Me.tpField
        End Get
        Set(ByVal value As CashAccountType2Choice)
            Me.tpField = value
        End Set
    End Property

    Public Property Ccy() As String
        Get
            Return Me.ccyField
        End Get
        Set(ByVal value As String)
            Me.ccyField = value
        End Set
    End Property

    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set(ByVal value As String)
            Me.nmField = value
        End Set
    End Property

    Public Property Prxy() As ProxyAccountIdentification1
        Get
            Return Me.prxyField
        End Get
        Set(ByVal value As ProxyAccountIdentification1)
            Me.prxyField = value
        End Set
    End Property

    ''' <summary>
    ''' Ownr and Svcr exist only here; CashAccount40 stops after Prxy. Code that converts between
    ''' the two types has to decide what happens to these two values.
    ''' </summary>
    Public Property Ownr() As PartyIdentification135
        Get
            Return Me.ownrField
        End Get
        Set(ByVal value As PartyIdentification135)
            Me.ownrField = value
        End Set
    End Property

    Public Property Svcr() As BranchAndFinancialInstitutionIdentification6
        Get
            Return Me.svcrField
        End Get
        Set(ByVal value As BranchAndFinancialInstitutionIdentification6)
            Me.svcrField = value
        End Set
    End Property
End Class

''' <summary>
''' An account without owner or servicer: related account, debtor and creditor accounts,
''' pre-paid card accounts.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class CashAccount40

    ''' <summary>
    ''' The five fields match the first five of CashAccount41 in name, type and order, so values can
    ''' be copied across member by member.
    ''' </summary>
    Private idField As AccountIdentification4Choice

    Private tpField As CashAccountType2Choice

    Private ccyField As String

    Private nmField As String

    Private prxyField As ProxyAccountIdentification1

    ''' <summary>
    ''' Written in the order Id, Tp, Ccy, Nm, Prxy, the same order as the matching part of
    ''' CashAccount41.
    ''' </summary>
    Public Property Id() As AccountIdentification4Choice
        Get
            Return Me.idField
        End Get
        Set(ByVal value As AccountIdentification4Choice)
            Me.idField = value
        End Set
    End Property

    Public Property Tp() As CashAccountType2Choice
        Get
            Return Me.tpField
        End Get
        Set(ByVal value As CashAccountType2Choice)
            Me.tpField = value
        End Set
    End Property

    Public Property Ccy() As String
        Get
            Return Me.ccyField
        End Get
        Set(ByVal value As String)
            Me.ccyField = value
        End Set
    End Property

    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set(ByVal value As String)
            Me.nmField = value
        End Set
    End Property

    Public Property Prxy() As ProxyAccountIdentification1
        Get
            Return Me.prxyField
        End Get
        Set(ByVal value As ProxyAccountIdentification1)
            Me.prxyField = value
        End Set
    End Property
End Class

' ---- Amounts

''' <summary>
''' An amount as element text with its currency in the Ccy attribute, e.g.
''' Amt Ccy="EUR" holding 100.00.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ActiveOrHistoricCurrencyAndAmount

    ''' <summary>
    ''' Currency code, written as an attribute of the amount element rather than as a child element.
    ''' Nothing leaves the attribute out.
    ''' </summary>
    Private ccyField As String

    ''' <summary>
    ''' The Decimal keeps the scale of what was read or assigned. 100.00D writes 100.00, and 100D
    ''' writes 100.
    ''' </summary>
    Private valueField As Decimal

    ''' <summary>
    ''' XmlAttributeAttribute takes the attribute name from the property, so the attribute is called
    ''' Ccy. Renaming the property renames the attribute in every amount.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Ccy() As String
        Get
            Return Me.ccyField
        End Get
        Set(ByVal value As String)
            Me.ccyField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlTextAttribute makes the number the element's character content. The element name itself
    ''' comes from the property that holds this object, such as Pric in ProprietaryPrice2 or Amt in
    ''' TaxRecordDetails3.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Same shape as ActiveOrHistoricCurrencyAndAmount, for active currencies only.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ActiveCurrencyAndAmount

    ''' <summary>
    ''' Currency code, written as the Ccy attribute. Nothing omits it.
    ''' </summary>
    Private ccyField As String

    ''' <summary>
    ''' Keeps the scale it was given, exactly as in ActiveOrHistoricCurrencyAndAmount.
    ''' </summary>
    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Ccy() As String
        Get
            Return Me.ccyField
        End Get
        Set(ByVal value As String)
            Me.ccyField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as the element's text with a period as the decimal separator, whatever the current
    ''' culture.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Same shape as ActiveOrHistoricCurrencyAndAmount, with up to 13 decimals (prices).
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ActiveOrHistoricCurrencyAnd13DecimalAmount

    ''' <summary>
    ''' Currency code, written as the Ccy attribute of the price element.
    ''' </summary>
    Private ccyField As String

    ''' <summary>
    ''' Reading keeps the scale of the text. A value read with thirteen decimals is written back
    ''' with thirteen, trailing zeros included.
    ''' </summary>
    Private valueField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Ccy() As String
        Get
            Return Me.ccyField
        End Get
        Set(ByVal value As String)
            Me.ccyField = value
        End Set
    End Property

    ''' <summary>
    ''' Same text mapping as the other amount types: the number is the element content, and the
    ''' currency sits in the attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ProprietaryPrice2

    ''' <summary>
    ''' Price type as free text. Nothing omits Tp.
    ''' </summary>
    Private tpField As String

    ''' <summary>
    ''' Reuses ActiveOrHistoricCurrencyAndAmount, so the price appears as a Pric element with a Ccy
    ''' attribute and the number as its text.
    ''' </summary>
    Private pricField As ActiveOrHistoricCurrencyAndAmount

    Public Property Tp() As String
        Get
            Return Me.tpField
        End Get
        Set(ByVal value As String)
            Me.tpField = value
        End Set
    End Property

    Public Property Pric() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.pricField
        End Get
        Set(ByVal value As ActiveOrHistoricCurrencyAndAmount)
            Me.pricField = value
        End Set
    End Property
End Class

' ---- Parties

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class Contact4

    ''' <summary>
    ''' Defaults to DOCT, the first member of NamePrefix2Code. nmPrfxFieldSpecified must therefore
    ''' stay False unless a prefix was really given.
    ''' </summary>
    Private nmPrfxField As NamePrefix2Code

    ''' <summary>
    ''' Set to True by the serializer only when an NmPrfx element was read.
    ''' </summary>
    Private nmPrfxFieldSpecified As Boolean

    ''' <summary>
    ''' Contact name as text. This and the following String fields are each omitted when Nothing.
    ''' </summary>
    Private nmField As String

    Private phneNbField As String

    Private mobNbField As String

    Private faxNbField As String

    Private emailAdrField As String

    ''' <summary>
    ''' Purpose of the e-mail address as text, independent of emailAdrField.
    ''' </summary>
    Private emailPurpField As String

    Private jobTitlField As String

    Private rspnsbltyField As String

    Private deptField As String

    ''' <summary>
    ''' Each OtherContact1 becomes its own Othr element. Nothing writes none.
    ''' </summary>
    Private othrField() As OtherContact1

    ''' <summary>
    ''' Defaults to LETT, the first member of PreferredContactMethod1Code. Only
    ''' prefrdMtdFieldSpecified decides whether it is written.
    ''' </summary>
    Private prefrdMtdField As PreferredContactMethod1Code

    ''' <summary>
    ''' False after reading a contact without PrefrdMtd. PrefrdMtd then still holds LETT, which must
    ''' not be taken as the contact's choice.
    ''' </summary>
    Private prefrdMtdFieldSpecified As Boolean

    ''' <summary>
    ''' Property order fixes the element order: NmPrfx is written first and PrefrdMtd last.
    ''' </summary>
    Public Property NmPrfx() As NamePrefix2Code
        Get
            Return Me.nmPrfxField
        End Get
        Set(ByVal value As NamePrefix2Code)
            Me.nmPrfxField = value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with NmPrfx by name. XmlIgnore keeps the flag out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NmPrfxSpecified() As Boolean
        Get
            Return Me.nmPrfxFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nmPrfxFieldSpecified = value
        End Set
    End Property

    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set(ByVal value As String)
            Me.nmField = value
        End Set
    End Property

    Public Property PhneNb() As String
        Get
            Return Me.phneNbField
        End Get
        Set(ByVal value As String)
            Me.phneNbField = value
        End Set
    End Property

    Public Property MobNb() As String
        Get
            Return Me.mobNbField
        End Get
        Set(ByVal value As String)
            Me.mobNbField = value
        End Set
    End Property

    Public Property FaxNb() As String
        Get
            Return Me.faxNbField
        End Get
        Set(ByVal value As String)
            Me.faxNbField = value
        End Set
    End Property

    Public Property EmailAdr() As String
        Get
            Return Me.emailAdrField
        End Get
        Set(ByVal value As String)
            Me.emailAdrField = value
        End Set
    End Property

    Public Property EmailPurp() As String
        Get
            Return Me.emailPurpField
        End Get
        Set(ByVal value As String)
            Me.emailPurpField = value
        End Set
    End Property

    Public Property JobTitl() As String
        Get
            Return Me.jobTitlField
        End Get
        Set(ByVal value As String)
            Me.jobTitlField = value
        End Set
    End Property

    Public Property Rspnsblty() As String
        Get
            Return Me.rspnsbltyField
        End Get
        Set(ByVal value As String)
            Me.rspnsbltyField = value
        End Set
    End Property

    Public Property Dept() As String
        Get
            Return Me.deptField
        End Get
        Set(ByVal value As String)
            Me.deptField = value
        End Set
    End Property

    ''' <summary>
    ''' The attribute names each array element Othr, with no wrapper element around the list.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Othr")>  _
    Public Property Othr() As OtherContact1()
        Get
            Return Me.othrField
        End Get
        Set(ByVal value As OtherContact1())
            Me.othrField = value
        End Set
    End Property

    Public Property PrefrdMtd() As PreferredContactMethod1Code
        Get
            Return Me.prefrdMtdField
        End Get
        Set(ByVal value As PreferredContactMethod1Code)
            Me.prefrdMtdField = value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with PrefrdMtd by name. Without it set, PrefrdMtd is not written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PrefrdMtdSpecified() As Boolean
        Get
            Return Me.prefrdMtdFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.prefrdMtdFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class OtherContact1

    ''' <summary>
    ''' Channel type as free text, for example the name of a messaging service.
    ''' </summary>
    Private chanlTpField As String

    ''' <summary>
    ''' The identifier on that channel, as text.
    ''' </summary>
    Private idField As String

    Public Property ChanlTp() As String
        Get
            Return Me.chanlTpField
        End Get
        Set(ByVal value As String)
            Me.chanlTpField = value
        End Set
    End Property

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property
End Class

''' <summary>
''' Either OrgId (OrganisationIdentification29) or PrvtId (PersonIdentification13); the type of
''' Item decides the element name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class Party38Choice

    ''' <summary>
    ''' Holds either an OrganisationIdentification29 or a PersonIdentification13. Any other type,
    ''' including a String, makes writing fail.
    ''' </summary>
    Private itemField As Object

    ''' <summary>
    ''' Unlike the Cd/Prtry choices, the two alternatives have different types, so the runtime type
    ''' picks the element: an OrganisationIdentification29 is written as OrgId. After reading,
    ''' callers test TypeOf Item to find out which one arrived.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("OrgId", GetType(OrganisationIdentification29)),  _
     System.Xml.Serialization.XmlElementAttribute("PrvtId", GetType(PersonIdentification13))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As Object)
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
Partial Public Class OrganisationIdentification29

    ''' <summary>
    ''' Business identifier code as text. Nothing omits AnyBIC.
    ''' </summary>
    Private anyBICField As String

    ''' <summary>
    ''' Legal entity identifier as text. Nothing omits LEI.
    ''' </summary>
    Private lEIField As String

    ''' <summary>
    ''' Zero or more Othr elements, each a GenericOrganisationIdentification1, written in array
    ''' order.
    ''' </summary>
    Private othrField() As GenericOrganisationIdentification1

    Public Property AnyBIC() As String
        Get
            Return Me.anyBICField
        End Get
        Set(ByVal value As String)
            Me.anyBICField = value
        End Set
    End Property

    Public Property LEI() As String
        Get
            Return Me.lEIField
        End Get
        Set(ByVal value As String)
            Me.lEIField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Othr")>  _
    Public Property Othr() As GenericOrganisationIdentification1()
        Get
            Return Me.othrField
        End Get
        Set(ByVal value As GenericOrganisationIdentification1())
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
Partial Public Class GenericOrganisationIdentification1

    ''' <summary>
    ''' The identifier itself. SchmeNm and Issr only qualify it.
    ''' </summary>
    Private idField As String

    ''' <summary>
    ''' Nothing omits SchmeNm. When set, its selector decides between a scheme code and a
    ''' proprietary scheme name.
    ''' </summary>
    Private schmeNmField As OrganisationIdentificationSchemeName1Choice

    ''' <summary>
    ''' Issuer of the identifier, as text.
    ''' </summary>
    Private issrField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    Public Property SchmeNm() As OrganisationIdentificationSchemeName1Choice
        Get
            Return Me.schmeNmField
        End Get
        Set(ByVal value As OrganisationIdentificationSchemeName1Choice)
            Me.schmeNmField = value
        End Set
    End Property

    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set(ByVal value As String)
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
Partial Public Class PersonIdentification13

    ''' <summary>
    ''' Nothing omits DtAndPlcOfBirth.
    ''' </summary>
    Private dtAndPlcOfBirthField As DateAndPlaceOfBirth1

    ''' <summary>
    ''' Each GenericPersonIdentification1 is written as its own Othr element.
    ''' </summary>
    Private othrField() As GenericPersonIdentification1

    Public Property DtAndPlcOfBirth() As DateAndPlaceOfBirth1
        Get
            Return Me.dtAndPlcOfBirthField
        End Get
        Set(ByVal value As DateAndPlaceOfBirth1)
            Me.dtAndPlcOfBirthField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Othr")>  _
    Public Property Othr() As GenericPersonIdentification1()
        Get
            Return Me.othrField
        End Get
        Set(ByVal value As GenericPersonIdentification1())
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
Partial Public Class DateAndPlaceOfBirth1

    ''' <summary>
    ''' Has no Specified flag, so BirthDt is always written. A new object writes the day of
    ''' DateTime.MinValue.
    ''' </summary>
    Private birthDtField As Date

    ''' <summary>
    ''' Province of birth as text. Nothing omits it.
    ''' </summary>
    Private prvcOfBirthField As String

    Private cityOfBirthField As String

    ''' <summary>
    ''' Country of birth, kept as text and written as given.
    ''' </summary>
    Private ctryOfBirthField As String

    ''' <summary>
    ''' DataType date limits the XML to year, month and day. Any time of day assigned here is
    ''' dropped on writing, and a value that is read has midnight as its time.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BirthDt() As Date
        Get
            Return Me.birthDtField
        End Get
        Set(ByVal value As Date)
            Me.birthDtField = value
        End Set
    End Property

    Public Property PrvcOfBirth() As String
        Get
            Return Me.prvcOfBirthField
        End Get
        Set(ByVal value As String)
            Me.prvcOfBirthField = value
        End Set
    End Property

    Public Property CityOfBirth() As String
        Get
            Return Me.cityOfBirthField
        End Get
        Set(ByVal value As String)
            Me.cityOfBirthField = value
        End Set
    End Property

    Public Property CtryOfBirth() As String
        Get
            Return Me.ctryOfBirthField
        End Get
        Set(ByVal value As String)
            Me.ctryOfBirthField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class GenericPersonIdentification1

    ''' <summary>
    ''' The person identifier itself. SchmeNm and Issr qualify it.
    ''' </summary>
    Private idField As String

    ''' <summary>
    ''' Nothing omits SchmeNm. When set, its selector must say whether Item is a code or a
    ''' proprietary name.
    ''' </summary>
    Private schmeNmField As PersonIdentificationSchemeName1Choice

    ''' <summary>
    ''' Issuer of the person identifier, as text.
    ''' </summary>
    Private issrField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    Public Property SchmeNm() As PersonIdentificationSchemeName1Choice
        Get
            Return Me.schmeNmField
        End Get
        Set(ByVal value As PersonIdentificationSchemeName1Choice)
            Me.schmeNmField = value
        End Set
    End Property

    Public Property Issr() As String
        Get
            Return Me.issrField
        End Get
        Set(ByVal value As String)
            Me.issrField = value
        End Set
    End Property
End Class

' ---- Tax

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class TaxParty1

    ''' <summary>
    ''' TaxParty1 and TaxParty2 declare TaxId, RegnId and TaxTp with the same types and order. Only
    ''' TaxParty2 adds Authstn.
    ''' </summary>
    Private taxIdField As String

    Private regnIdField As String

    ''' <summary>
    ''' Tax type as free text.
    ''' </summary>
    Private taxTpField As String

    Public Property TaxId() As String
        Get
            Return Me.taxIdField
        End Get
        Set(ByVal value As String)
            Me.taxIdField = value
        End Set
    End Property

    Public Property RegnId() As String
        Get
            Return Me.regnIdField
        End Get
        Set(ByVal value As String)
            Me.regnIdField = value
        End Set
    End Property

    Public Property TaxTp() As String
        Get
            Return Me.taxTpField
        End Get
        Set(ByVal value As String)
            Me.taxTpField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class TaxParty2

    ''' <summary>
    ''' Same leading fields as TaxParty1, so values copy across member by member.
    ''' </summary>
    Private taxIdField As String

    Private regnIdField As String

    Private taxTpField As String

    ''' <summary>
    ''' Nothing omits Authstn. When set, its Titl and Nm are written inside it.
    ''' </summary>
    Private authstnField As TaxAuthorisation1

    Public Property TaxId() As String
        Get
            Return Me.taxIdField
        End Get
        Set(ByVal value As String)
            Me.taxIdField = value
        End Set
    End Property

    Public Property RegnId() As String
        Get
            Return Me.regnIdField
        End Get
        Set(ByVal value As String)
            Me.regnIdField = value
        End Set
    End Property

    Public Property TaxTp() As String
        Get
            Return Me.taxTpField
        End Get
        Set(ByVal value As String)
            Me.taxTpField = value
        End Set
    End Property

    Public Property Authstn() As TaxAuthorisation1
        Get
            Return Me.authstnField
        End Get
        Set(ByVal value As TaxAuthorisation1)
            Me.authstnField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class TaxAuthorisation1

    ''' <summary>
    ''' Title of the authorising person, as text.
    ''' </summary>
    Private titlField As String

    ''' <summary>
    ''' Name of the authorising person, as text.
    ''' </summary>
    Private nmField As String

    Public Property Titl() As String
        Get
            Return Me.titlField
        End Get
        Set(ByVal value As String)
            Me.titlField = value
        End Set
    End Property

    Public Property Nm() As String
        Get
            Return Me.nmField
        End Get
        Set(ByVal value As String)
            Me.nmField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class TaxRecord3

    ''' <summary>
    ''' Every field except prdField and taxAmtField is plain text, read and written exactly as
    ''' given.
    ''' </summary>
    Private tpField As String

    Private ctgyField As String

    Private ctgyDtlsField As String

    Private dbtrStsField As String

    Private certIdField As String

    Private frmsCdField As String

    ''' <summary>
    ''' Nothing omits Prd.
    ''' </summary>
    Private prdField As TaxPeriod3

    ''' <summary>
    ''' Nothing omits TaxAmt.
    ''' </summary>
    Private taxAmtField As TaxAmount3

    ''' <summary>
    ''' Additional information, written last of this record's elements.
    ''' </summary>
    Private addtlInfField As String

    ''' <summary>
    ''' Elements are written in declaration order: Tp through FrmsCd, then Prd, TaxAmt and AddtlInf.
    ''' </summary>
    Public Property Tp() As String
        Get
            Return Me.tpField
        End Get
        Set(ByVal value As String)
            Me.tpField = value
        End Set
    End Property

    Public Property Ctgy() As String
        Get
            Return Me.ctgyField
        End Get
        Set(ByVal value As String)
            Me.ctgyField = value
        End Set
    End Property

    Public Property CtgyDtls() As String
        Get
            Return Me.ctgyDtlsField
        End Get
        Set(ByVal value As String)
            Me.ctgyDtlsField = value
        End Set
    End Property

    Public Property DbtrSts() As String
        Get
            Return Me.dbtrStsField
        End Get
        Set(ByVal value As String)
            Me.dbtrStsField = value
        End Set
    End Property

    Public Property CertId() As String
        Get
            Return Me.certIdField
        End Get
        Set(ByVal value As String)
            Me.certIdField = value
        End Set
    End Property

    Public Property FrmsCd() As String
        Get
            Return Me.frmsCdField
        End Get
        Set(ByVal value As String)
            Me.frmsCdField = value
        End Set
    End Property

    Public Property Prd() As TaxPeriod3
        Get
            Return Me.prdField
        End Get
        Set(ByVal value As TaxPeriod3)
            Me.prdField = value
        End Set
    End Property

    Public Property TaxAmt() As TaxAmount3
        Get
            Return Me.taxAmtField
        End Get
        Set(ByVal value As TaxAmount3)
            Me.taxAmtField = value
        End Set
    End Property

    Public Property AddtlInf() As String
        Get
            Return Me.addtlInfField
        End Get
        Set(ByVal value As String)
            Me.addtlInfField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class TaxRecordDetails3

    ''' <summary>
    ''' Nothing omits Prd.
    ''' </summary>
    Private prdField As TaxPeriod3

    ''' <summary>
    ''' The amount is written as Amt with a Ccy attribute and the number as its text.
    ''' </summary>
    Private amtField As ActiveOrHistoricCurrencyAndAmount

    Public Property Prd() As TaxPeriod3
        Get
            Return Me.prdField
        End Get
        Set(ByVal value As TaxPeriod3)
            Me.prdField = value
        End Set
    End Property

    Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
        Get
            Return Me.amtField
        End Get
        Set(ByVal value As ActiveOrHistoricCurrencyAndAmount)
            Me.amtField = value
        End Set
    End Property
End Class

' ---- Code-or-proprietary choices (Cd holds an ISO external code, Prtry a free text)

''' <summary>
''' AccountSchemeName1Choice: Scheme of a generic account identification.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class AccountSchemeName1Choice

    ''' <summary>
    ''' Holds either the code or the proprietary text. Because both map to String, only
    ''' itemElementNameField tells which one it is.
    ''' </summary>
    Private itemField As String

    ''' <summary>
    ''' Starts at Cd, the first ItemChoiceType member. An object that only had Item set is therefore
    ''' written as a Cd element.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType

    ''' <summary>
    ''' When writing, the serializer reads ItemElementName to pick Cd or Prtry. The enum member
    ''' names must equal the element names exactly for that lookup to work.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the selector out of the XML. The serializer fills it in when it reads either
    ''' Cd or Prtry.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' BalanceSubType1Choice: Balance sub-type.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class BalanceSubType1Choice

    Private itemField As String

    ''' <summary>
    ''' Set this to ItemChoiceType1.Prtry before writing a proprietary sub-type. Left at its
    ''' default, the text is written as Cd.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType1

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType1
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType1)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' BalanceType10Choice: Balance type, e.g. Cd OPBD, CLBD, ITBD.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class BalanceType10Choice

    Private itemField As String

    ''' <summary>
    ''' Before comparing Item with a balance code, check that this is Cd. A Prtry text can hold the
    ''' same letters and mean something else.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType2

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType2
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType2)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' CashAccountType2Choice: Account type, e.g. Cd CACC.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class CashAccountType2Choice

    Private itemField As String

    ''' <summary>
    ''' Defaults to Cd, so an account type assigned only through Item is written as an ISO code.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType3

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType3
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType3)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' CategoryPurpose1Choice: Category purpose of a payment.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class CategoryPurpose1Choice

    Private itemField As String

    ''' <summary>
    ''' A read purpose whose selector is Prtry holds free text in Item, not a code from the external
    ''' list.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType4

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType4
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType4)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' ClearingSystemIdentification2Choice: Clearing system of a member identification.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ClearingSystemIdentification2Choice

    Private itemField As String

    ''' <summary>
    ''' Left at Cd unless set otherwise. A proprietary clearing system name therefore needs an
    ''' explicit Prtry here before writing.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType5

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType5
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType5)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' CreditLineType1Choice: Credit line type.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class CreditLineType1Choice

    Private itemField As String

    ''' <summary>
    ''' Written before nothing else in the object: the serializer checks this value first and then
    ''' emits Item under the chosen name.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType6

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType6
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType6)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' DiscountAmountType1Choice: Discount amount type.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class DiscountAmountType1Choice

    Private itemField As String

    ''' <summary>
    ''' After reading, this holds whichever of Cd or Prtry appeared. Code should branch on it rather
    ''' than on the shape of Item.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType7

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType7
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType7)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' DocumentLineType1Choice: Document line type.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class DocumentLineType1Choice

    Private itemField As String

    ''' <summary>
    ''' Default Cd. Assigning Item without assigning this always produces a Cd element.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType9

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType9
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType9)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' EntryStatus1Choice: Entry status, e.g. Cd BOOK, PDNG, INFO.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class EntryStatus1Choice

    Private itemField As String

    ''' <summary>
    ''' Item alone cannot tell a status code from a proprietary status with the same text, so check
    ''' this selector first.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType10

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType10
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType10)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' FinancialIdentificationSchemeName1Choice: Scheme of a financial institution identification.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class FinancialIdentificationSchemeName1Choice

    Private itemField As String

    ''' <summary>
    ''' Cd is value 0 of ItemChoiceType11, so a new choice object selects Cd.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType11

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType11
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType11)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' GarnishmentType1Choice: Garnishment type.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class GarnishmentType1Choice

    Private itemField As String

    ''' <summary>
    ''' Set this to Prtry for a garnishment type that is not an ISO code; otherwise the text is
    ''' written as Cd.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType13

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType13
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType13)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' IdentificationSource3Choice: Source of a security identification.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class IdentificationSource3Choice

    Private itemField As String

    ''' <summary>
    ''' Filled from the element name on read. On write, it must agree with what Item holds.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType14

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType14
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType14)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' LocalInstrument2Choice: Local instrument.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class LocalInstrument2Choice

    Private itemField As String

    ''' <summary>
    ''' A local instrument given as proprietary text needs Prtry here; the default writes it as Cd.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType15

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType15
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType15)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' OrganisationIdentificationSchemeName1Choice: Scheme of an organisation identification.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class OrganisationIdentificationSchemeName1Choice

    Private itemField As String

    ''' <summary>
    ''' Defaults to Cd, the first member of ItemChoiceType16.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType16

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType16
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType16)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' PersonIdentificationSchemeName1Choice: Scheme of a person identification.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class PersonIdentificationSchemeName1Choice

    Private itemField As String

    ''' <summary>
    ''' Defaults to Cd, the first member of ItemChoiceType17. A proprietary person scheme name needs
    ''' Prtry set explicitly.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType17

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType17
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType17)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' ProxyAccountType1Choice: Proxy account type.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ProxyAccountType1Choice

    Private itemField As String

    ''' <summary>
    ''' Starts at Cd. Set it together with Item when building a proxy account type.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType18

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType18
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType18)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Purpose2Choice: Purpose of a payment.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class Purpose2Choice

    Private itemField As String

    ''' <summary>
    ''' Branch on this before treating Item as a purpose code, because Prtry text shares the same
    ''' String field.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType19

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType19
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType19)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' ReportingSource1Choice: Source of the statement.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ReportingSource1Choice

    Private itemField As String

    ''' <summary>
    ''' Defaults to Cd. For AccountStatement11.RptgSrc, a proprietary source must set Prtry here.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType20

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType20
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType20)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' ReturnReason5Choice: Return reason.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ReturnReason5Choice

    Private itemField As String

    ''' <summary>
    ''' Holds Cd or Prtry after a read. Only Cd means Item is taken from the external reason list.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType21

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType21
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType21)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' ServiceLevel8Choice: Service level, e.g. Cd SEPA.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class ServiceLevel8Choice

    Private itemField As String

    ''' <summary>
    ''' Default Cd, so a service level assigned through Item alone is written as Cd.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType22

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType22
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType22)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' TaxAmountType1Choice: Tax amount type.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class TaxAmountType1Choice

    Private itemField As String

    ''' <summary>
    ''' Set this together with Item; a mismatch writes the text under the wrong element name.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType24

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType24
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType24)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' TechnicalInputChannel1Choice: Technical input channel.
''' Cd and Prtry both carry a String, so ItemElementName says which of the two Item is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Partial Public Class TechnicalInputChannel1Choice

    Private itemField As String

    ''' <summary>
    ''' Cd is value 0 of ItemChoiceType25, so new objects select Cd.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType25

    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As String
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As String)
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType25
        Get
            Return Me.itemElementNameField
        End Get
        Set(ByVal value As ItemChoiceType25)
            Me.itemElementNameField = value
        End Set
    End Property
End Class

' ---- Choice element names (each member is the element name it stands for)

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType8
    ''' <summary>
    ''' The member names equal the element names EQAmt, FrAmt, FrToAmt, NEQAmt and ToAmt one for
    ''' one. The serializer maps them by name, so their spelling must not change.
    ''' </summary>
    EQAmt

    FrAmt

    FrToAmt

    NEQAmt

    ToAmt
End Enum

''' <summary>
''' Dt is value 0, so a selector of this type that is never assigned names the Dt element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType12
    Dt

    DtTm
End Enum

''' <summary>
''' Names three alternative elements, and the serializer matches each member to its element by name.
''' AmtsdVal is value 0 and therefore the default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType23
    AmtsdVal

    FaceAmt

    Unit
End Enum

''' <summary>
''' Used by SequenceRange1Choice.ItemsElementName, one entry per item of Items.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemsChoiceType
    ''' <summary>
    ''' EQSeq is value 0, so a new ItemsElementName array of two entries reads {EQSeq, EQSeq} until
    ''' each slot is set.
    ''' </summary>
    EQSeq

    FrSeq

    FrToSeq

    NEQSeq

    ToSeq
End Enum

''' <summary>
''' Element names of AccountSchemeName1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType
    ''' <summary>
    ''' Cd comes first, which makes Cd the default selection of AccountSchemeName1Choice.
    ''' </summary>
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of BalanceSubType1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType1
    ''' <summary>
    ''' Cd is value 0 here as in every Cd/Prtry selector of this namespace.
    ''' </summary>
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of BalanceType10Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType2
    ''' <summary>
    ''' Used by BalanceType10Choice. Cd first means an unset selector names the code element.
    ''' </summary>
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of CashAccountType2Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType3
    ''' <summary>
    ''' Cd comes first, so an unset CashAccountType2Choice selector names the code element.
    ''' </summary>
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of CategoryPurpose1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType4
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of ClearingSystemIdentification2Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType5
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of CreditLineType1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType6
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of DiscountAmountType1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType7
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of DocumentLineType1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType9
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of EntryStatus1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType10
    ''' <summary>
    ''' Cd comes first, so an unset EntryStatus1Choice selector names the code element.
    ''' </summary>
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of FinancialIdentificationSchemeName1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType11
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of GarnishmentType1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType13
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of IdentificationSource3Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType14
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of LocalInstrument2Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType15
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of OrganisationIdentificationSchemeName1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType16
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of PersonIdentificationSchemeName1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType17
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of ProxyAccountType1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType18
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of Purpose2Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType19
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of ReportingSource1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType20
    ''' <summary>
    ''' Used by ReportingSource1Choice, with Cd as its default.
    ''' </summary>
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of ReturnReason5Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType21
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of ServiceLevel8Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType22
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of TaxAmountType1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType24
    Cd

    Prtry
End Enum

''' <summary>
''' Element names of TechnicalInputChannel1Choice.Item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="", IncludeInSchema:=false)>  _
Public Enum ItemChoiceType25
    Cd

    Prtry
End Enum

' ---- Code lists

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum AddressType2Code
    ''' <summary>
    ''' ADDR is value 0, so a field of this type that is never assigned holds ADDR.
    ''' </summary>
    ADDR

    PBOX

    HOME

    BIZZ

    MLTO

    DLVY
End Enum

''' <summary>
''' The members carry no explicit values, so they count up from 0 in the order listed. Inserting a
''' member in the middle shifts the numbers of those after it, which matters to any code that stores
''' the numeric value rather than the name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum AttendanceContext1Code
    ATTD

    SATT

    UATT
End Enum

''' <summary>
''' ICCD is value 0 and therefore the default of an unassigned field of this type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum AuthenticationEntity1Code
    ICCD

    AGNT

    MERC
End Enum

''' <summary>
''' MERC also appears in AuthenticationEntity1Code and in the party-type lists. Each is a separate
''' enum, so values from different lists can only be compared by converting through their names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum AuthenticationMethod1Code
    UKNW

    BYPS

    NPIN

    FPIN

    CPSG

    PPSG

    MANU

    MERC

    SCRT

    SNCT

    SCNL
End Enum

''' <summary>
''' PRST is the first member and so the default value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum CSCManagement1Code
    PRST

    BYPS

    UNRD

    NCSC
End Enum

''' <summary>
''' TAGC is value 0. The serializer writes and reads only the member names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum CardDataReading1Code
    TAGC

    PHYS

    BRCD

    MGST

    CICC

    DFLE

    CTLS

    ECTL
End Enum

''' <summary>
''' AGGR is the default because it comes first.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum CardPaymentServiceType2Code
    AGGR

    DCCV

    GRTT

    INSP

    LOYT

    NRES

    PUCO

    RECP

    SOAF

    UNAF

    VCAU
End Enum

''' <summary>
''' MNSG is value 0. An unknown code in the input makes deserialization throw.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum CardholderVerificationCapability1Code
    MNSG

    NPIN

    FCPN

    FEPN

    FDSG

    FBIO

    MNVR

    FBIG

    APKI

    PKIS

    CHDT

    SCEC
End Enum

''' <summary>
''' DEBT is value 0, so an unset charge bearer field holds DEBT.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum ChargeBearerType1Code
    DEBT

    CRED

    SHAR

    SLEV
End Enum

''' <summary>
''' BOOK also appears as an entry status code in EntryStatus1Choice, where it is plain text, not
''' this enum member.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum ClearingChannel2Code
    RTGS

    RTNS

    MPNS

    BOOK
End Enum

''' <summary>
''' Used by AccountStatement11.CpyDplctInd. CODU is its default and is only written when
''' CpyDplctIndSpecified is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum CopyDuplicate1Code
    CODU

    COPY

    DUPL
End Enum

''' <summary>
''' Credit (CRDT) or debit (DBIT): the direction of an amount.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum CreditDebitCode
    ''' <summary>
    ''' CRDT is value 0, so a field of this type that is never assigned holds CRDT and reads as a
    ''' credit.
    ''' </summary>
    CRDT

    DBIT
End Enum

''' <summary>
''' DISP and PUOR also appear in DocumentType6Code. These are separate members of separate enums,
''' even though they are written with the same text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum DocumentType3Code
    RADM

    RPIN

    FXDR

    DISP

    PUOR

    SCOR
End Enum

''' <summary>
''' MSIN is value 0 and therefore the default of this list.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum DocumentType6Code
    MSIN

    CNFA

    DNFA

    CINV

    CREN

    DEBN

    HIRI

    SBIN

    CMCN

    SOAC

    DISP

    BOLD

    VCHR

    AROI

    TSUT

    PUOR
End Enum

''' <summary>
''' INDY is value 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum InterestType1Code
    INDY

    OVRN
End Enum

''' <summary>
''' Used by Contact4.NmPrfx. DOCT is value 0, which is why that field needs its Specified flag.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum NamePrefix2Code
    DOCT

    MADM

    MISS

    MIST

    MIKS
End Enum

''' <summary>
''' OFLN is value 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum OnLineCapability1Code
    OFLN

    ONLN

    SMON
End Enum

''' <summary>
''' SOFT is value 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum POIComponentType1Code
    SOFT

    EMVK

    EMVO

    MRIT

    CHIT

    SECM

    PEDV
End Enum

''' <summary>
''' OPOI is the default. PartyType4Code shares several names with this list but not OPOI or DLIS.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum PartyType3Code
    OPOI

    MERC

    ACCP

    ITAG

    ACQR

    CISS

    DLIS
End Enum

''' <summary>
''' MERC is value 0 here, whereas in PartyType3Code it is value 1. The numeric values of same-named
''' members differ between the lists.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum PartyType4Code
    MERC

    ACCP

    ITAG

    ACQR

    CISS

    TAXH
End Enum

''' <summary>
''' Used by Contact4.PrefrdMtd. LETT is value 0, the value PrefrdMtd holds when no preference was
''' read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum PreferredContactMethod1Code
    LETT

    MAIL

    PHON

    FAXX

    CELL
End Enum

''' <summary>
''' DISC is value 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum PriceValueType1Code
    DISC

    PREM

    PARV
End Enum

''' <summary>
''' HIGH is value 0, so an unset priority field reads as HIGH rather than NORM.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum Priority2Code
    HIGH

    NORM
End Enum

''' <summary>
''' FAXI is value 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum RemittanceLocationMethod2Code
    FAXI

    EDIC

    URID

    EMAL

    POST

    SMSM
End Enum

''' <summary>
''' FRST is value 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum SequenceType3Code
    FRST

    RCUR

    FNAL

    OOFF

    RPRE
End Enum

''' <summary>
''' MM01 is value 0 and HLF2 is the last member. The numeric values follow list position only, not
''' the digits in the names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum TaxRecordPeriod1Code
    MM01

    MM02

    MM03

    MM04

    MM05

    MM06

    MM07

    MM08

    MM09

    MM10

    MM11

    MM12

    QTR1

    QTR2

    QTR3

    QTR4

    HLF1

    HLF2
End Enum

''' <summary>
''' MAIL also appears in PreferredContactMethod1Code. The two members belong to different enums.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum TransactionChannel1Code
    MAIL

    TLPH

    ECOM

    TVPY
End Enum

''' <summary>
''' MERC is value 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum TransactionEnvironment1Code
    MERC

    PRIV

    PUBL
End Enum

''' <summary>
''' PIEC is value 0. Only the member names appear in the XML, so reordering the list changes no
''' document but does change the numbers.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum UnitOfMeasure1Code
    PIEC

    TONS

    FOOT

    GBGA

    USGA

    GRAM

    INCH

    KILO

    PUND

    METR

    CMET

    MMET

    LITR

    CELI

    MILI

    GBOU

    USOU

    GBQA

    USQA

    GBPI

    USPI

    MILE

    KMET

    YARD

    SQKI

    HECT

    ARES

    SMET

    SCMT

    SMIL

    SQMI

    SQYA

    SQFO

    SQIN

    ACRE
End Enum

''' <summary>
''' MDSP is value 0 and CDSP value 1.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
Public Enum UserInterface2Code
    MDSP

    CDSP
End Enum
End Namespace
