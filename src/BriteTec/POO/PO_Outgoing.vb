' Describes the purchase order sent out through XmlSerializer as a three-level tree: a root with
' one OrderHead element and repeated OrderLine elements, each line holding repeated
' OrderDescription elements. Every named value at each level is a String attribute named after its
' property, so dates, quantities and numbers leave exactly as the caller set them. Lines and
' descriptions each carry their own line_no, and nothing here links a description to its line or
' counts the descriptions, so the caller must keep those values consistent. The description class
' also keeps attributes it has no property for, so a description read in and written back passes
' them through.
Imports System.Xml.Serialization

Namespace BriteTec.POO

''' <summary>
''' Root type; the document element is BriteTec_PurchaseOrder, named after the class, with no XML
''' namespace and never marked xsi:nil.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
    System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)>
Public Class BriteTec_PurchaseOrder

    ''' <summary>
    ''' Written as a child element named OrderHead, after the property, and left out when Nothing.
    ''' </summary>
    Private orderHeadField As BriteTec_PurchaseOrderOrderHead

    Private orderLineField() As BriteTec_PurchaseOrderOrderLine

    Public Property OrderHead() As BriteTec_PurchaseOrderOrderHead
        Get
            Return Me.orderHeadField
        End Get
        Set
            Me.orderHeadField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement("OrderLine") writes each entry as its own OrderLine element directly under the
    ''' root, in array order and with no wrapping element; a Nothing array writes no lines.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("OrderLine")>
    Public Property OrderLine() As BriteTec_PurchaseOrderOrderLine()
        Get
            Return Me.orderLineField
        End Get
        Set
            Me.orderLineField = value
        End Set
    End Property
End Class

''' <summary>
''' Order header. Every value is a String attribute, and one whose property is Nothing is left off
''' the element rather than written empty.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class BriteTec_PurchaseOrderOrderHead

    ''' <summary>
    ''' cipsales_factorynumber is spelled differently from the price list header's
    ''' cipfactory_salesnumber; each class writes only its own spelling.
    ''' </summary>
    Private cipsales_factorynumberField As String

    ''' <summary>
    ''' status is free text; no set of allowed values is enforced here.
    ''' </summary>
    Private statusField As String

    Private purchase_order_numberField As String

    ''' <summary>
    ''' requested_delivery_date exists on the head and again on every line. The two are independent
    ''' strings, and nothing fills a line's date from the head's.
    ''' </summary>
    Private requested_delivery_dateField As String

    Private delivery_company_nameField As String

    Private delivery_business_unitField As String

    Private delivery_address1Field As String

    Private delivery_address2Field As String

    ''' <summary>
    ''' delivery_zip is a String, so postal codes with letters or leading zeros are written
    ''' unchanged.
    ''' </summary>
    Private delivery_zipField As String

    Private delivery_cityField As String

    Private delivery_countryField As String

    ''' <summary>
    ''' mode_of_delivery_id and mode_of_delivery_name are set separately; the class does not derive
    ''' one from the other.
    ''' </summary>
    Private mode_of_delivery_idField As String

    Private mode_of_delivery_nameField As String

    ''' <summary>
    ''' order_type is free text; the class does not change its behaviour based on it.
    ''' </summary>
    Private order_typeField As String

    Private mark_shipmentField As String

    ''' <summary>
    ''' Comments on the head and comments on each line are separate attributes; neither is copied to
    ''' the other.
    ''' </summary>
    Private commentsField As String

    Private customer_referenceField As String

    ''' <summary>
    ''' order_suggestion_seqno is text and is not parsed as a number.
    ''' </summary>
    Private order_suggestion_seqnoField As String

    ''' <summary>
    ''' delivery_address_code sits beside the spelled-out delivery fields; the class neither
    ''' requires one form nor checks that they agree.
    ''' </summary>
    Private delivery_address_codeField As String

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property cipsales_factorynumber() As String
        Get
            Return Me.cipsales_factorynumberField
        End Get
        Set
            Me.cipsales_factorynumberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property status() As String
        Get
            Return Me.statusField
        End Get
        Set
            Me.statusField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property purchase_order_number() As String
        Get
            Return Me.purchase_order_numberField
        End Get
        Set
            Me.purchase_order_numberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property requested_delivery_date() As String
        Get
            Return Me.requested_delivery_dateField
        End Get
        Set
            Me.requested_delivery_dateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_company_name() As String
        Get
            Return Me.delivery_company_nameField
        End Get
        Set
            Me.delivery_company_nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_business_unit() As String
        Get
            Return Me.delivery_business_unitField
        End Get
        Set
            Me.delivery_business_unitField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_address1() As String
        Get
            Return Me.delivery_address1Field
        End Get
        Set
            Me.delivery_address1Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_address2() As String
        Get
            Return Me.delivery_address2Field
        End Get
        Set
            Me.delivery_address2Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_zip() As String
        Get
            Return Me.delivery_zipField
        End Get
        Set
            Me.delivery_zipField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_city() As String
        Get
            Return Me.delivery_cityField
        End Get
        Set
            Me.delivery_cityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_country() As String
        Get
            Return Me.delivery_countryField
        End Get
        Set
            Me.delivery_countryField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property mode_of_delivery_id() As String
        Get
            Return Me.mode_of_delivery_idField
        End Get
        Set
            Me.mode_of_delivery_idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property mode_of_delivery_name() As String
        Get
            Return Me.mode_of_delivery_nameField
        End Get
        Set
            Me.mode_of_delivery_nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property order_type() As String
        Get
            Return Me.order_typeField
        End Get
        Set
            Me.order_typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property mark_shipment() As String
        Get
            Return Me.mark_shipmentField
        End Get
        Set
            Me.mark_shipmentField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property comments() As String
        Get
            Return Me.commentsField
        End Get
        Set
            Me.commentsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property customer_reference() As String
        Get
            Return Me.customer_referenceField
        End Get
        Set
            Me.customer_referenceField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property order_suggestion_seqno() As String
        Get
            Return Me.order_suggestion_seqnoField
        End Get
        Set
            Me.order_suggestion_seqnoField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property delivery_address_code() As String
        Get
            Return Me.delivery_address_codeField
        End Get
        Set
            Me.delivery_address_codeField = value
        End Set
    End Property
End Class

''' <summary>
''' One order line: its own values are attributes of the OrderLine element, and its descriptions are
''' child elements inside it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class BriteTec_PurchaseOrderOrderLine

    Private orderDescriptionField() As BriteTec_PurchaseOrderOrderLineOrderDescription

    Private line_noField As String

    ''' <summary>
    ''' The line calls this attribute articlenr, while each description uses article_nr. Names are
    ''' matched exactly, so the two cannot be swapped.
    ''' </summary>
    Private articlenrField As String

    Private product_codeField As String

    ''' <summary>
    ''' quantity is a String with no data type, so decimals or units in any format are written as
    ''' supplied.
    ''' </summary>
    Private quantityField As String

    Private requested_delivery_dateField As String

    Private commentsField As String

    Private purchaserField As String

    ''' <summary>
    ''' number_of_description_lines is set independently of the OrderDescription array. For example,
    ''' three descriptions with this left Nothing write three OrderDescription elements and no count
    ''' attribute.
    ''' </summary>
    Private number_of_description_linesField As String

    ''' <summary>
    ''' original_sales_order_number is a plain String; nothing here checks it against any order.
    ''' </summary>
    Private original_sales_order_numberField As String

    ''' <summary>
    ''' drawing_number and drawing_index are independent strings; a line may carry one without the
    ''' other.
    ''' </summary>
    Private drawing_numberField As String

    Private drawing_indexField As String

    ''' <summary>
    ''' XmlElement("OrderDescription") writes each entry as its own OrderDescription element inside
    ''' this line, with no wrapper; a Nothing array writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("OrderDescription")>
    Public Property OrderDescription() As BriteTec_PurchaseOrderOrderLineOrderDescription()
        Get
            Return Me.orderDescriptionField
        End Get
        Set
            Me.orderDescriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' line_no declares the schema type xs:integer but stays a String, so the number is written as
    ''' supplied.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
    Public Property line_no() As String
        Get
            Return Me.line_noField
        End Get
        Set
            Me.line_noField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property articlenr() As String
        Get
            Return Me.articlenrField
        End Get
        Set
            Me.articlenrField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property product_code() As String
        Get
            Return Me.product_codeField
        End Get
        Set
            Me.product_codeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property quantity() As String
        Get
            Return Me.quantityField
        End Get
        Set
            Me.quantityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property requested_delivery_date() As String
        Get
            Return Me.requested_delivery_dateField
        End Get
        Set
            Me.requested_delivery_dateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property comments() As String
        Get
            Return Me.commentsField
        End Get
        Set
            Me.commentsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property purchaser() As String
        Get
            Return Me.purchaserField
        End Get
        Set
            Me.purchaserField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property number_of_description_lines() As String
        Get
            Return Me.number_of_description_linesField
        End Get
        Set
            Me.number_of_description_linesField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property original_sales_order_number() As String
        Get
            Return Me.original_sales_order_numberField
        End Get
        Set
            Me.original_sales_order_numberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property drawing_number() As String
        Get
            Return Me.drawing_numberField
        End Get
        Set
            Me.drawing_numberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property drawing_index() As String
        Get
            Return Me.drawing_indexField
        End Get
        Set
            Me.drawing_indexField = value
        End Set
    End Property
