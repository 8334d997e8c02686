Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Serialization

' Types of the customs message BG415A that BG415A.vb refers to and does not declare, in the same
' xsd.exe 4.8 form: anonymous types named after their path, every leaf a text element, every
' child group a repeated element without a wrapper.
'
' One copy of the GOODITEM subtree is built: this one. The older generation in
' CustomsDeclarations\Werteliste415B.Designer.vb (xsd 4.6) stays out of the build; its commodity
' CLASSIFICATION and GOODSMEASURE, which this message uses too, stand at the end of this file.

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415ALODGINGOFFICE

    ''' <summary>
    ''' Reference number of the customs office where the declaration is lodged. Text as given.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ReferenceNumber() As String
        Get
            ' The getter returns the stored string unchanged. While it is Nothing, XmlSerializer
            ' writes no ReferenceNumber element, and reading a message without one leaves it
            ' Nothing.
            Return Me.referenceNumberField
        End Get
        Set
            Me.referenceNumberField = value
        End Set
    End Property

    ''' <summary>
    ''' No initial value is assigned, so a new instance starts with Nothing and contributes no
    ''' element until a caller sets it.
    ''' </summary>
    Private referenceNumberField As String

End Class

''' <summary>
''' ADDRESS is declared once as a global element and referred to by the exporter, the importer and
''' the location of goods, so the class has no path prefix and carries its own XmlRoot. The
''' properties that use it name the element "ADDRESS" and give no Form setting (see BG415AEXPORTER).
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class ADDRESS

    ''' <summary>
    ''' Unqualified form writes StreetAndNumber without a namespace prefix. An empty string is still
    ''' written, as an empty element, while Nothing writes no element at all.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property StreetAndNumber() As String
        Get
            Return Me.streetAndNumberField
        End Get
        Set
            Me.streetAndNumberField = value
        End Set
    End Property

    Private streetAndNumberField As String

    ''' <summary>
    ''' Postcode is text, so a code with leading zeros or letters is kept exactly as set, for
    ''' example "0123" stays "0123".
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Postcode() As String
        Get
            Return Me.postcodeField
        End Get
        Set
            Me.postcodeField = value
        End Set
    End Property

    Private postcodeField As String

    ''' <summary>
    ''' The class does no validation of its own, so City, Postcode and StreetAndNumber are written
    ''' in whatever combination the caller sets.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property City() As String
        Get
            Return Me.cityField
        End Get
        Set
            Me.cityField = value
        End Set
    End Property

    Private cityField As String

    ''' <summary>
    ''' Text as given. Nothing checks it against a country list.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CountryCode() As String
        Get
            Return Me.countryCodeField
        End Get
        Set
            Me.countryCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for CountryCode. Like every field in this class it starts as Nothing, so an
    ''' unset country writes no CountryCode element.
    ''' </summary>
    Private countryCodeField As String

End Class

''' <summary>
''' The importer of the shipment. It holds a name and a list of addresses, and each of the two is
''' left out of the XML while it is Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTIMPORTER

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property

    Private nameField As String

    ''' <summary>
    ''' The same global ADDRESS element as on the exporter, so it has no Form setting either.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ADDRESS")> _
    Public Property ADDRESS() As ADDRESS()
        Get
            ' Returns the array itself, so changes a caller makes to its entries appear in the
            ' next serialization without the property being set again.
            Return Me.aDDRESSField
        End Get
        Set
            Me.aDDRESSField = value
        End Set
    End Property

    ''' <summary>
    ''' Each entry becomes one ADDRESS element directly under the importer, with no wrapper. Nothing
    ''' or an empty array writes no ADDRESS element, and reading collects every ADDRESS element
    ''' found into a new array.
    ''' </summary>
    Private aDDRESSField() As ADDRESS

End Class

''' <summary>
''' Delivery terms of the shipment, kept as two text elements with no check on the code or the
''' place.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTDeliveryTerms

    ''' <summary>
    ''' The lower-case first letter is part of the element name and must stay so.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property incotermCode() As String
        Get
            Return Me.incotermCodeField
        End Get
        Set
            Me.incotermCodeField = value
        End Set
    End Property

    Private incotermCodeField As String

    ''' <summary>
    ''' No ElementName is given, so the element name is the property name as written, and renaming
    ''' location renames the element in the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property location() As String
        Get
            Return Me.locationField
        End Get
        Set
            Me.locationField = value
        End Set
    End Property

    Private locationField As String

End Class

''' <summary>
''' A document the shipment refers back to. Its three members share their names and text type with
''' the supporting, transport and additional-reference classes, but each is a separate class, so an
''' instance of one cannot be assigned where another is expected.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTPreviousDocument

    ''' <summary>
    ''' sequenceNumber is text, so the serializer does not check that it is numeric or unique within
    ''' the list it belongs to.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property sequenceNumber() As String
        Get
            Return Me.sequenceNumberField
        End Get
        Set
            Me.sequenceNumberField = value
        End Set
    End Property

    Private sequenceNumberField As String

    ''' <summary>
    ''' Escaped as [type] only in Visual Basic. The element is written as type.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property [type]() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property

    Private typeField As String

    ''' <summary>
    ''' referenceNumber is written as set, and Nothing leaves the element out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property referenceNumber() As String
        Get
            Return Me.referenceNumberField
        End Get
        Set
            Me.referenceNumberField = value
        End Set
    End Property

    Private referenceNumberField As String

