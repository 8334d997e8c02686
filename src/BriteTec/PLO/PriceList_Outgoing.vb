' Describes the price list sent out through XmlSerializer: one root element holding a Head element
' and any number of Article elements, with every scalar value written as an attribute named after
' its property. The types reuse the names of the incoming price list classes but sit in their own
' namespace with different members, so code that imports both namespaces must qualify them.
' Callers fill the object graph and pass the root to the serializer; the classes only hold values
' and do no checking, conversion or computing.
Imports System.Xml.Serialization

Namespace BriteTec.PLO

''' <summary>
''' Root type. XmlRoot with an empty Namespace and no ElementName makes the document element
''' BriteTec_PriceList, after the class, with no XML namespace. IsNullable:=False means the root is
''' never marked xsi:nil.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
    System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)>
Public Class BriteTec_PriceList

    ''' <summary>
    ''' Head carries no XML attribute, so it is written as a child element named Head, after the
    ''' property, and left out when Nothing. Renaming the property renames the element.
    ''' </summary>
    Private headField As BriteTec_PriceListHead

    ''' <summary>
    ''' Entries are written in array order; a Nothing array produces no Article elements.
    ''' </summary>
    Private articleField() As BriteTec_PriceListArticle

    Public Property Head() As BriteTec_PriceListHead
        Get
            Return Me.headField
        End Get
        Set
            Me.headField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement("Article") writes each array entry as its own Article element directly under the
    ''' root, with no wrapping element. It also fixes that name even if the property is renamed.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Article")>
    Public Property Article() As BriteTec_PriceListArticle()
        Get
            Return Me.articleField
        End Get
        Set
            Me.articleField = value
        End Set
    End Property
End Class

