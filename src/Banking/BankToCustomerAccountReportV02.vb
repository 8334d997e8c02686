' Defines plain data classes that System.Xml.Serialization.XmlSerializer maps to and from the XML
' elements of a transaction entry in an account report. EntryTransaction12 is the hub. It holds
' references, parties, amounts, charges and interest, and these in turn nest CurrencyExchange5,
' ChargesRecord3, InterestRecord2 and several choice classes. No member holds logic: every
' property only reads or writes its own private field, so what the XML looks like is decided by
' the serialization attributes alone. Each choice class here keeps one Item of type Object, and
' the runtime type of that Item picks the element name. A value-type member paired with an
' XxxSpecified flag is written only when that flag is True. Nothing is validated on assignment, so
' any rule on content falls to the serializer or the caller.
Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization

Namespace BankingSchemas
	
	
	''' <summary>
	''' Serializable lets runtime formatters copy the private fields, and DebuggerStepThrough makes
	''' the debugger step over these one-line accessors. The empty Namespace on XmlTypeAttribute
	''' puts the type in no XML namespace. Every class below repeats this attribute set with the
	''' same effect, and each relies on its implicit public parameterless constructor so the
	''' serializer can create it.
	''' </summary>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class Party40Choice
		
		''' <summary>
		''' Holds exactly one of three alternatives. XmlSerializer writes it as Agt when it is a
		''' BranchAndFinancialInstitutionIdentification6, as Pty when it is a
		''' PartyIdentification135, and as Nm when it is a String. On reading, it fills the field
		''' from whichever of those elements appears. A value of any other type makes serialization
		''' throw InvalidOperationException, and Nothing writes no child element. Because the field
		''' is Object and Option Strict is Off, callers can late-bind on it, so a wrong assumption
		''' about the type shows up only at run time.
		''' </summary>
		Private itemField As Object
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Agt", GetType(BranchAndFinancialInstitutionIdentification6)),  _
		 System.Xml.Serialization.XmlElementAttribute("Pty", GetType(PartyIdentification135)),  _
		 System.Xml.Serialization.XmlElementAttribute("Nm", GetType(String))>  _
		Public Property Item() As Object
			Get
				' Returns the stored reference itself. Callers test its type, for example TypeOf
				' Item Is String, to learn which of Agt, Pty or Nm was read.
				Return Me.itemField
			End Get
			Set
				' No check on the assigned type happens here. An unsupported type is accepted now
				' and fails only when the object is serialized.
				Me.itemField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class TransactionParties9
		
		''' <summary>
		''' Each Party40Choice field in this class is a separate instance. A party given as an Nm
		''' string in one role can therefore be a full Pty in another, and a field left Nothing
		''' omits that role's element entirely.
		''' </summary>
		Private initgPtyField As Party40Choice
		
		Private dbtrField As Party40Choice
		
		''' <summary>
		''' The account fields use CashAccount40 rather than a choice. The account is therefore
		''' written as one fixed element shape, independent of which alternative its party uses.
		''' </summary>
		Private dbtrAcctField As CashAccount40
		
		Private ultmtDbtrField As Party40Choice
		
		Private cdtrField As Party40Choice
		
		Private cdtrAcctField As CashAccount40
		
		Private ultmtCdtrField As Party40Choice
		
		Private tradgPtyField As Party40Choice
		
		''' <summary>
		''' With the XmlElementAttribute on Prtry, each ProprietaryParty5 becomes its own Prtry
		''' element directly under this object, with no wrapping list element. A Nothing or empty
		''' array writes no Prtry elements at all.
		''' </summary>
		Private prtryField() As ProprietaryParty5
		
		'''<remarks/>
		Public Property InitgPty() As Party40Choice
			Get
				Return Me.initgPtyField
			End Get
			Set
				Me.initgPtyField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Dbtr() As Party40Choice
			Get
				Return Me.dbtrField
			End Get
			Set
				Me.dbtrField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property DbtrAcct() As CashAccount40
			Get
				Return Me.dbtrAcctField
			End Get
			Set
				Me.dbtrAcctField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property UltmtDbtr() As Party40Choice
			Get
				Return Me.ultmtDbtrField
			End Get
			Set
				Me.ultmtDbtrField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Cdtr() As Party40Choice
			Get
				Return Me.cdtrField
			End Get
			Set
				Me.cdtrField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CdtrAcct() As CashAccount40
			Get
				Return Me.cdtrAcctField
			End Get
			Set
				Me.cdtrAcctField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property UltmtCdtr() As Party40Choice
			Get
				Return Me.ultmtCdtrField
			End Get
			Set
				Me.ultmtCdtrField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property TradgPty() As Party40Choice
			Get
				Return Me.tradgPtyField
			End Get
			Set
				Me.tradgPtyField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Prtry")>  _
		Public Property Prtry() As ProprietaryParty5()
			Get
				' Returns the stored array without copying. Changing an item through this
				' reference changes what will later be serialized.
				Return Me.prtryField
			End Get
			Set
				Me.prtryField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class ProprietaryReference1
		
		''' <summary>
		''' Tp and Ref are plain strings with no length or format check. An empty string is written
		''' as an empty element, while Nothing leaves the element out.
		''' </summary>
		Private tpField As String
		
		Private refField As String
		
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
		Public Property Ref() As String
			Get
				Return Me.refField
			End Get
			Set
				Me.refField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class TransactionReferences6
		
		''' <summary>
		''' All fourteen identifier fields of this class are independent optional strings. The code
		''' requires none of them, and each one left Nothing is simply not written.
		''' </summary>
		Private msgIdField As String
		
		Private acctSvcrRefField As String
		
		Private pmtInfIdField As String
		
		Private instrIdField As String
		
		Private endToEndIdField As String
		
		''' <summary>
		''' Stored as plain text, so no format is enforced. Any string assigned here is written
		''' unchanged.
		''' </summary>
		Private uETRField As String
		
		Private txIdField As String
		
		Private mndtIdField As String
		
		Private chqNbField As String
		
		Private clrSysRefField As String
		
		Private acctOwnrTxIdField As String
		
		Private acctSvcrTxIdField As String
		
		Private mktInfrstrctrTxIdField As String
		
		Private prcgIdField As String
		
		''' <summary>
		''' Holds additional references as repeated Prtry elements, one per ProprietaryReference1 in
		''' the array. Nothing or a zero-length array emits none.
		''' </summary>
		Private prtryField() As ProprietaryReference1
		
		'''<remarks/>
		Public Property MsgId() As String
			Get
				Return Me.msgIdField
			End Get
			Set
				Me.msgIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property AcctSvcrRef() As String
			Get
				Return Me.acctSvcrRefField
			End Get
			Set
				Me.acctSvcrRefField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property PmtInfId() As String
			Get
				Return Me.pmtInfIdField
			End Get
			Set
				Me.pmtInfIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property InstrId() As String
			Get
				Return Me.instrIdField
			End Get
			Set
				Me.instrIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property EndToEndId() As String
			Get
				Return Me.endToEndIdField
			End Get
			Set
				Me.endToEndIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property UETR() As String
			Get
				Return Me.uETRField
			End Get
			Set
				Me.uETRField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property TxId() As String
			Get
				Return Me.txIdField
			End Get
			Set
				Me.txIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property MndtId() As String
			Get
				Return Me.mndtIdField
			End Get
			Set
				Me.mndtIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property ChqNb() As String
			Get
				Return Me.chqNbField
			End Get
			Set
				Me.chqNbField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property ClrSysRef() As String
			Get
				Return Me.clrSysRefField
			End Get
			Set
				Me.clrSysRefField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property AcctOwnrTxId() As String
			Get
				Return Me.acctOwnrTxIdField
			End Get
			Set
				Me.acctOwnrTxIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property AcctSvcrTxId() As String
			Get
				Return Me.acctSvcrTxIdField
			End Get
			Set
				Me.acctSvcrTxIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property MktInfrstrctrTxId() As String
			Get
				Return Me.mktInfrstrctrTxIdField
			End Get
			Set
				Me.mktInfrstrctrTxIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property PrcgId() As String
			Get
				Return Me.prcgIdField
			End Get
			Set
				Me.prcgIdField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Prtry")>  _
		Public Property Prtry() As ProprietaryReference1()
			Get
				' Hands out the live array. To add or remove entries, build a new array and assign
				' it through the setter, because arrays cannot grow in place.
				Return Me.prtryField
			End Get
			Set
				Me.prtryField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class EntryTransaction12
		
		''' <summary>
		''' Most fields in this class are references to other classes in this file. Each one left
		''' Nothing omits its element, so a minimal entry can carry just Refs and Amt.
		''' </summary>
		Private refsField As TransactionReferences6
		
		Private amtField As ActiveOrHistoricCurrencyAndAmount
		
		''' <summary>
		''' CreditDebitCode is a value type, so this field can never be Nothing. An unset field
		''' still holds the enum's default value, which is why the flag below decides whether it is
		''' written.
		''' </summary>
		Private cdtDbtIndField As CreditDebitCode
		
		''' <summary>
		''' Must be set True together with CdtDbtInd, or the indicator is dropped from the XML.
		''' After deserialization it is True only when the element was actually present.
		''' </summary>
		Private cdtDbtIndFieldSpecified As Boolean
		
		Private amtDtlsField As AmountAndCurrencyExchange3
		
		''' <summary>
		''' Zero or more CashAvailability1 records, written as repeated Avlbty elements with no
		''' wrapper.
		''' </summary>
		Private avlbtyField() As CashAvailability1
		
		Private bkTxCdField As BankTransactionCodeStructure4
		
		Private chrgsField As Charges6
		
		Private intrstField As TransactionInterest4
		
		Private rltdPtiesField As TransactionParties9
		
		Private rltdAgtsField As TransactionAgents5
		
		Private lclInstrmField As LocalInstrument2Choice
		
		Private pmtTpInfField As PaymentTypeInformation27
		
		Private purpField As Purpose2Choice
		
		''' <summary>
		''' RltdRmtInf, RltdQties, CshDpst and SplmtryData follow the same flat-array pattern as
		''' Avlbty. Each array item becomes one element named after the property, and a Nothing
		''' array writes none.
		''' </summary>
		Private rltdRmtInfField() As RemittanceLocation7
		
		Private rmtInfField As RemittanceInformation21
		
		Private rltdDtsField As TransactionDates3
		
		Private rltdPricField As TransactionPrice4Choice
		
		Private rltdQtiesField() As TransactionQuantities3Choice
		
		Private finInstrmIdField As SecurityIdentification19
		
		Private taxField As TaxInformation10
		
		Private rtrInfField As PaymentReturnReason5
		
		Private corpActnField As CorporateAction9
		
		Private sfkpgAcctField As SecuritiesAccount19
		
		Private cshDpstField() As CashDeposit1
		
		Private cardTxField As CardTransaction18
		
		''' <summary>
		''' Free text held as one string. The code sets no limit on its length or content.
		''' </summary>
		Private addtlTxInfField As String
		
		Private splmtryDataField() As SupplementaryData1
		
		'''<remarks/>
		Public Property Refs() As TransactionReferences6
			Get
				Return Me.refsField
			End Get
			Set
				Me.refsField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CdtDbtInd() As CreditDebitCode
			Get
				' Returns the enum's default value even when no indicator was present in the XML,
				' so check CdtDbtIndSpecified before relying on it.
				Return Me.cdtDbtIndField
			End Get
			Set
				Me.cdtDbtIndField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property CdtDbtIndSpecified() As Boolean
			Get
				' XmlIgnore keeps this flag out of the XML itself. XmlSerializer links it to
				' CdtDbtInd purely through the name pattern of property name plus Specified, so
				' renaming either property breaks the link.
				Return Me.cdtDbtIndFieldSpecified
			End Get
			Set
				Me.cdtDbtIndFieldSpecified = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property AmtDtls() As AmountAndCurrencyExchange3
			Get
				Return Me.amtDtlsField
			End Get
			Set
				Me.amtDtlsField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Avlbty")>  _
		Public Property Avlbty() As CashAvailability1()
			Get
				Return Me.avlbtyField
			End Get
			Set
				Me.avlbtyField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property BkTxCd() As BankTransactionCodeStructure4
			Get
				Return Me.bkTxCdField
			End Get
			Set
				Me.bkTxCdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Chrgs() As Charges6
			Get
				Return Me.chrgsField
			End Get
			Set
				Me.chrgsField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Intrst() As TransactionInterest4
			Get
				Return Me.intrstField
			End Get
			Set
				Me.intrstField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property RltdPties() As TransactionParties9
			Get
				Return Me.rltdPtiesField
			End Get
			Set
				Me.rltdPtiesField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property RltdAgts() As TransactionAgents5
			Get
				Return Me.rltdAgtsField
			End Get
			Set
				Me.rltdAgtsField = value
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
		Public Property PmtTpInf() As PaymentTypeInformation27
			Get
				Return Me.pmtTpInfField
			End Get
			Set
				Me.pmtTpInfField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Purp() As Purpose2Choice
			Get
				Return Me.purpField
			End Get
			Set
				Me.purpField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("RltdRmtInf")>  _
		Public Property RltdRmtInf() As RemittanceLocation7()
			Get
				Return Me.rltdRmtInfField
			End Get
			Set
				Me.rltdRmtInfField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property RmtInf() As RemittanceInformation21
			Get
				Return Me.rmtInfField
			End Get
			Set
				Me.rmtInfField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property RltdDts() As TransactionDates3
			Get
				Return Me.rltdDtsField
			End Get
			Set
				Me.rltdDtsField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property RltdPric() As TransactionPrice4Choice
			Get
				Return Me.rltdPricField
			End Get
			Set
				Me.rltdPricField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("RltdQties")>  _
		Public Property RltdQties() As TransactionQuantities3Choice()
			Get
				Return Me.rltdQtiesField
			End Get
			Set
				Me.rltdQtiesField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property FinInstrmId() As SecurityIdentification19
			Get
				Return Me.finInstrmIdField
			End Get
			Set
				Me.finInstrmIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Tax() As TaxInformation10
			Get
				Return Me.taxField
			End Get
			Set
				Me.taxField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property RtrInf() As PaymentReturnReason5
			Get
				Return Me.rtrInfField
			End Get
			Set
				Me.rtrInfField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CorpActn() As CorporateAction9
			Get
				Return Me.corpActnField
			End Get
			Set
				Me.corpActnField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property SfkpgAcct() As SecuritiesAccount19
			Get
				Return Me.sfkpgAcctField
			End Get
			Set
				Me.sfkpgAcctField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("CshDpst")>  _
		Public Property CshDpst() As CashDeposit1()
			Get
				Return Me.cshDpstField
			End Get
			Set
				Me.cshDpstField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CardTx() As CardTransaction18
			Get
				Return Me.cardTxField
			End Get
			Set
				Me.cardTxField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property AddtlTxInf() As String
			Get
				Return Me.addtlTxInfField
			End Get
			Set
				Me.addtlTxInfField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("SplmtryData")>  _
		Public Property SplmtryData() As SupplementaryData1()
			Get
				Return Me.splmtryDataField
			End Get
			Set
				Me.splmtryDataField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class AmountAndCurrencyExchange3
		
		''' <summary>
		''' The four fixed amount slots share the AmountAndCurrencyExchangeDetails3 shape, which is
		''' an amount plus an optional exchange. Any of the four can be Nothing independently of the
		''' others.
		''' </summary>
		Private instdAmtField As AmountAndCurrencyExchangeDetails3
		
		Private txAmtField As AmountAndCurrencyExchangeDetails3
		
		Private cntrValAmtField As AmountAndCurrencyExchangeDetails3
		
		Private anncdPstngAmtField As AmountAndCurrencyExchangeDetails3
		
		''' <summary>
		''' Amounts that do not fit the four fixed slots go here. Each is an
		''' AmountAndCurrencyExchangeDetails4, which adds a Tp label to the amount and exchange, and
		''' each is written as its own PrtryAmt element.
		''' </summary>
		Private prtryAmtField() As AmountAndCurrencyExchangeDetails4
		
		'''<remarks/>
		Public Property InstdAmt() As AmountAndCurrencyExchangeDetails3
			Get
				Return Me.instdAmtField
			End Get
			Set
				Me.instdAmtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property TxAmt() As AmountAndCurrencyExchangeDetails3
			Get
				Return Me.txAmtField
			End Get
			Set
				Me.txAmtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CntrValAmt() As AmountAndCurrencyExchangeDetails3
			Get
				Return Me.cntrValAmtField
			End Get
			Set
				Me.cntrValAmtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property AnncdPstngAmt() As AmountAndCurrencyExchangeDetails3
			Get
				Return Me.anncdPstngAmtField
			End Get
			Set
				Me.anncdPstngAmtField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("PrtryAmt")>  _
		Public Property PrtryAmt() As AmountAndCurrencyExchangeDetails4()
			Get
				Return Me.prtryAmtField
			End Get
			Set
				Me.prtryAmtField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class AmountAndCurrencyExchangeDetails3
		
		''' <summary>
		''' The amount and the exchange behind it travel together. When CcyXchg is Nothing, no
		''' conversion data is written for this amount.
		''' </summary>
		Private amtField As ActiveOrHistoricCurrencyAndAmount
		
		Private ccyXchgField As CurrencyExchange5
		
		'''<remarks/>
		Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CcyXchg() As CurrencyExchange5
			Get
				Return Me.ccyXchgField
			End Get
			Set
				Me.ccyXchgField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class CurrencyExchange5
		
		''' <summary>
		''' SrcCcy, TrgtCcy and UnitCcy are kept as strings, with no check on their length, case or
		''' whether they differ from each other.
		''' </summary>
		Private srcCcyField As String
		
		Private trgtCcyField As String
		
		Private unitCcyField As String
		
		''' <summary>
		''' Decimal has no Specified partner here, so the rate is always written. If it was never
		''' set, it goes out as 0.
		''' </summary>
		Private xchgRateField As Decimal
		
		Private ctrctIdField As String
		
		''' <summary>
		''' Date without a DataType override, so XmlSerializer writes both the date and the time of
		''' day as xs:dateTime. ActlDt further down differs: it keeps only the date.
		''' </summary>
		Private qtnDtField As Date
		
		''' <summary>
		''' QtnDt is written only when this flag is True. After reading, it tells whether a quote
		''' date was present, because an absent date leaves QtnDt at Date.MinValue.
		''' </summary>
		Private qtnDtFieldSpecified As Boolean
		
		'''<remarks/>
		Public Property SrcCcy() As String
			Get
				Return Me.srcCcyField
			End Get
			Set
				Me.srcCcyField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property TrgtCcy() As String
			Get
				Return Me.trgtCcyField
			End Get
			Set
				Me.trgtCcyField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property UnitCcy() As String
			Get
				Return Me.unitCcyField
			End Get
			Set
				Me.unitCcyField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property XchgRate() As Decimal
			Get
				Return Me.xchgRateField
			End Get
			Set
				Me.xchgRateField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CtrctId() As String
			Get
				Return Me.ctrctIdField
			End Get
			Set
				Me.ctrctIdField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property QtnDt() As Date
			Get
				' Without QtnDtSpecified this value cannot be told apart from a missing date,
				' since both can read as Date.MinValue.
				Return Me.qtnDtField
			End Get
			Set
				Me.qtnDtField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property QtnDtSpecified() As Boolean
			Get
				Return Me.qtnDtFieldSpecified
			End Get
			Set
				Me.qtnDtFieldSpecified = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class AmountAndCurrencyExchangeDetails4
		
		''' <summary>
		''' A free-form label that distinguishes this proprietary amount from others in the same
		''' PrtryAmt array. Duplicate labels are not rejected.
		''' </summary>
		Private tpField As String
		
		Private amtField As ActiveOrHistoricCurrencyAndAmount
		
		Private ccyXchgField As CurrencyExchange5
		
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
		Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CcyXchg() As CurrencyExchange5
			Get
				Return Me.ccyXchgField
			End Get
			Set
				Me.ccyXchgField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class CashAvailability1
		
		''' <summary>
		''' Holds either an actual date or a number of days, selected through
		''' CashAvailabilityDate1Choice.
		''' </summary>
		Private dtField As CashAvailabilityDate1Choice
		
		Private amtField As ActiveOrHistoricCurrencyAndAmount
		
		''' <summary>
		''' Unlike in EntryTransaction12, there is no Specified flag here. The indicator is always
		''' written, and an unset value goes out as the enum's default.
		''' </summary>
		Private cdtDbtIndField As CreditDebitCode
		
		'''<remarks/>
		Public Property Dt() As CashAvailabilityDate1Choice
			Get
				Return Me.dtField
			End Get
			Set
				Me.dtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CdtDbtInd() As CreditDebitCode
			Get
				Return Me.cdtDbtIndField
			End Get
			Set
				Me.cdtDbtIndField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class CashAvailabilityDate1Choice
		
		''' <summary>
		''' A boxed Date becomes ActlDt and a String becomes NbOfDays. DataType date makes the
		''' serializer write only the calendar date, so any time of day on the Date is lost on a
		''' round trip. The day count is text, so values such as 2 and 02 are both kept exactly as
		''' given.
		''' </summary>
		Private itemField As Object
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("ActlDt", GetType(Date), DataType:="date"),  _
		 System.Xml.Serialization.XmlElementAttribute("NbOfDays", GetType(String))>  _
		Public Property Item() As Object
			Get
				Return Me.itemField
			End Get
			Set
				' Only Date and String are mapped. Assigning an Integer day count or a
				' DateTimeOffset is accepted here but fails at serialization.
				Me.itemField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class Charges6
		
		''' <summary>
		''' The overall charge and tax total is kept beside the individual records. The code does
		''' not check that the Rcrd amounts add up to it.
		''' </summary>
		Private ttlChrgsAndTaxAmtField As ActiveOrHistoricCurrencyAndAmount
		
		''' <summary>
		''' Each ChargesRecord3 in the array becomes one Rcrd element.
		''' </summary>
		Private rcrdField() As ChargesRecord3
		
		'''<remarks/>
		Public Property TtlChrgsAndTaxAmt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.ttlChrgsAndTaxAmtField
			End Get
			Set
				Me.ttlChrgsAndTaxAmtField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Rcrd")>  _
		Public Property Rcrd() As ChargesRecord3()
			Get
				Return Me.rcrdField
			End Get
			Set
				Me.rcrdField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class ChargesRecord3
		
		Private amtField As ActiveOrHistoricCurrencyAndAmount
		
		Private cdtDbtIndField As CreditDebitCode
		
		''' <summary>
		''' Each Specified flag in this class guards the value-type field declared just above it.
		''' CdtDbtInd, ChrgInclInd, Rate and Br are emitted only when their own flag is True.
		''' </summary>
		Private cdtDbtIndFieldSpecified As Boolean
		
		''' <summary>
		''' A Boolean cannot signal absence. With ChrgInclIndSpecified False nothing is written;
		''' with it True the element is written as true or false.
		''' </summary>
		Private chrgInclIndField As Boolean
		
		Private chrgInclIndFieldSpecified As Boolean
		
		Private tpField As ChargeType3Choice
		
		''' <summary>
		''' A Decimal rate with its own presence flag. Setting Rate to 0 with RateSpecified True
		''' writes an element with 0, which differs from leaving the rate out.
		''' </summary>
		Private rateField As Decimal
		
		Private rateFieldSpecified As Boolean
		
		''' <summary>
		''' A value of the ChargeBearerType1Code enum, written only when BrSpecified is True.
		''' Otherwise its default value is silently skipped.
		''' </summary>
		Private brField As ChargeBearerType1Code
		
		Private brFieldSpecified As Boolean
		
		''' <summary>
		''' The same type as the Agt alternative of Party40Choice. Here, though, it is a fixed
		''' element rather than one branch of a choice.
		''' </summary>
		Private agtField As BranchAndFinancialInstitutionIdentification6
		
		''' <summary>
		''' TaxCharges2 is also used by InterestRecord2. Any change to that class alters both charge
		''' records and interest records.
		''' </summary>
		Private taxField As TaxCharges2
		
		'''<remarks/>
		Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CdtDbtInd() As CreditDebitCode
			Get
				Return Me.cdtDbtIndField
			End Get
			Set
				Me.cdtDbtIndField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property CdtDbtIndSpecified() As Boolean
			Get
				Return Me.cdtDbtIndFieldSpecified
			End Get
			Set
				Me.cdtDbtIndFieldSpecified = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property ChrgInclInd() As Boolean
			Get
				' Returns False both when the XML said false and when the element was missing.
				' ChrgInclIndSpecified tells the two cases apart.
				Return Me.chrgInclIndField
			End Get
			Set
				Me.chrgInclIndField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property ChrgInclIndSpecified() As Boolean
			Get
				Return Me.chrgInclIndFieldSpecified
			End Get
			Set
				Me.chrgInclIndFieldSpecified = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Tp() As ChargeType3Choice
			Get
				Return Me.tpField
			End Get
			Set
				Me.tpField = value
			End Set
		End Property
		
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
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property RateSpecified() As Boolean
			Get
				Return Me.rateFieldSpecified
			End Get
			Set
				Me.rateFieldSpecified = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Br() As ChargeBearerType1Code
			Get
				Return Me.brField
			End Get
			Set
				Me.brField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property BrSpecified() As Boolean
			Get
				Return Me.brFieldSpecified
			End Get
			Set
				Me.brFieldSpecified = value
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
		
		'''<remarks/>
		Public Property Tax() As TaxCharges2
			Get
				Return Me.taxField
			End Get
			Set
				Me.taxField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class ChargeType3Choice
		
		''' <summary>
		''' A String becomes Cd and a GenericIdentification3 becomes Prtry. Because Cd is plain text
		''' here, its value is not checked against any list, unlike the enum-typed Cd of
		''' InterestType1Choice.
		''' </summary>
		Private itemField As Object
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),  _
		 System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(GenericIdentification3))>  _
		Public Property Item() As Object
			Get
				Return Me.itemField
			End Get
			Set
				Me.itemField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class GenericIdentification3
		
		''' <summary>
		''' Id and Issr are plain strings. Leaving Issr Nothing omits it, and Id is not required by
		''' the code either.
		''' </summary>
		Private idField As String
		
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
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class TaxCharges2
		
		''' <summary>
		''' Id, Rate and Amt describe one tax. Only Rate needs a presence flag, because Id and Amt
		''' are references that can simply be Nothing.
		''' </summary>
		Private idField As String
		
		Private rateField As Decimal
		
		''' <summary>
		''' Rate is written only when this flag is True, so a zero rate and a missing rate stay
		''' distinguishable.
		''' </summary>
		Private rateFieldSpecified As Boolean
		
		Private amtField As ActiveOrHistoricCurrencyAndAmount
		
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
		Public Property Rate() As Decimal
			Get
				Return Me.rateField
			End Get
			Set
				Me.rateField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property RateSpecified() As Boolean
			Get
				Return Me.rateFieldSpecified
			End Get
			Set
				Me.rateFieldSpecified = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class TransactionInterest4
		
		''' <summary>
		''' Mirrors Charges6: a total plus repeated Rcrd elements, here of InterestRecord2. Nothing
		''' checks that the total and the records agree.
		''' </summary>
		Private ttlIntrstAndTaxAmtField As ActiveOrHistoricCurrencyAndAmount
		
		Private rcrdField() As InterestRecord2
		
		'''<remarks/>
		Public Property TtlIntrstAndTaxAmt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.ttlIntrstAndTaxAmtField
			End Get
			Set
				Me.ttlIntrstAndTaxAmtField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Rcrd")>  _
		Public Property Rcrd() As InterestRecord2()
			Get
				Return Me.rcrdField
			End Get
			Set
				Me.rcrdField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class InterestRecord2
		
		Private amtField As ActiveOrHistoricCurrencyAndAmount
		
		''' <summary>
		''' There is no Specified partner, so the credit/debit indicator is always written for every
		''' interest record, even if it was never set.
		''' </summary>
		Private cdtDbtIndField As CreditDebitCode
		
		Private tpField As InterestType1Choice
		
		Private rateField As Rate4
		
		Private frToDtField As DateTimePeriod1
		
		''' <summary>
		''' A free-text reason with no format or length rule.
		''' </summary>
		Private rsnField As String
		
		Private taxField As TaxCharges2
		
		'''<remarks/>
		Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CdtDbtInd() As CreditDebitCode
			Get
				Return Me.cdtDbtIndField
			End Get
			Set
				Me.cdtDbtIndField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Tp() As InterestType1Choice
			Get
				Return Me.tpField
			End Get
			Set
				Me.tpField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Rate() As Rate4
			Get
				Return Me.rateField
			End Get
			Set
				Me.rateField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property FrToDt() As DateTimePeriod1
			Get
				Return Me.frToDtField
			End Get
			Set
				Me.frToDtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Rsn() As String
			Get
				Return Me.rsnField
			End Get
			Set
				Me.rsnField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Tax() As TaxCharges2
			Get
				Return Me.taxField
			End Get
			Set
				Me.taxField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class InterestType1Choice
		
		''' <summary>
		''' A value of the InterestType1Code enum becomes Cd, and a String becomes Prtry. The enum
		''' is stored boxed in the Object and written as its XML name. When reading, an unrecognised
		''' Cd value fails deserialization, whereas any text is accepted under Prtry.
		''' </summary>
		Private itemField As Object
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Cd", GetType(InterestType1Code)),  _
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
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class Rate4
		
		''' <summary>
		''' Pairs a rate kind from RateType4Choice with an optional amount range that the rate
		''' applies to. Either part can be Nothing.
		''' </summary>
		Private tpField As RateType4Choice
		
		Private vldtyRgField As ActiveOrHistoricCurrencyAndAmountRange2
		
		'''<remarks/>
		Public Property Tp() As RateType4Choice
			Get
				Return Me.tpField
			End Get
			Set
				Me.tpField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property VldtyRg() As ActiveOrHistoricCurrencyAndAmountRange2
			Get
				Return Me.vldtyRgField
			End Get
			Set
				Me.vldtyRgField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class RateType4Choice
		
		''' <summary>
		''' Only a boxed Decimal maps to Pctg, and only a String maps to Othr. For example, Item =
		''' 2.5D is written as a Pctg element with text 2.5. Item = 2.5 is a Double and makes
		''' serialization throw.
		''' </summary>
		Private itemField As Object
		
		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("Othr", GetType(String)),  _
		 System.Xml.Serialization.XmlElementAttribute("Pctg", GetType(Decimal))>  _
		Public Property Item() As Object
			Get
				Return Me.itemField
			End Get
			Set
				Me.itemField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<Serializable(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")>  _
	Public Class ActiveOrHistoricCurrencyAndAmountRange2
		
		''' <summary>
		''' The range bounds come from ImpliedCurrencyAmountRange1Choice, while the currency sits
		''' separately in Ccy. No XmlAttributeAttribute is applied, so Ccy is a child element, not
		''' an attribute.
		''' </summary>
		Private amtField As ImpliedCurrencyAmountRange1Choice
		
		Private cdtDbtIndField As CreditDebitCode
		
		''' <summary>
		''' Guards CdtDbtInd in the same way as in EntryTransaction12. Leave it False to omit the
		''' indicator from the range.
		''' </summary>
		Private cdtDbtIndFieldSpecified As Boolean
		
		''' <summary>
		''' A plain string with no check on its form. Nothing leaves the Ccy element out, so the
		''' range can appear without a currency.
		''' </summary>
		Private ccyField As String
		
		'''<remarks/>
		Public Property Amt() As ImpliedCurrencyAmountRange1Choice
			Get
				Return Me.amtField
			End Get
			Set
				Me.amtField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property CdtDbtInd() As CreditDebitCode
			Get
				Return Me.cdtDbtIndField
			End Get
			Set
				Me.cdtDbtIndField = value
			End Set
		End Property
		
		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>  _
		Public Property CdtDbtIndSpecified() As Boolean
			Get
				Return Me.cdtDbtIndFieldSpecified
			End Get
			Set
				Me.cdtDbtIndFieldSpecified = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Ccy() As String
			Get
				Return Me.ccyField
			End Get
			Set
				Me.ccyField = value
			End Set
		End Property
	End Class
End Namespace
