' Maps an XML message whose root element is BG415A onto a tree of plain classes, so that
' System.Xml.Serialization.XmlSerializer can read such a message into objects and write the
' objects back out as XML. The root holds header text values and arrays of sections. GOODSSHIPMENT
' branches further into consignment, destination, country, goods-item and other classes, and each
' nested class is reached only through its parent's array property. No member parses, validates or
' computes anything: every scalar property declared here is a String kept exactly as its XML text,
' and each getter and setter only reads or replaces a private backing field. Element names come
' from property names or from the name given in an XmlElementAttribute, not from the nested class
' names, so those names fix the XML format.
Imports System.Xml.Serialization

''' <summary>
''' XmlRootAttribute gives no ElementName, so the root element name is taken from this class name;
''' renaming BG415A changes which XML it accepts. Namespace "" means the root must carry no
''' namespace: Deserialize throws InvalidOperationException for a root with another name or
''' namespace. IsNullable False means a Nothing root is not written as an xsi:nil element.
''' XmlSerializer needs the implicit public parameterless constructor, so adding a constructor with
''' parameters also requires declaring a parameterless one.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class BG415A

    ''' <summary>
    ''' Form Unqualified writes and expects the element without a namespace prefix. No name is given
    ''' in the attribute, so the element name is the property name itself: renaming Sender silently
    ''' stops it from matching &lt;Sender&gt; on input. A Nothing value is left out of the output
    ''' entirely instead of being written as an empty element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Sender() As String
        Get
            Return Me.senderField
        End Get
        Set
            Me.senderField = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for Sender; XmlSerializer works only through the public property, so this
    ''' field is reached only via its accessors.
    ''' </summary>
    Private senderField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SenderCode() As String
        Get
            Return Me.senderCodeField
        End Get
        Set
            Me.senderCodeField = value
        End Set
    End Property

    Private senderCodeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Recipient() As String
        Get
            Return Me.recipientField
        End Get
        Set
            Me.recipientField = value
        End Set
    End Property

    Private recipientField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property RecipientCode() As String
        Get
            Return Me.recipientCodeField
        End Get
        Set
            Me.recipientCodeField = value
        End Set
    End Property

    Private recipientCodeField As String

    ''' <summary>
    ''' The lower-case first letter is part of the element name, because the name comes straight
    ''' from the property. The value is kept as text, so a date and time keeps the exact layout it
    ''' had in the XML, and no DateTime parsing or time zone conversion happens here.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property preparationDateAndTime() As String
        Get
            Return Me.preparationDateAndTimeField
        End Get
        Set
            Me.preparationDateAndTimeField = value
        End Set
    End Property

    Private preparationDateAndTimeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property IntConRef() As String
        Get
            Return Me.intConRefField
        End Get
        Set
            Me.intConRefField = value
        End Set
    End Property

    Private intConRefField As String

    ''' <summary>
    ''' Stored as free text, not Boolean, so any value in the element round-trips unchanged, and the
    ''' class does not limit what a caller may set.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TestIndicator() As String
        Get
            Return Me.testIndicatorField
        End Get
        Set
            Me.testIndicatorField = value
        End Set
    End Property

    Private testIndicatorField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MessageId() As String
        Get
            Return Me.messageIdField
        End Get
        Set
            Me.messageIdField = value
        End Set
    End Property

    Private messageIdField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MessageType() As String
        Get
            Return Me.messageTypeField
        End Get
        Set
            Me.messageTypeField = value
        End Set
    End Property

    Private messageTypeField As String

    ''' <summary>
    ''' An array with XmlElementAttribute is written as repeated sibling &lt;DECHEA&gt; elements
    ''' with no wrapper element around them: an array of two entries becomes two &lt;DECHEA&gt;
    ''' elements one after the other. A Nothing array writes no elements at all. Because the element
    ''' name is given explicitly, the property could be renamed without changing the XML, but the
    ''' element name in the attribute must stay as it is.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DECHEA", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DECHEA() As BG415ADECHEA()
        Get
            Return Me.dECHEAField
        End Get
        Set
            Me.dECHEAField = value
        End Set
    End Property

    ''' <summary>
    ''' Set stores the caller's array reference as is, so changing that array's items after
    ''' assigning it also changes what this object serializes.
    ''' </summary>
    Private dECHEAField() As BG415ADECHEA

    ''' <summary>
    ''' Same repeated-element layout as DECHEA; nothing here limits how many REPRESENTATIVE entries
    ''' the message may carry.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("REPRESENTATIVE", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property REPRESENTATIVE() As BG415AREPRESENTATIVE()
        Get
            Return Me.rEPRESENTATIVEField
        End Get
        Set
            Me.rEPRESENTATIVEField = value
        End Set
    End Property

    Private rEPRESENTATIVEField() As BG415AREPRESENTATIVE

    <System.Xml.Serialization.XmlElementAttribute("BORTRANSMEANS", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BORTRANSMEANS() As BG415ABORTRANSMEANS()
        Get
            Return Me.bORTRANSMEANSField
        End Get
        Set
            Me.bORTRANSMEANSField = value
        End Set
    End Property

    Private bORTRANSMEANSField() As BG415ABORTRANSMEANS

    ''' <summary>
    ''' DECLARANT is an array like the other sections, even though each entry holds only a TIN, so
    ''' several &lt;DECLARANT&gt; elements are accepted.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DECLARANT", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DECLARANT() As BG415ADECLARANT()
        Get
            Return Me.dECLARANTField
        End Get
        Set
            Me.dECLARANTField = value
        End Set
    End Property

    Private dECLARANTField() As BG415ADECLARANT

    <System.Xml.Serialization.XmlElementAttribute("EXPORTER", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property EXPORTER() As BG415AEXPORTER()
        Get
            Return Me.eXPORTERField
        End Get
        Set
            Me.eXPORTERField = value
        End Set
    End Property

    Private eXPORTERField() As BG415AEXPORTER

    ''' <summary>
    ''' Entry point into the deepest branch of the tree; everything about consignment, destination,
    ''' goods items and previous documents is reached through these entries.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GOODSSHIPMENT", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property GOODSSHIPMENT() As BG415AGOODSSHIPMENT()
        Get
            Return Me.gOODSSHIPMENTField
        End Get
        Set
            Me.gOODSSHIPMENTField = value
        End Set
    End Property

    Private gOODSSHIPMENTField() As BG415AGOODSSHIPMENT

    <System.Xml.Serialization.XmlElementAttribute("LODGINGOFFICE", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property LODGINGOFFICE() As BG415ALODGINGOFFICE()
        Get
            Return Me.lODGINGOFFICEField
        End Get
        Set
            Me.lODGINGOFFICEField = value
        End Set
    End Property

    Private lODGINGOFFICEField() As BG415ALODGINGOFFICE

End Class

''' <summary>
''' Section class held in BG415A.DECHEA. AnonymousType True means no named schema type is produced
''' for it, and the class name never shows up in the XML. Like every class in this file, it carries
''' SerializableAttribute, which matters only for runtime formatter serialization and not for
''' XmlSerializer, and DebuggerStepThroughAttribute, so the debugger steps over its accessors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415ADECHEA

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DeclarationCode() As String
        Get
            Return Me.declarationCodeField
        End Get
        Set
            Me.declarationCodeField = value
        End Set
    End Property

    Private declarationCodeField As String

    ''' <summary>
    ''' The element name is the property name as spelled, mixed case included, so the XML must
    ''' contain &lt;Lrn&gt;; XML names are case sensitive and &lt;LRN&gt; would not bind.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Lrn() As String
        Get
            Return Me.lrnField
        End Get
        Set
            Me.lrnField = value
        End Set
    End Property

    Private lrnField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DeclarationType() As String
        Get
            Return Me.declarationTypeField
        End Get
        Set
            Me.declarationTypeField = value
        End Set
    End Property

    Private declarationTypeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AddDeclarationType() As String
        Get
            Return Me.addDeclarationTypeField
        End Get
        Set
            Me.addDeclarationTypeField = value
        End Set
    End Property

    Private addDeclarationTypeField As String

    ''' <summary>
    ''' Kept as text with no number parsing. For example,
    ''' &lt;TotalAmountInvoiced&gt;1250.50&lt;/TotalAmountInvoiced&gt; reads back as the string
    ''' "1250.50" and is written out as the same characters. A caller that needs arithmetic must
    ''' convert the string itself and choose the culture for that conversion.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TotalAmountInvoiced() As String
        Get
            Return Me.totalAmountInvoicedField
        End Get
        Set
            Me.totalAmountInvoicedField = value
        End Set
    End Property

    Private totalAmountInvoicedField As String

    ''' <summary>
    ''' Free text; nothing here checks it against any currency code list or against the amount
    ''' above.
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

    ''' <summary>
    ''' Like the other totals, the mass stays a string, so "12.500" and "12.5" are different values
    ''' here, even though they are the same number.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TotalGrossMassKg() As String
        Get
            Return Me.totalGrossMassKgField
        End Get
        Set
            Me.totalGrossMassKgField = value
        End Set
    End Property

    Private totalGrossMassKgField As String

    ''' <summary>
    ''' Nothing in these classes compares this total with the number of GOODITEM entries under
    ''' GOODSSHIPMENT; keeping the two in step is up to the code that fills the objects.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TotalNumberOfItems() As String
        Get
            Return Me.totalNumberOfItemsField
        End Get
        Set
            Me.totalNumberOfItemsField = value
        End Set
    End Property

    Private totalNumberOfItemsField As String

    ''' <summary>
    ''' Also plain text and also unchecked against any package data held on the goods items.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TotalPackages() As String
        Get
            Return Me.totalPackagesField
        End Get
        Set
            Me.totalPackagesField = value
        End Set
    End Property

    Private totalPackagesField As String

End Class

''' <summary>
''' Entry type of BG415A.REPRESENTATIVE, holding two text values and nothing else.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AREPRESENTATIVE

    ''' <summary>
    ''' The same property name, TIN, appears on DECLARANT too. Each class maps its own &lt;TIN&gt;
    ''' child, so the two never clash.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TIN() As String
        Get
            Return Me.tINField
        End Get
        Set
            Me.tINField = value
        End Set
    End Property

    Private tINField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property StatusCode() As String
        Get
            Return Me.statusCodeField
        End Get
        Set
            Me.statusCodeField = value
        End Set
    End Property

    Private statusCodeField As String

End Class

''' <summary>
''' Entry type of BG415A.BORTRANSMEANS; both values are text and unrelated to the consignment's
''' transport classes further down.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415ABORTRANSMEANS

    ''' <summary>
    ''' The element name is the abbreviated property name exactly as spelled, so it must be matched
    ''' letter for letter in the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property NatOfMeansOfTransCrosBorder() As String
        Get
            Return Me.natOfMeansOfTransCrosBorderField
        End Get
        Set
            Me.natOfMeansOfTransCrosBorderField = value
        End Set
    End Property

    Private natOfMeansOfTransCrosBorderField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ModeOfTransAtBorder() As String
        Get
            Return Me.modeOfTransAtBorderField
        End Get
        Set
            Me.modeOfTransAtBorderField = value
        End Set
    End Property

    Private modeOfTransAtBorderField As String

End Class

''' <summary>
''' Single-field section. Its TIN is independent of REPRESENTATIVE.TIN, and no code here compares
''' them.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415ADECLARANT

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TIN() As String
        Get
            Return Me.tINField
        End Get
        Set
            Me.tINField = value
        End Set
    End Property

    Private tINField As String

End Class

''' <summary>
''' Entry type of BG415A.EXPORTER, pairing a name with address entries of the shared ADDRESS type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AEXPORTER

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
    ''' Unlike the other child elements, this attribute sets no Form. With the root namespace empty,
    ''' the &lt;ADDRESS&gt; elements still come out without a namespace. The same ADDRESS type is
    ''' also used by LocationOfGoods, so a change to it affects both places.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ADDRESS")> _
    Public Property ADDRESS() As ADDRESS()
        Get
            Return Me.aDDRESSField
        End Get
        Set
            Me.aDDRESSField = value
        End Set
    End Property

    Private aDDRESSField() As ADDRESS

End Class

''' <summary>
''' Entry type of BG415A.GOODSSHIPMENT and the hub of the nested part of the tree. One scalar value
''' sits beside seven array sections, and each array becomes repeated elements named as in its
''' attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENT

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property NatureOfTransaction() As String
        Get
            Return Me.natureOfTransactionField
        End Get
        Set
            Me.natureOfTransactionField = value
        End Set
    End Property

    Private natureOfTransactionField As String

    ''' <summary>
    ''' Each CONSIGNMENT entry carries its own transport, location and equipment arrays, so data for
    ''' several consignments stays separated by entry.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CONSIGNMENT", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CONSIGNMENT() As BG415AGOODSSHIPMENTCONSIGNMENT()
        Get
            Return Me.cONSIGNMENTField
        End Get
        Set
            Me.cONSIGNMENTField = value
        End Set
    End Property

    Private cONSIGNMENTField() As BG415AGOODSSHIPMENTCONSIGNMENT

    <System.Xml.Serialization.XmlElementAttribute("DESTINATION", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DESTINATION() As BG415AGOODSSHIPMENTDESTINATION()
        Get
            Return Me.dESTINATIONField
        End Get
        Set
            Me.dESTINATIONField = value
        End Set
    End Property

    Private dESTINATIONField() As BG415AGOODSSHIPMENTDESTINATION

    <System.Xml.Serialization.XmlElementAttribute("EXPORTCOUNTRY", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property EXPORTCOUNTRY() As BG415AGOODSSHIPMENTEXPORTCOUNTRY()
        Get
            Return Me.eXPORTCOUNTRYField
        End Get
        Set
            Me.eXPORTCOUNTRYField = value
        End Set
    End Property

    Private eXPORTCOUNTRYField() As BG415AGOODSSHIPMENTEXPORTCOUNTRY

    ''' <summary>
    ''' Goods items are the largest repeated section. Their count is whatever the XML holds, and no
    ''' code here checks it against DECHEA.TotalNumberOfItems.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GOODITEM", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property GOODITEM() As BG415AGOODSSHIPMENTGOODITEM()
        Get
            Return Me.gOODITEMField
        End Get
        Set
            Me.gOODITEMField = value
        End Set
    End Property

    Private gOODITEMField() As BG415AGOODSSHIPMENTGOODITEM

    <System.Xml.Serialization.XmlElementAttribute("IMPORTER", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property IMPORTER() As BG415AGOODSSHIPMENTIMPORTER()
        Get
            Return Me.iMPORTERField
        End Get
        Set
            Me.iMPORTERField = value
        End Set
    End Property

    Private iMPORTERField() As BG415AGOODSSHIPMENTIMPORTER

    ''' <summary>
    ''' The element name is mixed case, "DeliveryTerms", unlike the upper-case section names around
    ''' it. The name in the attribute must keep that exact case to match.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DeliveryTerms", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DeliveryTerms() As BG415AGOODSSHIPMENTDeliveryTerms()
        Get
            Return Me.deliveryTermsField
        End Get
        Set
            Me.deliveryTermsField = value
        End Set
    End Property

    Private deliveryTermsField() As BG415AGOODSSHIPMENTDeliveryTerms

    ''' <summary>
    ''' Also a mixed-case element name; it is written and read as repeated &lt;PreviousDocument&gt;
    ''' elements with no wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PreviousDocument", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property PreviousDocument() As BG415AGOODSSHIPMENTPreviousDocument()
        Get
            Return Me.previousDocumentField
        End Get
        Set
            Me.previousDocumentField = value
        End Set
    End Property

    Private previousDocumentField() As BG415AGOODSSHIPMENTPreviousDocument

End Class

''' <summary>
''' Entry type of GOODSSHIPMENT.CONSIGNMENT. It groups two text values with three nested arrays that
''' describe how and where the goods are transported.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTCONSIGNMENT

    ''' <summary>
    ''' Kept as text, not Boolean, so whatever indicator value appears in the XML is kept unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ContainerInd() As String
        Get
            Return Me.containerIndField
        End Get
        Set
            Me.containerIndField = value
        End Set
    End Property

    Private containerIndField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property InlandModeOfTransport() As String
        Get
            Return Me.inlandModeOfTransportField
        End Get
        Set
            Me.inlandModeOfTransportField = value
        End Set
    End Property

    Private inlandModeOfTransportField As String

    ''' <summary>
    ''' Repeated &lt;ARRIVALTRANSPORTMEANS&gt; elements under each consignment; a Nothing array
    ''' writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ARRIVALTRANSPORTMEANS", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ARRIVALTRANSPORTMEANS() As BG415AGOODSSHIPMENTCONSIGNMENTARRIVALTRANSPORTMEANS()
        Get
            Return Me.aRRIVALTRANSPORTMEANSField
        End Get
        Set
            Me.aRRIVALTRANSPORTMEANSField = value
        End Set
    End Property

    Private aRRIVALTRANSPORTMEANSField() As BG415AGOODSSHIPMENTCONSIGNMENTARRIVALTRANSPORTMEANS

    <System.Xml.Serialization.XmlElementAttribute("LocationOfGoods", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property LocationOfGoods() As BG415AGOODSSHIPMENTCONSIGNMENTLocationOfGoods()
        Get
            Return Me.locationOfGoodsField
        End Get
        Set
            Me.locationOfGoodsField = value
        End Set
    End Property

    Private locationOfGoodsField() As BG415AGOODSSHIPMENTCONSIGNMENTLocationOfGoods

    <System.Xml.Serialization.XmlElementAttribute("TRANSPORTEQUIPMENT", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TRANSPORTEQUIPMENT() As BG415AGOODSSHIPMENTCONSIGNMENTTRANSPORTEQUIPMENT()
        Get
            Return Me.tRANSPORTEQUIPMENTField
        End Get
        Set
            Me.tRANSPORTEQUIPMENTField = value
        End Set
    End Property

    Private tRANSPORTEQUIPMENTField() As BG415AGOODSSHIPMENTCONSIGNMENTTRANSPORTEQUIPMENT

End Class

''' <summary>
''' Entry type of ARRIVALTRANSPORTMEANS. It holds an identity value and a separate code value, both
''' text, and no code here checks one against the other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTCONSIGNMENTARRIVALTRANSPORTMEANS

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property IdeOfMeaOfTraAtArrival() As String
        Get
            Return Me.ideOfMeaOfTraAtArrivalField
        End Get
        Set
            Me.ideOfMeaOfTraAtArrivalField = value
        End Set
    End Property

    Private ideOfMeaOfTraAtArrivalField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property IdeOfMeaOfTraAtArrivalCode() As String
        Get
            Return Me.ideOfMeaOfTraAtArrivalCodeField
        End Get
        Set
            Me.ideOfMeaOfTraAtArrivalCodeField = value
        End Set
    End Property

    Private ideOfMeaOfTraAtArrivalCodeField As String

End Class

''' <summary>
''' Entry type of CONSIGNMENT.LocationOfGoods. The class name ends in mixed case because the element
''' it maps is named "LocationOfGoods".
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTCONSIGNMENTLocationOfGoods

    ''' <summary>
    ''' Lower-case first letter, so the XML element must be &lt;typeOfLocation&gt; exactly. Renaming
    ''' the property to PascalCase would stop it from binding.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property typeOfLocation() As String
        Get
            Return Me.typeOfLocationField
        End Get
        Set
            Me.typeOfLocationField = value
        End Set
    End Property

    Private typeOfLocationField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property qualifierOfIdentification() As String
        Get
            Return Me.qualifierOfIdentificationField
        End Get
        Set
            Me.qualifierOfIdentificationField = value
        End Set
    End Property

    Private qualifierOfIdentificationField As String

    ''' <summary>
    ''' Same shared ADDRESS type and the same missing Form setting as on EXPORTER, so both places
    ''' read and write addresses in one layout.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ADDRESS")> _
    Public Property ADDRESS() As ADDRESS()
        Get
            Return Me.aDDRESSField
        End Get
        Set
            Me.aDDRESSField = value
        End Set
    End Property

    Private aDDRESSField() As ADDRESS

End Class

''' <summary>
''' Entry type of CONSIGNMENT.TRANSPORTEQUIPMENT: container type and ID as text, plus
''' goods-reference entries.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTCONSIGNMENTTRANSPORTEQUIPMENT

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ContainerType() As String
        Get
            Return Me.containerTypeField
        End Get
        Set
            Me.containerTypeField = value
        End Set
    End Property

    Private containerTypeField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ContainerID() As String
        Get
            Return Me.containerIDField
        End Get
        Set
            Me.containerIDField = value
        End Set
    End Property

    Private containerIDField As String

    ''' <summary>
    ''' Each equipment entry may list several &lt;GoodsReference&gt; elements, all written directly
    ''' inside that equipment element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GoodsReference", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property GoodsReference() As BG415AGOODSSHIPMENTCONSIGNMENTTRANSPORTEQUIPMENTGoodsReference()
        Get
            Return Me.goodsReferenceField
        End Get
        Set
            Me.goodsReferenceField = value
        End Set
    End Property

    Private goodsReferenceField() As BG415AGOODSSHIPMENTCONSIGNMENTTRANSPORTEQUIPMENTGoodsReference

End Class

''' <summary>
''' Single-value entry type used under TRANSPORTEQUIPMENT.GoodsReference.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTCONSIGNMENTTRANSPORTEQUIPMENTGoodsReference

    ''' <summary>
    ''' Held as text. No code here matches it against GOODITEM.GoodsItemNo or checks that the item
    ''' it names exists, so a number such as "3" is accepted even when fewer items are present.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property declarationGoodsItemNumber() As String
        Get
            Return Me.declarationGoodsItemNumberField
        End Get
        Set
            Me.declarationGoodsItemNumberField = value
        End Set
    End Property

    Private declarationGoodsItemNumberField As String

End Class

''' <summary>
''' Entry type of GOODSSHIPMENT.DESTINATION holding one country code as text, with no check against
''' any code list.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTDESTINATION

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DestinationCountryCode() As String
        Get
            Return Me.destinationCountryCodeField
        End Get
        Set
            Me.destinationCountryCodeField = value
        End Set
    End Property

    Private destinationCountryCodeField As String

End Class

''' <summary>
''' Entry type of GOODSSHIPMENT.EXPORTCOUNTRY, with the same one-text-value layout as DESTINATION.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTEXPORTCOUNTRY

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CountryOfDispatch() As String
        Get
            Return Me.countryOfDispatchField
        End Get
        Set
            Me.countryOfDispatchField = value
        End Set
    End Property

    Private countryOfDispatchField As String

End Class

''' <summary>
''' Entry type of GOODSSHIPMENT.GOODITEM. Two text values come first, then nine repeated sections,
''' each written as sibling elements directly inside its &lt;GOODITEM&gt; element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class BG415AGOODSSHIPMENTGOODITEM

    ''' <summary>
    ''' Item number as text, so "01" and "1" stay distinct; any numbering order or uniqueness across
    ''' items is up to the caller.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property GoodsItemNo() As String
        Get
            Return Me.goodsItemNoField
        End Get
        Set
            Me.goodsItemNoField = value
        End Set
    End Property

    Private goodsItemNoField As String

    ''' <summary>
    ''' Text like the other amounts; no currency is stored on the item, and it is not summed into
    ''' DECHEA.TotalAmountInvoiced.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property StatisticalValue() As String
        Get
            Return Me.statisticalValueField
        End Get
        Set
            Me.statisticalValueField = value
        End Set
    End Property

    Private statisticalValueField As String

    ''' <summary>
    ''' Element name "Commodity" in mixed case; it repeats directly inside each &lt;GOODITEM&gt;
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Commodity", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Commodity() As BG415AGOODSSHIPMENTGOODITEMCommodity()
        Get
            Return Me.commodityField
        End Get
        Set
            Me.commodityField = value
        End Set
    End Property

    Private commodityField() As BG415AGOODSSHIPMENTGOODITEMCommodity

    ''' <summary>
    ''' CUSTOMSVALUATION and VALUATIONADJUSTMENT below are separate arrays. Nothing here links their
    ''' entries or applies one to the other.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CUSTOMSVALUATION", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CUSTOMSVALUATION() As BG415AGOODSSHIPMENTGOODITEMCUSTOMSVALUATION()
        Get
            Return Me.cUSTOMSVALUATIONField
        End Get
        Set
            Me.cUSTOMSVALUATIONField = value
        End Set
    End Property

    Private cUSTOMSVALUATIONField() As BG415AGOODSSHIPMENTGOODITEMCUSTOMSVALUATION

    <System.Xml.Serialization.XmlElementAttribute("Procedure", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Procedure() As BG415AGOODSSHIPMENTGOODITEMProcedure()
        Get
            Return Me.procedureField
        End Get
        Set
            Me.procedureField = value
        End Set
    End Property

    Private procedureField() As BG415AGOODSSHIPMENTGOODITEMProcedure

    <System.Xml.Serialization.XmlElementAttribute("ORIGIN", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ORIGIN() As BG415AGOODSSHIPMENTGOODITEMORIGIN()
        Get
            Return Me.oRIGINField
        End Get
        Set
            Me.oRIGINField = value
        End Set
    End Property

    Private oRIGINField() As BG415AGOODSSHIPMENTGOODITEMORIGIN

    <System.Xml.Serialization.XmlElementAttribute("PACKAGING", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property PACKAGING() As BG415AGOODSSHIPMENTGOODITEMPACKAGING()
        Get
            Return Me.pACKAGINGField
        End Get
        Set
            Me.pACKAGINGField = value
        End Set
    End Property

    Private pACKAGINGField() As BG415AGOODSSHIPMENTGOODITEMPACKAGING

    ''' <summary>
    ''' SupportingDocument, TransportDocument and AdditionalReference are mixed-case element names,
    ''' while the sections around them are upper case. Each attribute name must keep its exact case.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SupportingDocument", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SupportingDocument() As BG415AGOODSSHIPMENTGOODITEMSupportingDocument()
        Get
            Return Me.supportingDocumentField
        End Get
        Set
            Me.supportingDocumentField = value
        End Set
    End Property

    Private supportingDocumentField() As BG415AGOODSSHIPMENTGOODITEMSupportingDocument

    <System.Xml.Serialization.XmlElementAttribute("TransportDocument", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TransportDocument() As BG415AGOODSSHIPMENTGOODITEMTransportDocument()
        Get
            Return Me.transportDocumentField
        End Get
        Set
            Me.transportDocumentField = value
        End Set
    End Property

    Private transportDocumentField() As BG415AGOODSSHIPMENTGOODITEMTransportDocument

    <System.Xml.Serialization.XmlElementAttribute("AdditionalReference", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AdditionalReference() As BG415AGOODSSHIPMENTGOODITEMAdditionalReference()
        Get
            Return Me.additionalReferenceField
        End Get
        Set
            Me.additionalReferenceField = value
        End Set
    End Property

    Private additionalReferenceField() As BG415AGOODSSHIPMENTGOODITEMAdditionalReference

    ''' <summary>
    ''' Last section of a goods item, written as repeated &lt;VALUATIONADJUSTMENT&gt; elements. As
    ''' with every array here, assigning Nothing drops the elements from the output rather than
    ''' writing empty ones.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("VALUATIONADJUSTMENT", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property VALUATIONADJUSTMENT() As BG415AGOODSSHIPMENTGOODITEMVALUATIONADJUSTMENT()
        Get
            Return Me.vALUATIONADJUSTMENTField
        End Get
        Set
            Me.vALUATIONADJUSTMENTField = value
        End Set
    End Property

    Private vALUATIONADJUSTMENTField() As BG415AGOODSSHIPMENTGOODITEMVALUATIONADJUSTMENT

End Class