''' <summary>
''' Outgoing header. Unlike the incoming header, it carries cipfactory_salesnumber instead of
''' par_seqno and has no sender_type or Britetec_PartnerNumber.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class BriteTec_PriceListHead

    ''' <summary>
    ''' Properties read and write these fields directly; a String left Nothing is omitted from the
    ''' Head element rather than written empty.
    ''' </summary>
    Private pricelist_idField As String

    Private valid_fromField As String

    ''' <summary>
    ''' cipfactory_salesnumber is written under exactly this name. The purchase order head spells
    ''' its attribute cipsales_factorynumber, and the serializer treats the two as unrelated.
    ''' </summary>
    Private cipfactory_salesnumberField As String

    Private pricelist_nameField As String

    Private sync_indicatorField As String

    ''' <summary>
    ''' currency_code is free text; the class does not check it against any list of codes.
    ''' </summary>
    Private currency_codeField As String

    Private weight_codeField As String

    Private limit_charge_levelField As String

    Private limit_charge_valueField As String

    Private limit_charge_typeField As String

    ''' <summary>
    ''' vat_code is an Integer with no Specified flag, so every Head element carries vat_code,
    ''' written as "0" when never assigned.
    ''' </summary>
    Private vat_codeField As Integer

    Private vat_percentField As String

    ''' <summary>
    ''' Each XmlAttribute with no name argument takes its property name, so this binds to the
    ''' pricelist_id attribute on the Head element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property pricelist_id() As String
        Get
            Return Me.pricelist_idField
        End Get
        Set
            Me.pricelist_idField = value
        End Set
    End Property

    ''' <summary>
    ''' valid_from is written as the text given; no date formatting is applied, so the caller fixes
    ''' the format.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property valid_from() As String
        Get
            Return Me.valid_fromField
        End Get
        Set
            Me.valid_fromField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property cipfactory_salesnumber() As String
        Get
            Return Me.cipfactory_salesnumberField
        End Get
        Set
            Me.cipfactory_salesnumberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property pricelist_name() As String
        Get
            Return Me.pricelist_nameField
        End Get
        Set
            Me.pricelist_nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property sync_indicator() As String
        Get
            Return Me.sync_indicatorField
        End Get
        Set
            Me.sync_indicatorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property currency_code() As String
        Get
            Return Me.currency_codeField
        End Get
        Set
            Me.currency_codeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property weight_code() As String
        Get
            Return Me.weight_codeField
        End Get
        Set
            Me.weight_codeField = value
        End Set
    End Property

    ''' <summary>
    ''' The three limit_charge values are written independently; any left Nothing simply does not
    ''' appear.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property limit_charge_level() As String
        Get
            Return Me.limit_charge_levelField
        End Get
        Set
            Me.limit_charge_levelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property limit_charge_value() As String
        Get
            Return Me.limit_charge_valueField
        End Get
        Set
            Me.limit_charge_valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property limit_charge_type() As String
        Get
            Return Me.limit_charge_typeField
        End Get
        Set
            Me.limit_charge_typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property vat_code() As Integer
        Get
            Return Me.vat_codeField
        End Get
        Set
            Me.vat_codeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property vat_percent() As String
        Get
            Return Me.vat_percentField
        End Get
        Set
            Me.vat_percentField = value
        End Set
    End Property
End Class

''' <summary>
''' Outgoing article. Its attributes match the incoming article's except that unit_quantity_from and
''' unit_quantity_to are absent, price_quantity is a String, and minimum_order_quantity carries no
''' integer data type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class BriteTec_PriceListArticle

    ''' <summary>
    ''' pricelist_id and valid_from are not copied from the head; the caller must set them on each
    ''' article, or they are omitted.
    ''' </summary>
    Private pricelist_idField As String

    Private valid_fromField As String

    Private article_numberField As String

    Private descriptionField As String

    Private unit_of_measureField As String

    Private unit_priceField As String

    ''' <summary>
    ''' price_quantity is text here, so a value such as "1.5" is written as given, whereas the
    ''' incoming article reads the same attribute into an Integer and throws on it.
    ''' </summary>
    Private price_quantityField As String

    Private unit_weightField As String

    Private orderableField As Integer

    ''' <summary>
    ''' orderable is written only while this flag is True. For example, assigning orderable = 1 and
    ''' leaving the flag False writes no orderable attribute at all; set the flag as well to get
    ''' orderable as "1".
    ''' </summary>
    Private orderableFieldSpecified As Boolean

    ''' <summary>
    ''' sales_module has no flag, so it always appears, as "0" when unset.
    ''' </summary>
    Private sales_moduleField As Integer

    Private obligatory_sales_moduleField As Integer

    ''' <summary>
    ''' Controls obligatory_sales_module the same way orderableFieldSpecified controls orderable.
    ''' </summary>
    Private obligatory_sales_moduleFieldSpecified As Boolean

    Private ean_codeField As String

    Private upc_codeField As String

    Private pid_idField As String

    Private customs_tariffField As String

    Private product_groupField As String

    Private product_group_nameField As String

    Private article_variantField As String

    Private article_finishField As String

    Private express_articleField As String

    ''' <summary>
    ''' lead_time_order_to_delivery is declared with the integer data type below, but its backing
    ''' field is a String like the rest.
    ''' </summary>
    Private lead_time_order_to_deliveryField As String

    Private minimum_order_quantityField As String

    Private operational_unitField As String

    Private category_codeField As String

    Private msg_codeField As String

    Private country_of_originField As String

    Private product_codeField As String

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property pricelist_id() As String
        Get
            Return Me.pricelist_idField
        End Get
        Set
            Me.pricelist_idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property valid_from() As String
        Get
            Return Me.valid_fromField
        End Get
        Set
            Me.valid_fromField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property article_number() As String
        Get
            Return Me.article_numberField
        End Get
        Set
            Me.article_numberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property unit_of_measure() As String
        Get
            Return Me.unit_of_measureField
        End Get
        Set
            Me.unit_of_measureField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property unit_price() As String
        Get
            Return Me.unit_priceField
        End Get
        Set
            Me.unit_priceField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property price_quantity() As String
        Get
            Return Me.price_quantityField
        End Get
        Set
            Me.price_quantityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property unit_weight() As String
        Get
            Return Me.unit_weightField
        End Get
        Set
            Me.unit_weightField = value
        End Set
    End Property

    ''' <summary>
    ''' orderable is an Integer, so any whole number can be written; the class does not restrict it
    ''' to particular values.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property orderable() As Integer
        Get
            Return Me.orderableField
        End Get
        Set
            Me.orderableField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag out of the output; the pairing rests only on the name orderable
    ''' plus Specified.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property orderableSpecified() As Boolean
        Get
            Return Me.orderableFieldSpecified
        End Get
        Set
            Me.orderableFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property sales_module() As Integer
        Get
            Return Me.sales_moduleField
        End Get
        Set
            Me.sales_moduleField = value
        End Set
    End Property

    ''' <summary>
    ''' obligatory_sales_module is likewise an Integer whose value is written only when its flag is
    ''' set.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property obligatory_sales_module() As Integer
        Get
            Return Me.obligatory_sales_moduleField
        End Get
        Set
            Me.obligatory_sales_moduleField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property obligatory_sales_moduleSpecified() As Boolean
        Get
            Return Me.obligatory_sales_moduleFieldSpecified
        End Get
        Set
            Me.obligatory_sales_moduleFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Barcode values stay strings, so leading zeros are written unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property ean_code() As String
        Get
            Return Me.ean_codeField
        End Get
        Set
            Me.ean_codeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property upc_code() As String
        Get
            Return Me.upc_codeField
        End Get
        Set
            Me.upc_codeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property pid_id() As String
        Get
            Return Me.pid_idField
        End Get
        Set
            Me.pid_idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property customs_tariff() As String
        Get
            Return Me.customs_tariffField
        End Get
        Set
            Me.customs_tariffField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property product_group() As String
        Get
            Return Me.product_groupField
        End Get
        Set
            Me.product_groupField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property product_group_name() As String
        Get
            Return Me.product_group_nameField
        End Get
        Set
            Me.product_group_nameField = value
        End Set
    End Property

    ''' <summary>
    ''' article_variant and article_finish are separate free-text attributes; neither is checked
    ''' against the other.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property article_variant() As String
        Get
            Return Me.article_variantField
        End Get
        Set
            Me.article_variantField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property article_finish() As String
        Get
            Return Me.article_finishField
        End Get
        Set
            Me.article_finishField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property express_article() As String
        Get
            Return Me.express_articleField
        End Get
        Set
            Me.express_articleField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType "integer" sets the schema type, while the value is supplied and held as a String.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
    Public Property lead_time_order_to_delivery() As String
        Get
            Return Me.lead_time_order_to_deliveryField
        End Get
        Set
            Me.lead_time_order_to_deliveryField = value
        End Set
    End Property

    ''' <summary>
    ''' No data type is given here, unlike the incoming article's minimum_order_quantity, so the
    ''' attribute is treated as plain text.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property minimum_order_quantity() As String
        Get
            Return Me.minimum_order_quantityField
        End Get
        Set
            Me.minimum_order_quantityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property operational_unit() As String
        Get
            Return Me.operational_unitField
        End Get
        Set
            Me.operational_unitField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property category_code() As String
        Get
            Return Me.category_codeField
        End Get
        Set
            Me.category_codeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property msg_code() As String
        Get
            Return Me.msg_codeField
        End Get
        Set
            Me.msg_codeField = value
        End Set
    End Property

    ''' <summary>
    ''' country_of_origin is free text, with no check against a code list.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property country_of_origin() As String
        Get
            Return Me.country_of_originField
        End Get
        Set
            Me.country_of_originField = value
        End Set
    End Property

    ''' <summary>
    ''' product_code is the article's last attribute; the unit quantity range that follows it on the
    ''' incoming article does not exist on this class.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property product_code() As String
        Get
            Return Me.product_codeField
        End Get
        Set
            Me.product_codeField = value
        End Set
    End Property
End Class
End Namespace