End Class

''' <summary>
''' Descriptive text for an order line. Besides its five named attributes, it gathers other
''' attributes on the element through AnyAttr.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class BriteTec_PurchaseOrderOrderLineOrderDescription

    Private article_nrField As String

    Private configuration_descriptionField As String

    ''' <summary>
    ''' description_level and description_line_id are free text; nothing here orders the
    ''' descriptions by them.
    ''' </summary>
    Private description_levelField As String

    Private description_line_idField As String

    ''' <summary>
    ''' line_no on a description is a plain String, without the integer data type of the order
    ''' line's line_no.
    ''' </summary>
    Private line_noField As String

    ''' <summary>
    ''' When left Nothing, no extra attributes are written.
    ''' </summary>
    Private anyAttrField() As System.Xml.XmlAttribute

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property article_nr() As String
        Get
            Return Me.article_nrField
        End Get
        Set
            Me.article_nrField = value
        End Set
    End Property

    ''' <summary>
    ''' configuration_description holds the descriptive text as given; its length and content are
    ''' not limited here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property configuration_description() As String
        Get
            Return Me.configuration_descriptionField
        End Get
        Set
            Me.configuration_descriptionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property description_level() As String
        Get
            Return Me.description_levelField
        End Get
        Set
            Me.description_levelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property description_line_id() As String
        Get
            Return Me.description_line_idField
        End Get
        Set
            Me.description_line_idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property line_no() As String
        Get
            Return Me.line_noField
        End Get
        Set
            Me.line_noField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlAnyAttribute: when reading, attributes on an OrderDescription that match none of the five
    ''' named properties are collected here, and when writing, these attributes are added back to
    ''' the element. For example, an extra attribute seq with value "4" survives a read and rewrite
    ''' unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyAttributeAttribute()>
    Public Property AnyAttr() As System.Xml.XmlAttribute()
        Get
            Return Me.anyAttrField
        End Get
        Set
            Me.anyAttrField = value
        End Set
    End Property
End Class

End Namespace