End Class

''' <summary>
''' The commodity of a goods item. Its members follow the COMMODITY of the older generation
''' (Werteliste415B.Designer.vb), so both write the same child elements. Visual Basic does not
''' tell this name from CustomsDeclarations.BG415AGOODSSHIPMENTGOODITEMCOMMODITY, but inside
''' Namespace CustomsDeclarations that one is found first, so the two do not collide.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCommodity

    ''' <summary>
    ''' GoodDescription is free text. Characters such as &lt; and &amp; are escaped by the
    ''' serializer when written and restored when read.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property GoodDescription() As String
        Get
            Return Me.goodDescriptionField
        End Get
        Set
            Me.goodDescriptionField = value
        End Set
    End Property

    Private goodDescriptionField As String

    ''' <summary>
    ''' The classification class of the older generation, declared in Werteliste415B.Designer.vb and
    ''' used here rather than declared a second time. Its CommodityCode is a number there, so a code
    ''' with leading zeros loses them when written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CLASSIFICATION", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CLASSIFICATION() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATION()
        Get
            Return Me.cLASSIFICATIONField
        End Get
        Set
            Me.cLASSIFICATIONField = value
        End Set
    End Property

    ''' <summary>
    ''' One CLASSIFICATION element per entry, with no wrapper. Each entry always writes
    ''' CommodityCode and TaricCode, even when both hold 0, because they are value types with no
    ''' Specified flag.
    ''' </summary>
    Private cLASSIFICATIONField() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATION

    <System.Xml.Serialization.XmlElementAttribute("DUTYTAXFEE", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DUTYTAXFEE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYDUTYTAXFEE()
        Get
            Return Me.dUTYTAXFEEField
        End Get
        Set
            Me.dUTYTAXFEEField = value
        End Set
    End Property

    ''' <summary>
    ''' DUTYTAXFEE entries are written as sibling DUTYTAXFEE elements, one per array entry. Nothing
    ''' or an empty array writes none.
    ''' </summary>
    Private dUTYTAXFEEField() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYDUTYTAXFEE

    ''' <summary>
    ''' The goods measure class of the older generation (Werteliste415B.Designer.vb). Its masses are
    ''' Decimal and are always written, SupplementaryUnits only when SupplementaryUnitsSpecified is True.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GOODSMEASURE", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property GOODSMEASURE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYGOODSMEASURE()
        Get
            Return Me.gOODSMEASUREField
        End Get
        Set
            Me.gOODSMEASUREField = value
        End Set
    End Property

    ''' <summary>
    ''' One GOODSMEASURE element per entry. A mass left at 0 in an entry is still written as 0, not
    ''' left out.
    ''' </summary>
    Private gOODSMEASUREField() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYGOODSMEASURE

    <System.Xml.Serialization.XmlElementAttribute("INVOICELINE", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property INVOICELINE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYINVOICELINE()
        Get
            Return Me.iNVOICELINEField
        End Get
        Set
            Me.iNVOICELINEField = value
        End Set
    End Property

    ''' <summary>
    ''' INVOICELINE follows the same flat repetition. A commodity with Nothing here writes no
    ''' invoice line at all.
    ''' </summary>
    Private iNVOICELINEField() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYINVOICELINE

End Class

''' <summary>
''' One duty, tax or fee of a commodity. Amounts and rates are text, written as set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYDUTYTAXFEE

    ''' <summary>
    ''' TaxType is a code kept as text. The class does not restrict it to any list of values.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TaxType() As String
        Get
            Return Me.taxTypeField
        End Get
        Set
            Me.taxTypeField = value
        End Set
    End Property

    Private taxTypeField As String

    ''' <summary>
    ''' TaxBase is written character for character, so the caller chooses the digits and separator.
    ''' For example, "1234.50" stays "1234.50" and is never shortened to "1234.5".
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TaxBase() As String
        Get
            Return Me.taxBaseField
        End Get
        Set
            Me.taxBaseField = value
        End Set
    End Property

    Private taxBaseField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TaxRate() As String
        Get
            Return Me.taxRateField
        End Get
        Set
            Me.taxRateField = value
        End Set
    End Property

    Private taxRateField As String

    ''' <summary>
    ''' PayableTaxAmount is not computed from TaxBase and TaxRate in this class, so a caller that
    ''' changes either must set it as well.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property PayableTaxAmount() As String
        Get
            Return Me.payableTaxAmountField
        End Get
        Set
            Me.payableTaxAmountField = value
        End Set
    End Property

    Private payableTaxAmountField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MethodOfPayment() As String
        Get
            Return Me.methodOfPaymentField
        End Get
        Set
            Me.methodOfPaymentField = value
        End Set
    End Property

    Private methodOfPaymentField As String

End Class

''' <summary>
''' Text only. ItemAmountInvoiced is not summed into DECHEA.TotalAmountInvoiced.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYINVOICELINE

    ''' <summary>
    ''' As text, ItemAmountInvoiced keeps trailing zeros, so "100.00" is written as "100.00".
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ItemAmountInvoiced() As String
        Get
            Return Me.itemAmountInvoicedField
        End Get
        Set
            Me.itemAmountInvoicedField = value
        End Set
    End Property

    Private itemAmountInvoicedField As String

    ''' <summary>
    ''' InvoiceCurrency is a separate text value, and the class does not tie it to any other
    ''' currency in the message.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property InvoiceCurrency() As String
        Get
            Return Me.invoiceCurrencyField
        End Get
        Set
            Me.invoiceCurrencyField = value
        End Set
    End Property

    Private invoiceCurrencyField As String

End Class

''' <summary>
''' One additional TARIC code of a classification. CLASSIFICATION holds a list of these, one element
''' per entry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDTARICCODE

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TaricAdditionalCode() As String
        Get
            Return Me.taricAdditionalCodeField
        End Get
        Set
            Me.taricAdditionalCodeField = value
        End Set
    End Property

    Private taricAdditionalCodeField As String

End Class

''' <summary>
''' The national additional code. CLASSIFICATION holds at most one of these, as a single element
''' rather than a list.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDCOMMODITYCODE

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property NationalAdditionalCode() As String
        Get
            Return Me.nationalAdditionalCodeField
        End Get
        Set
            Me.nationalAdditionalCodeField = value
        End Set
    End Property

    Private nationalAdditionalCodeField As String

End Class

''' <summary>
''' Customs valuation of a goods item, with the method and the indicators kept as text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCUSTOMSVALUATION

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ValuationMethod() As String
        Get
            Return Me.valuationMethodField
        End Get
        Set
            Me.valuationMethodField = value
        End Set
    End Property

    Private valuationMethodField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ValuationIndicators() As String
        Get
            Return Me.valuationIndicatorsField
        End Get
        Set
            Me.valuationIndicatorsField = value
        End Set
    End Property

    Private valuationIndicatorsField As String

End Class

''' <summary>
''' The customs procedure codes of a goods item, the requested one and the previous one.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMProcedure

    ''' <summary>
    ''' The lower-case first letter is part of the element name and must stay so.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property requestedProcedure() As String
        Get
            Return Me.requestedProcedureField
        End Get
        Set
            Me.requestedProcedureField = value
        End Set
    End Property

    Private requestedProcedureField As String

    ''' <summary>
    ''' previousProcedure is optional in the written XML, and Nothing leaves it out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property previousProcedure() As String
        Get
            Return Me.previousProcedureField
        End Get
        Set
            Me.previousProcedureField = value
        End Set
    End Property

    Private previousProcedureField As String

End Class

''' <summary>
''' Used by both generations of GOODITEM: an array here, a single element in Werteliste415B.Designer.vb.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMORIGIN

    ''' <summary>
    ''' CountryOfOriginCode is text as given, with no check on its length or value.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CountryOfOriginCode() As String
        Get
            Return Me.countryOfOriginCodeField
        End Get
        Set
            Me.countryOfOriginCodeField = value
        End Set
    End Property

    Private countryOfOriginCodeField As String

End Class

''' <summary>
''' Used by both generations of GOODITEM: an array here, a single element in Werteliste415B.Designer.vb.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMPACKAGING

    ''' <summary>
    ''' KindOfPackages is a code kept as text.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property KindOfPackages() As String
        Get
            Return Me.kindOfPackagesField
        End Get
        Set
            Me.kindOfPackagesField = value
        End Set
    End Property

    Private kindOfPackagesField As String

    ''' <summary>
    ''' Text only. It is not summed into DECHEA.TotalPackages.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property NumberOfPackages() As String
        Get
            Return Me.numberOfPackagesField
        End Get
        Set
            Me.numberOfPackagesField = value
        End Set
    End Property

    Private numberOfPackagesField As String

    ''' <summary>
    ''' MarksNumbersOfPackages is free text. Line breaks and special characters inside it are kept
    ''' through a write and read.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MarksNumbersOfPackages() As String
        Get
            Return Me.marksNumbersOfPackagesField
        End Get
        Set
            Me.marksNumbersOfPackagesField = value
        End Set
    End Property

    Private marksNumbersOfPackagesField As String

End Class

''' <summary>
''' A supporting document of a goods item. Apart from the three members it shares with
''' PreviousDocument, it adds complementOfInformation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMSupportingDocument

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property sequenceNumber() As String
        Get
            Return Me.sequenceNumberField
        End Get
        Set
            Me.sequenceNumberField = value
        End Set
    End Property

    Private sequenceNumberField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property [type]() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property

    Private typeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property referenceNumber() As String
        Get
            Return Me.referenceNumberField
        End Get
        Set
            Me.referenceNumberField = value
        End Set
    End Property

    Private referenceNumberField As String

    ''' <summary>
    ''' complementOfInformation is written only while it is set, and Nothing leaves the element out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property complementOfInformation() As String
        Get
            Return Me.complementOfInformationField
        End Get
        Set
            Me.complementOfInformationField = value
        End Set
    End Property

    Private complementOfInformationField As String

End Class

''' <summary>
''' A transport document of a goods item, with the same three text members as PreviousDocument.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMTransportDocument

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property sequenceNumber() As String
        Get
            Return Me.sequenceNumberField
        End Get
        Set
            Me.sequenceNumberField = value
        End Set
    End Property

    Private sequenceNumberField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property [type]() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property

    Private typeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property referenceNumber() As String
        Get
            Return Me.referenceNumberField
        End Get
        Set
            Me.referenceNumberField = value
        End Set
    End Property

    Private referenceNumberField As String

End Class

''' <summary>
''' An additional reference of a goods item, with the same three text members.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMAdditionalReference

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property sequenceNumber() As String
        Get
            Return Me.sequenceNumberField
        End Get
        Set
            Me.sequenceNumberField = value
        End Set
    End Property

    Private sequenceNumberField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property [type]() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property

    Private typeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property referenceNumber() As String
        Get
            Return Me.referenceNumberField
        End Get
        Set
            Me.referenceNumberField = value
        End Set
    End Property

    Private referenceNumberField As String

End Class

''' <summary>
''' A valuation adjustment made of a code, an amount and a currency, all text. This class does not
''' add the amount into any valuation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMVALUATIONADJUSTMENT

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AdjustmentCode() As String
        Get
            Return Me.adjustmentCodeField
        End Get
        Set
            Me.adjustmentCodeField = value
        End Set
    End Property

    Private adjustmentCodeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AdjustmentAmount() As String
        Get
            Return Me.adjustmentAmountField
        End Get
        Set
            Me.adjustmentAmountField = value
        End Set
    End Property

    Private adjustmentAmountField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AdjustmentCurrency() As String
        Get
            Return Me.adjustmentCurrencyField
        End Get
        Set
            Me.adjustmentCurrencyField = value
        End Set
    End Property

    Private adjustmentCurrencyField As String

End Class

''' <summary>
''' The classification class uses the short attribute names made possible by the Imports. None of
''' its members has a Form setting, so its elements take the serializer's default form rather than
''' Unqualified.
''' </summary>
<Serializable(), _
 GeneratedCode("xsd", "4.6.1055.0"), _
 DebuggerStepThrough(), _
 DesignerCategory("code"), _
 XmlType(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATION
    ''' <summary>
    ''' Backing field for CommodityCode. Reading "0123" into it stores 123, which is then written
    ''' back as "123".
    ''' </summary>
    Private commodityCodeField As UInteger

    ''' <summary>
    ''' TaricCode is an Integer, so its range is that of Integer, negatives included. When never set
    ''' it holds 0, and 0 is written.
    ''' </summary>
    Private taricCodeField As Integer

    Private aDDTARICCODEField() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDTARICCODE

    Private aDDCOMMODITYCODEField As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDCOMMODITYCODE

    ''' <summary>
    ''' With no XmlElement attribute, the element is named CommodityCode after the property. Reading
    ''' a message whose CommodityCode is not a whole number in the UInteger range throws during
    ''' deserialization.
    ''' </summary>
    Public Property CommodityCode() As UInteger
        Get
            Return Me.commodityCodeField
        End Get
        Set(value As UInteger)
            Me.commodityCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' TaricCode is always written, because it is a value type without a Specified flag.
    ''' </summary>
    Public Property TaricCode() As Integer
        Get
            Return Me.taricCodeField
        End Get
        Set(value As Integer)
            Me.taricCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement on an array makes each entry a sibling ADDTARICCODE element. Without it, the
    ''' serializer would wrap the entries in one ADDTARICCODE element holding child items.
    ''' </summary>
    <XmlElementAttribute("ADDTARICCODE")>
    Public Property ADDTARICCODE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDTARICCODE()
        Get
            Return Me.aDDTARICCODEField
        End Get
        Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDTARICCODE())
            Me.aDDTARICCODEField = value
        End Set
    End Property

    ''' <summary>
    ''' A single object, not an array, so at most one ADDCOMMODITYCODE element is written, and only
    ''' while it is not Nothing.
    ''' </summary>
    Public Property ADDCOMMODITYCODE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDCOMMODITYCODE
        Get
            Return Me.aDDCOMMODITYCODEField
        End Get
        Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDCOMMODITYCODE)
            Me.aDDCOMMODITYCODEField = value
        End Set
    End Property
End Class

''' <summary>
''' Goods measure class in the same short attribute style. Its quantities are Decimal, so they are
''' written in culture-invariant form with a dot as decimal separator, whatever the machine's
''' regional settings.
''' </summary>
<Serializable(), _
 GeneratedCode("xsd", "4.6.1055.0"), _
 DebuggerStepThrough(), _
 DesignerCategory("code"), _
 XmlType(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYGOODSMEASURE
    ''' <summary>
    ''' GrossMassKg starts at 0, and 0 is written when it is never set, because the class has no
    ''' Specified flag for it.
    ''' </summary>
    Private grossMassKgField As Decimal

    Private netMassKgField As Decimal

    ''' <summary>
    ''' SupplementaryUnits keeps its value even while the flag is False, and the value is then just
    ''' not written.
    ''' </summary>
    Private supplementaryUnitsField As Decimal

    ''' <summary>
    ''' The serializer finds this flag through the SupplementaryUnitsSpecified naming pattern. When
    ''' reading, it sets the flag True if a SupplementaryUnits element is present, so a read
    ''' followed by a write keeps that element.
    ''' </summary>
    Private supplementaryUnitsFieldSpecified As Boolean

    Private supplementaryUnitsCodeField As String

    Public Property GrossMassKg() As Decimal
        Get
            Return Me.grossMassKgField
        End Get
        Set(value As Decimal)
            Me.grossMassKgField = value
        End Set
    End Property

    Public Property NetMassKg() As Decimal
        Get
            Return Me.netMassKgField
        End Get
        Set(value As Decimal)
            Me.netMassKgField = value
        End Set
    End Property

    Public Property SupplementaryUnits() As Decimal
        Get
            Return Me.supplementaryUnitsField
        End Get
        Set(value As Decimal)
            Me.supplementaryUnitsField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML. A caller that sets SupplementaryUnits must
    ''' also set this to True, or the value is dropped: units of 5 with the flag False write no
    ''' SupplementaryUnits element.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property SupplementaryUnitsSpecified() As Boolean
        Get
            Return Me.supplementaryUnitsFieldSpecified
        End Get
        Set(value As Boolean)
            Me.supplementaryUnitsFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' SupplementaryUnitsCode is a string and does not depend on the flag. It is written whenever
    ''' it is not Nothing, even while SupplementaryUnits is left out.
    ''' </summary>
    Public Property SupplementaryUnitsCode() As String
        Get
            Return Me.supplementaryUnitsCodeField
        End Get
        Set(value As String)
            Me.supplementaryUnitsCodeField = value
        End Set
    End Property
End Class
