' Plain data classes that XmlSerializer maps to and from the nested elements of an XML statement
' document; apart from storing fields they hold no logic. The objects nest by reference:
' ReportEntry12 holds EntryDetails11 arrays, which hold BatchInformation2 and EntryTransaction12
' items, TotalTransactions6 gathers NumberAndSumOfTransactions and TotalsPerBankTransactionCode5
' records, and CashBalance8 carries CreditLine3 arrays. Optional value-type members come paired
' with an XmlIgnore'd ...Specified flag, which the serializer checks before writing and sets after
' reading, so code that builds a statement by hand must set both.
' ImpliedCurrencyAmountRange1Choice picks its element through a choice identifier, so its Item and
' ItemElementName must be assigned as a pair.
Namespace BankingSchemas

    ''' <summary>
    ''' Holds exactly one of five alternative elements. Which element name goes into the XML is
    ''' decided by ItemElementName, not by the runtime type of Item, and both properties must be set
    ''' together whenever the alternative changes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class ImpliedCurrencyAmountRange1Choice

        ''' <summary>
        ''' Boxed value of the current alternative: a Decimal for EQAmt or NEQAmt, an
        ''' AmountRangeBoundary1 for FrAmt or ToAmt, or a FromToAmountRange1 for FrToAmt. Any other
        ''' type cannot be written.
        ''' </summary>
        Private itemField As Object

        ''' <summary>
        ''' Discriminator for itemField. It lives outside the XML and only records which of the five
        ''' element names the stored object belongs under.
        ''' </summary>
        Private itemElementNameField As ItemChoiceType8

        ''' <summary>
        ''' XmlChoiceIdentifier links this property to ItemElementName. The type alone is ambiguous
        ''' because EQAmt and NEQAmt both carry a Decimal and FrAmt and ToAmt both carry an
        ''' AmountRangeBoundary1. For example, Item = 250D with ItemElementName = NEQAmt writes a
        ''' NEQAmt element holding 250. Changing Item to a FromToAmountRange1 while the identifier
        ''' still says NEQAmt leaves a type that does not match the element, and serialization
        ''' fails.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("EQAmt", GetType(Decimal)),
         System.Xml.Serialization.XmlElementAttribute("FrAmt", GetType(AmountRangeBoundary1)),
         System.Xml.Serialization.XmlElementAttribute("FrToAmt", GetType(FromToAmountRange1)),
         System.Xml.Serialization.XmlElementAttribute("NEQAmt", GetType(Decimal)),
         System.Xml.Serialization.XmlElementAttribute("ToAmt", GetType(AmountRangeBoundary1)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As Object
            Get
                ' Returns the boxed object as stored, so callers must test or cast its type, for
                ' example TypeOf Item Is Decimal, before using it. Only ItemElementName tells
                ' EQAmt apart from NEQAmt.
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the discriminator out of the document. When reading, the serializer
        ''' fills it from the element it met. When writing, it is consulted to name the element, so
        ''' an instance built in code that never sets it is written under whatever name the enum's
        ''' default value maps to.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType8
            Get
                Return Me.itemElementNameField
            End Get
            Set(ByVal value As ItemChoiceType8)
                Me.itemElementNameField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' One end of an amount range, used both alone (FrAmt, ToAmt in the choice above) and in pairs
    ''' inside FromToAmountRange1. Both members are non-nullable value types with no Specified flag,
    ''' so both are always written: a fresh instance serializes BdryAmt as 0 and Incl as false.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class AmountRangeBoundary1

        ''' <summary>
        ''' Decimal keeps the amount exact, so a boundary such as 1000.00 compares without binary
        ''' rounding. Scale and trailing zeros are kept as given to the serializer.
        ''' </summary>
        Private bdryAmtField As Decimal

        ''' <summary>
        ''' Plain Boolean with no companion flag, so an instance never omits it: False is written
        ''' explicitly rather than being left out.
        ''' </summary>
        Private inclField As Boolean

        Public Property BdryAmt() As Decimal
            Get
                Return Me.bdryAmtField
            End Get
            Set(ByVal value As Decimal)
                Me.bdryAmtField = value
            End Set
        End Property

        Public Property Incl() As Boolean
            Get
                Return Me.inclField
            End Get
            Set(ByVal value As Boolean)
                Me.inclField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs two AmountRangeBoundary1 objects. No ordering between the FrAmt and ToAmt amounts is
    ''' enforced here, so any comparison such as FrAmt.BdryAmt &lt;= ToAmt.BdryAmt has to be done by
    ''' the code that fills or reads the range.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class FromToAmountRange1

        ''' <summary>
        ''' Reference-type field. Left as Nothing, it is simply omitted when writing, and code
        ''' reading a parsed range should check for Nothing before dereferencing BdryAmt.
        ''' </summary>
        Private frAmtField As AmountRangeBoundary1

        Private toAmtField As AmountRangeBoundary1

        Public Property FrAmt() As AmountRangeBoundary1
            Get
                Return Me.frAmtField
            End Get
            Set(ByVal value As AmountRangeBoundary1)
                Me.frAmtField = value
            End Set
        End Property

        Public Property ToAmt() As AmountRangeBoundary1
            Get
                Return Me.toAmtField
            End Get
            Set(ByVal value As AmountRangeBoundary1)
                Me.toAmtField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Batch-level data attached to an entry's details. Its strings and nested amount are omitted
    ''' when Nothing, while CdtDbtInd is written only when CdtDbtIndSpecified is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class BatchInformation2

        Private msgIdField As String

        Private pmtInfIdField As String

        ''' <summary>
        ''' Kept as String, so the count passes through exactly as written in the document.
        ''' Arithmetic or comparison against the length of TxDtls needs an explicit parse, which
        ''' throws or fails on non-numeric text.
        ''' </summary>
        Private nbOfTxsField As String

        ''' <summary>
        ''' Reference type, so Nothing drops the whole element. Its inner currency and amount
        ''' representation is defined by ActiveOrHistoricCurrencyAndAmount itself.
        ''' </summary>
        Private ttlAmtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' A value-type enum cannot be Nothing, so its presence is tracked by
        ''' cdtDbtIndFieldSpecified. Whatever this field holds is ignored on writing unless that
        ''' flag is True.
        ''' </summary>
        Private cdtDbtIndField As CreditDebitCode

        ''' <summary>
        ''' Presence flag for cdtDbtIndField. The serializer sets it to True when it reads the
        ''' element, and it stays False for a document that lacks the element.
        ''' </summary>
        Private cdtDbtIndFieldSpecified As Boolean

        Public Property MsgId() As String
            Get
                Return Me.msgIdField
            End Get
            Set(ByVal value As String)
                Me.msgIdField = value
            End Set
        End Property

        Public Property PmtInfId() As String
            Get
                Return Me.pmtInfIdField
            End Get
            Set(ByVal value As String)
                Me.pmtInfIdField = value
            End Set
        End Property

        Public Property NbOfTxs() As String
            Get
                Return Me.nbOfTxsField
            End Get
            Set(ByVal value As String)
                Me.nbOfTxsField = value
            End Set
        End Property

        Public Property TtlAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlAmtField
            End Get
            Set(ByVal value As ActiveOrHistoricCurrencyAndAmount)
                Me.ttlAmtField = value
            End Set
        End Property

        Public Property CdtDbtInd() As CreditDebitCode
            Get
                Return Me.cdtDbtIndField
            End Get
            Set(ByVal value As CreditDebitCode)
                Me.cdtDbtIndField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore hides the flag from the XML, while the serializer still pairs it with
        ''' CdtDbtInd by the ...Specified naming convention. Example: CdtDbtInd assigned but
        ''' CdtDbtIndSpecified left False produces no CdtDbtInd element at all.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property CdtDbtIndSpecified() As Boolean
            Get
                Return Me.cdtDbtIndFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.cdtDbtIndFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Groups an optional batch header with the individual transactions of one entry.
    ''' ReportEntry12.NtryDtls holds an array of these, so one entry can carry several such groups.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class EntryDetails11

        Private btchField As BatchInformation2

        ''' <summary>
        ''' Array field; each item becomes its own TxDtls element. Nothing means no TxDtls elements
        ''' are written.
        ''' </summary>
        Private txDtlsField() As EntryTransaction12

        Public Property Btch() As BatchInformation2
            Get
                Return Me.btchField
            End Get
            Set(ByVal value As BatchInformation2)
                Me.btchField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement on an array makes the serializer write the items as repeated sibling TxDtls
        ''' elements with no wrapping element. When reading, the array is rebuilt from however many
        ''' siblings appear, so it can be Nothing when there are none and should be checked before
        ''' looping.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("TxDtls")>
        Public Property TxDtls() As EntryTransaction12()
            Get
                Return Me.txDtlsField
            End Get
            Set(ByVal value As EntryTransaction12())
                Me.txDtlsField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Card-related data for an entry. All four members are reference types, so each one is written
    ''' only when not Nothing and needs a Nothing check after reading.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class CardEntry5

        Private cardField As PaymentCard4

        Private pOIField As PointOfInteraction1

        Private aggtdNtryField As CardAggregated2

        Private prePdAcctField As CashAccount40

        Public Property Card() As PaymentCard4
            Get
                Return Me.cardField
            End Get
            Set(ByVal value As PaymentCard4)
                Me.cardField = value
            End Set
        End Property

        Public Property POI() As PointOfInteraction1
            Get
                Return Me.pOIField
            End Get
            Set(ByVal value As PointOfInteraction1)
                Me.pOIField = value
            End Set
        End Property

        Public Property AggtdNtry() As CardAggregated2
            Get
                Return Me.aggtdNtryField
            End Get
            Set(ByVal value As CardAggregated2)
                Me.aggtdNtryField = value
            End Set
        End Property

        Public Property PrePdAcct() As CashAccount40
            Get
                Return Me.prePdAcctField
            End Get
            Set(ByVal value As CashAccount40)
                Me.prePdAcctField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Two strings that ReportEntry12.AddtlInfInd points to. Either string left as Nothing is
    ''' omitted from the output.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class MessageIdentification2

        Private msgNmIdField As String

        Private msgIdField As String

        Public Property MsgNmId() As String
            Get
                Return Me.msgNmIdField
            End Get
            Set(ByVal value As String)
                Me.msgNmIdField = value
            End Set
        End Property

        Public Property MsgId() As String
            Get
                Return Me.msgIdField
            End Get
            Set(ByVal value As String)
                Me.msgIdField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' The largest record here, one per entry: it combines amounts, dates, codes, optional flags,
    ''' repeated availability data and nested detail groups. Value-type optionals (RvslInd,
    ''' ComssnWvrInd) rely on their Specified flags, while CdtDbtInd has none and is therefore
    ''' always written.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class ReportEntry12

        Private ntryRefField As String

        ''' <summary>
        ''' Reference-typed amount, so an entry whose Amt was never set is written without that
        ''' element rather than with a zero.
        ''' </summary>
        Private amtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' Unlike BatchInformation2.CdtDbtInd, this enum has no Specified companion, so it is
        ''' always serialized. A new ReportEntry12 writes the enum's default value even if nothing
        ''' was assigned.
        ''' </summary>
        Private cdtDbtIndField As CreditDebitCode

        ''' <summary>
        ''' Value Boolean whose output is gated by rvslIndFieldSpecified. Reading a document without
        ''' the element leaves it False with the flag False, which is how "absent" is told apart
        ''' from an explicit False.
        ''' </summary>
        Private rvslIndField As Boolean

        Private rvslIndFieldSpecified As Boolean

        Private stsField As EntryStatus1Choice

        ''' <summary>
        ''' BookgDt and ValDt share the DateAndDateTime2Choice type but are separate fields and
        ''' separate elements. Assigning one instance to both makes both properties point at the
        ''' same object.
        ''' </summary>
        Private bookgDtField As DateAndDateTime2Choice

        Private valDtField As DateAndDateTime2Choice

        Private acctSvcrRefField As String

        ''' <summary>
        ''' Repeated element stored as an array, written as one Avlbty sibling per item, in array
        ''' order.
        ''' </summary>
        Private avlbtyField() As CashAvailability1

        Private bkTxCdField As BankTransactionCodeStructure4

        ''' <summary>
        ''' Same pattern as rvslIndField: only written when comssnWvrIndFieldSpecified is True.
        ''' </summary>
        Private comssnWvrIndField As Boolean

        Private comssnWvrIndFieldSpecified As Boolean

        Private addtlInfIndField As MessageIdentification2

        Private amtDtlsField As AmountAndCurrencyExchange3

        Private chrgsField As Charges6

        Private techInptChanlField As TechnicalInputChannel1Choice

        Private intrstField As TransactionInterest4

        Private cardTxField As CardEntry5

        ''' <summary>
        ''' Each array item becomes one NtryDtls element; Nothing or an empty array produces none.
        ''' </summary>
        Private ntryDtlsField() As EntryDetails11

        Private addtlNtryInfField As String

        Public Property NtryRef() As String
            Get
                Return Me.ntryRefField
            End Get
            Set(ByVal value As String)
                Me.ntryRefField = value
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

        Public Property CdtDbtInd() As CreditDebitCode
            Get
                Return Me.cdtDbtIndField
            End Get
            Set(ByVal value As CreditDebitCode)
                Me.cdtDbtIndField = value
            End Set
        End Property

        Public Property RvslInd() As Boolean
            Get
                Return Me.rvslIndField
            End Get
            Set(ByVal value As Boolean)
                Me.rvslIndField = value
            End Set
        End Property

        ''' <summary>
        ''' Must be set to True alongside RvslInd for the value to reach the XML. For example,
        ''' RvslInd = True with RvslIndSpecified = False serializes as though no indicator existed.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property RvslIndSpecified() As Boolean
            Get
                Return Me.rvslIndFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.rvslIndFieldSpecified = value
            End Set
        End Property

        Public Property Sts() As EntryStatus1Choice
            Get
                Return Me.stsField
            End Get
            Set(ByVal value As EntryStatus1Choice)
                Me.stsField = value
            End Set
        End Property

        Public Property BookgDt() As DateAndDateTime2Choice
            Get
                Return Me.bookgDtField
            End Get
            Set(ByVal value As DateAndDateTime2Choice)
                Me.bookgDtField = value
            End Set
        End Property

        Public Property ValDt() As DateAndDateTime2Choice
            Get
                Return Me.valDtField
            End Get
            Set(ByVal value As DateAndDateTime2Choice)
                Me.valDtField = value
            End Set
        End Property

        Public Property AcctSvcrRef() As String
            Get
                Return Me.acctSvcrRefField
            End Get
            Set(ByVal value As String)
                Me.acctSvcrRefField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement with the property's own name flattens the array into repeated Avlbty elements
        ''' directly under the entry, with no container element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Avlbty")>
        Public Property Avlbty() As CashAvailability1()
            Get
                Return Me.avlbtyField
            End Get
            Set(ByVal value As CashAvailability1())
                Me.avlbtyField = value
            End Set
        End Property

        Public Property BkTxCd() As BankTransactionCodeStructure4
            Get
                Return Me.bkTxCdField
            End Get
            Set(ByVal value As BankTransactionCodeStructure4)
                Me.bkTxCdField = value
            End Set
        End Property

        Public Property ComssnWvrInd() As Boolean
            Get
                Return Me.comssnWvrIndField
            End Get
            Set(ByVal value As Boolean)
                Me.comssnWvrIndField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence switch for ComssnWvrInd, following the same ...Specified convention the
        ''' serializer uses for RvslInd.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ComssnWvrIndSpecified() As Boolean
            Get
                Return Me.comssnWvrIndFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.comssnWvrIndFieldSpecified = value
            End Set
        End Property

        Public Property AddtlInfInd() As MessageIdentification2
            Get
                Return Me.addtlInfIndField
            End Get
            Set(ByVal value As MessageIdentification2)
                Me.addtlInfIndField = value
            End Set
        End Property

        Public Property AmtDtls() As AmountAndCurrencyExchange3
            Get
                Return Me.amtDtlsField
            End Get
            Set(ByVal value As AmountAndCurrencyExchange3)
                Me.amtDtlsField = value
            End Set
        End Property

        Public Property Chrgs() As Charges6
            Get
                Return Me.chrgsField
            End Get
            Set(ByVal value As Charges6)
                Me.chrgsField = value
            End Set
        End Property

        Public Property TechInptChanl() As TechnicalInputChannel1Choice
            Get
                Return Me.techInptChanlField
            End Get
            Set(ByVal value As TechnicalInputChannel1Choice)
                Me.techInptChanlField = value
            End Set
        End Property

        Public Property Intrst() As TransactionInterest4
            Get
                Return Me.intrstField
            End Get
            Set(ByVal value As TransactionInterest4)
                Me.intrstField = value
            End Set
        End Property

        Public Property CardTx() As CardEntry5
            Get
                Return Me.cardTxField
            End Get
            Set(ByVal value As CardEntry5)
                Me.cardTxField = value
            End Set
        End Property

        ''' <summary>
        ''' Flattened array: each EntryDetails11 is written as a direct NtryDtls child. After
        ''' reading, the property can be Nothing when the entry had no such children.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("NtryDtls")>
        Public Property NtryDtls() As EntryDetails11()
            Get
                Return Me.ntryDtlsField
            End Get
            Set(ByVal value As EntryDetails11())
                Me.ntryDtlsField = value
            End Set
        End Property

        Public Property AddtlNtryInf() As String
            Get
                Return Me.addtlNtryInfField
            End Get
            Set(ByVal value As String)
                Me.addtlNtryInfField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Totals for one value of BkTxCd. Sum and FcstInd are optional value types gated by their
    ''' Specified flags, while the other members are reference types that drop out when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class TotalsPerBankTransactionCode5

        ''' <summary>
        ''' Count held as text, like the other NbOfNtries fields, so it is not checked against
        ''' CdtNtries or DbtNtries. Any cross-check between these totals is left to the caller.
        ''' </summary>
        Private nbOfNtriesField As String

        ''' <summary>
        ''' Written only when sumFieldSpecified is True, so a Sum of 0 with the flag False yields no
        ''' element, while 0 with the flag True writes an explicit zero.
        ''' </summary>
        Private sumField As Decimal

        Private sumFieldSpecified As Boolean

        Private ttlNetNtryField As AmountAndDirection35

        Private cdtNtriesField As NumberAndSumOfTransactions1

        Private dbtNtriesField As NumberAndSumOfTransactions1

        ''' <summary>
        ''' Optional Boolean whose presence is carried by fcstIndFieldSpecified.
        ''' </summary>
        Private fcstIndField As Boolean

        Private fcstIndFieldSpecified As Boolean

        Private bkTxCdField As BankTransactionCodeStructure4

        Private avlbtyField() As CashAvailability1

        Private dtField As DateAndDateTime2Choice

        Public Property NbOfNtries() As String
            Get
                Return Me.nbOfNtriesField
            End Get
            Set(ByVal value As String)
                Me.nbOfNtriesField = value
            End Set
        End Property

        Public Property Sum() As Decimal
            Get
                Return Me.sumField
            End Get
            Set(ByVal value As Decimal)
                Me.sumField = value
            End Set
        End Property

        ''' <summary>
        ''' Flag paired with Sum by name. Set it True whenever Sum carries a real value, including
        ''' zero.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property SumSpecified() As Boolean
            Get
                Return Me.sumFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.sumFieldSpecified = value
            End Set
        End Property

        Public Property TtlNetNtry() As AmountAndDirection35
            Get
                Return Me.ttlNetNtryField
            End Get
            Set(ByVal value As AmountAndDirection35)
                Me.ttlNetNtryField = value
            End Set
        End Property

        Public Property CdtNtries() As NumberAndSumOfTransactions1
            Get
                Return Me.cdtNtriesField
            End Get
            Set(ByVal value As NumberAndSumOfTransactions1)
                Me.cdtNtriesField = value
            End Set
        End Property

        Public Property DbtNtries() As NumberAndSumOfTransactions1
            Get
                Return Me.dbtNtriesField
            End Get
            Set(ByVal value As NumberAndSumOfTransactions1)
                Me.dbtNtriesField = value
            End Set
        End Property

        Public Property FcstInd() As Boolean
            Get
                Return Me.fcstIndField
            End Get
            Set(ByVal value As Boolean)
                Me.fcstIndField = value
            End Set
        End Property

        ''' <summary>
        ''' Same ...Specified pairing as SumSpecified, applied to FcstInd.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property FcstIndSpecified() As Boolean
            Get
                Return Me.fcstIndFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.fcstIndFieldSpecified = value
            End Set
        End Property

        Public Property BkTxCd() As BankTransactionCodeStructure4
            Get
                Return Me.bkTxCdField
            End Get
            Set(ByVal value As BankTransactionCodeStructure4)
                Me.bkTxCdField = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated Avlbty elements written directly under this record, one per array item.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Avlbty")>
        Public Property Avlbty() As CashAvailability1()
            Get
                Return Me.avlbtyField
            End Get
            Set(ByVal value As CashAvailability1())
                Me.avlbtyField = value
            End Set
        End Property

        Public Property Dt() As DateAndDateTime2Choice
            Get
                Return Me.dtField
            End Get
            Set(ByVal value As DateAndDateTime2Choice)
                Me.dtField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' An amount together with its CreditDebitCode. Both are value types with no Specified flags,
    ''' so both elements are always written once the containing reference is non-Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class AmountAndDirection35

        ''' <summary>
        ''' Amt holds the size and CdtDbtInd holds the code separately. Nothing here ties a sign
        ''' convention to the Decimal, so a negative Amt is stored exactly as given.
        ''' </summary>
        Private amtField As Decimal

        Private cdtDbtIndField As CreditDebitCode

        Public Property Amt() As Decimal
            Get
                Return Me.amtField
            End Get
            Set(ByVal value As Decimal)
                Me.amtField = value
            End Set
        End Property

        Public Property CdtDbtInd() As CreditDebitCode
            Get
                Return Me.cdtDbtIndField
            End Get
            Set(ByVal value As CreditDebitCode)
                Me.cdtDbtIndField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A count with an optional sum. NbOfNtries is a string and is omitted when Nothing, while Sum
    ''' appears only when SumSpecified is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class NumberAndSumOfTransactions1

        Private nbOfNtriesField As String

        Private sumField As Decimal

        Private sumFieldSpecified As Boolean

        Public Property NbOfNtries() As String
            Get
                Return Me.nbOfNtriesField
            End Get
            Set(ByVal value As String)
                Me.nbOfNtriesField = value
            End Set
        End Property

        Public Property Sum() As Decimal
            Get
                Return Me.sumField
            End Get
            Set(ByVal value As Decimal)
                Me.sumField = value
            End Set
        End Property

        ''' <summary>
        ''' Writing a sum requires both Sum and SumSpecified = True. Reading sets the flag, so a
        ''' parsed record with SumSpecified False had no Sum element.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property SumSpecified() As Boolean
            Get
                Return Me.sumFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.sumFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same count and optional sum as NumberAndSumOfTransactions1, plus a TtlNetNtry amount with
    ''' its CreditDebitCode. The types are separate classes, so an instance of one cannot be
    ''' assigned where the other is expected.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class NumberAndSumOfTransactions4

        Private nbOfNtriesField As String

        Private sumField As Decimal

        ''' <summary>
        ''' Presence flag for sumField, following the same rule as in NumberAndSumOfTransactions1.
        ''' </summary>
        Private sumFieldSpecified As Boolean

        ''' <summary>
        ''' Reference type, so the whole net-amount element disappears when Nothing; inside it, both
        ''' Amt and CdtDbtInd are always written.
        ''' </summary>
        Private ttlNetNtryField As AmountAndDirection35

        Public Property NbOfNtries() As String
            Get
                Return Me.nbOfNtriesField
            End Get
            Set(ByVal value As String)
                Me.nbOfNtriesField = value
            End Set
        End Property

        Public Property Sum() As Decimal
            Get
                Return Me.sumField
            End Get
            Set(ByVal value As Decimal)
                Me.sumField = value
            End Set
        End Property

        ''' <summary>
        ''' Set to True alongside Sum; otherwise the sum is dropped on writing even when it is
        ''' non-zero.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property SumSpecified() As Boolean
            Get
                Return Me.sumFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.sumFieldSpecified = value
            End Set
        End Property

        Public Property TtlNetNtry() As AmountAndDirection35
            Get
                Return Me.ttlNetNtryField
            End Get
            Set(ByVal value As AmountAndDirection35)
                Me.ttlNetNtryField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root of the totals tree. TtlNtries uses the richer NumberAndSumOfTransactions4, while the
    ''' credit and debit totals use NumberAndSumOfTransactions1, and per-code totals come as an
    ''' array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class TotalTransactions6

        Private ttlNtriesField As NumberAndSumOfTransactions4

        Private ttlCdtNtriesField As NumberAndSumOfTransactions1

        Private ttlDbtNtriesField As NumberAndSumOfTransactions1

        ''' <summary>
        ''' One TotalsPerBankTransactionCode5 per array item. Duplicates by BkTxCd are not prevented
        ''' here.
        ''' </summary>
        Private ttlNtriesPerBkTxCdField() As TotalsPerBankTransactionCode5

        Public Property TtlNtries() As NumberAndSumOfTransactions4
            Get
                Return Me.ttlNtriesField
            End Get
            Set(ByVal value As NumberAndSumOfTransactions4)
                Me.ttlNtriesField = value
            End Set
        End Property

        Public Property TtlCdtNtries() As NumberAndSumOfTransactions1
            Get
                Return Me.ttlCdtNtriesField
            End Get
            Set(ByVal value As NumberAndSumOfTransactions1)
                Me.ttlCdtNtriesField = value
            End Set
        End Property

        Public Property TtlDbtNtries() As NumberAndSumOfTransactions1
            Get
                Return Me.ttlDbtNtriesField
            End Get
            Set(ByVal value As NumberAndSumOfTransactions1)
                Me.ttlDbtNtriesField = value
            End Set
        End Property

        ''' <summary>
        ''' Flattened into sibling TtlNtriesPerBkTxCd elements. An empty or Nothing array writes no
        ''' per-code totals.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("TtlNtriesPerBkTxCd")>
        Public Property TtlNtriesPerBkTxCd() As TotalsPerBankTransactionCode5()
            Get
                Return Me.ttlNtriesPerBkTxCdField
            End Get
            Set(ByVal value As TotalsPerBankTransactionCode5())
                Me.ttlNtriesPerBkTxCdField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' One credit line attached to a balance. Incl is a plain Boolean that is always written, while
    ''' Tp, Amt and Dt are omitted when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class CreditLine3

        ''' <summary>
        ''' No Specified companion, so an unset value still serializes as False.
        ''' </summary>
        Private inclField As Boolean

        Private tpField As CreditLineType1Choice

        Private amtField As ActiveOrHistoricCurrencyAndAmount

        Private dtField As DateAndDateTime2Choice

        Public Property Incl() As Boolean
            Get
                Return Me.inclField
            End Get
            Set(ByVal value As Boolean)
                Me.inclField = value
            End Set
        End Property

        Public Property Tp() As CreditLineType1Choice
            Get
                Return Me.tpField
            End Get
            Set(ByVal value As CreditLineType1Choice)
                Me.tpField = value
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

        Public Property Dt() As DateAndDateTime2Choice
            Get
                Return Me.dtField
            End Get
            Set(ByVal value As DateAndDateTime2Choice)
                Me.dtField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Two nested choice objects; each is written only when not Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class BalanceType13

        Private cdOrPrtryField As BalanceType10Choice

        Private subTpField As BalanceSubType1Choice

        Public Property CdOrPrtry() As BalanceType10Choice
            Get
                Return Me.cdOrPrtryField
            End Get
            Set(ByVal value As BalanceType10Choice)
                Me.cdOrPrtryField = value
            End Set
        End Property

        Public Property SubTp() As BalanceSubType1Choice
            Get
                Return Me.subTpField
            End Get
            Set(ByVal value As BalanceSubType1Choice)
                Me.subTpField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A balance with its code, date, credit lines and availability. CdtDbtInd has no Specified
    ''' flag and is therefore always written, while the arrays and references drop out when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class CashBalance8

        Private tpField As BalanceType13

        ''' <summary>
        ''' Array of credit lines; item order is kept when writing and reading.
        ''' </summary>
        Private cdtLineField() As CreditLine3

        Private amtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' Always serialized, since no flag governs it; a new CashBalance8 writes the enum default.
        ''' </summary>
        Private cdtDbtIndField As CreditDebitCode

        Private dtField As DateAndDateTime2Choice

        Private avlbtyField() As CashAvailability1

        Public Property Tp() As BalanceType13
            Get
                Return Me.tpField
            End Get
            Set(ByVal value As BalanceType13)
                Me.tpField = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated CdtLine elements placed directly under the balance, one per item, with no
        ''' container element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("CdtLine")>
        Public Property CdtLine() As CreditLine3()
            Get
                Return Me.cdtLineField
            End Get
            Set(ByVal value As CreditLine3())
                Me.cdtLineField = value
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

        Public Property CdtDbtInd() As CreditDebitCode
            Get
                Return Me.cdtDbtIndField
            End Get
            Set(ByVal value As CreditDebitCode)
                Me.cdtDbtIndField = value
            End Set
        End Property

        Public Property Dt() As DateAndDateTime2Choice
            Get
                Return Me.dtField
            End Get
            Set(ByVal value As DateAndDateTime2Choice)
                Me.dtField = value
            End Set
        End Property

        ''' <summary>
        ''' Same flattened layout as the other Avlbty arrays: one sibling element per
        ''' CashAvailability1.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Avlbty")>
        Public Property Avlbty() As CashAvailability1()
            Get
                Return Me.avlbtyField
            End Get
            Set(ByVal value As CashAvailability1())
                Me.avlbtyField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Interest data: a type choice, any number of rates, a period, a string and tax charges. All
    ''' members are references or arrays, so each is omitted when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class AccountInterest4

        Private tpField As InterestType1Choice

        ''' <summary>
        ''' Array field; each Rate4 becomes its own Rate element.
        ''' </summary>
        Private rateField() As Rate4

        Private frToDtField As DateTimePeriod1

        Private rsnField As String

        Private taxField As TaxCharges2

        Public Property Tp() As InterestType1Choice
            Get
                Return Me.tpField
            End Get
            Set(ByVal value As InterestType1Choice)
                Me.tpField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement flattens the array into repeated Rate siblings. A reader should expect
        ''' Nothing when no Rate element is present.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Rate")>
        Public Property Rate() As Rate4()
            Get
                Return Me.rateField
            End Get
            Set(ByVal value As Rate4())
                Me.rateField = value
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

        Public Property Rsn() As String
            Get
                Return Me.rsnField
            End Get
            Set(ByVal value As String)
                Me.rsnField = value
            End Set
        End Property

        Public Property Tax() As TaxCharges2
            Get
                Return Me.taxField
            End Get
            Set(ByVal value As TaxCharges2)
                Me.taxField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A start and end pair stored as strings. No numeric parsing or ordering check happens here,
    ''' so values such as "0010" and "0009" are kept exactly and compared only as text unless the
    ''' caller parses them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
    Public Class SequenceRange1

        ''' <summary>
        ''' Either bound left as Nothing is omitted on writing; after reading, a missing bound stays
        ''' Nothing.
        ''' </summary>
        Private frSeqField As String

        Private toSeqField As String

        Public Property FrSeq() As String
            Get
                Return Me.frSeqField
            End Get
            Set(ByVal value As String)
                Me.frSeqField = value
            End Set
        End Property

        Public Property ToSeq() As String
            Get
                Return Me.toSeqField
            End Get
            Set(ByVal value As String)
                Me.toSeqField = value
            End Set
        End Property
    End Class


End Namespace
