' Maps the head and article records of an incoming price list between XML and objects through
' XmlSerializer. Every value travels as an XML attribute named exactly like its property, so
' renaming a property changes which XML is accepted. The head class carries list-wide settings
' such as currency, weight code, charge limits and VAT, and the article class carries one priced
' item. Both classes repeat pricelist_id and valid_from, and nothing in them checks that an
' article's pair matches its head. Most values are kept as strings, so dates, prices and weights
' are stored as received, and any parsing happens wherever they are read.
Imports System.Xml.Serialization
Imports CustCommon.BriteTec.PLI

Namespace BriteTec.PLI


''' <summary>
''' Head record of an incoming price list. AnonymousType:=True gives it no schema type name of its
''' own, so the XML element name comes from the property or root that holds it, not from the class
''' name. Serializable lets the private fields take part in runtime serialization,
''' DebuggerStepThrough makes the debugger step over the accessors, and DesignerCategory("code")
''' keeps the file in code view. The same four settings sit on every class here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class BriteTec_PriceListHead

    ''' <summary>
    ''' Each property below reads and writes its backing field directly, with no trimming, checking
    ''' or defaulting, so a String attribute absent from the XML leaves its field Nothing.
    ''' </summary>
    Private pricelist_idField As String

    Private valid_fromField As String

    Private par_seqnoField As String

    Private pricelist_nameField As String

    Private sync_indicatorField As String

    Private currency_codeField As String

    Private weight_codeField As String

    Private limit_charge_levelField As String

    Private limit_charge_valueField As String

    Private limit_charge_typeField As String

    ''' <summary>
    ''' vat_code is the head's only numeric value. It has no vat_codeSpecified companion, so it is
    ''' always written, as 0 when never assigned, and an absent attribute reads back as 0, which
    ''' makes a missing code and an explicit 0 look the same. Text that is not a whole number, such
    ''' as "A1", makes Deserialize throw an InvalidOperationException.
    ''' </summary>
    Private vat_codeField As Integer

    ''' <summary>
    ''' vat_percent is text, so a value such as "19.5" is kept exactly as received and is not
    ''' checked against vat_code.
    ''' </summary>
    Private vat_percentField As String

    Private sender_typeField As String

    Private britetec_PartnerNumberField As String

    ''' <summary>
    ''' An XmlAttribute with no name argument takes the property name, so this property binds to the
    ''' pricelist_id attribute on the head element. Every property in both classes follows that
    ''' rule, and renaming a property changes which attribute it reads.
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
    ''' valid_from is a String, so the serializer applies no date conversion or format check and
    ''' returns the text as it arrived.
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

    ''' <summary>
    ''' par_seqno is kept as text, so leading zeros survive a read and rewrite; it is not parsed as
    ''' a number here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property par_seqno() As String
        Get
            Return Me.par_seqnoField
        End Get
        Set
            Me.par_seqnoField = value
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

    ''' <summary>
    ''' sync_indicator is free text; no set of allowed values is enforced in this class.
    ''' </summary>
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
    ''' limit_charge_level, limit_charge_value and limit_charge_type are three independent strings;
    ''' nothing here requires them to be set together or converts the value to a number.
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

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property sender_type() As String
        Get
            Return Me.sender_typeField
        End Get
        Set
            Me.sender_typeField = value
        End Set
    End Property

    ''' <summary>
    ''' The XML attribute name is the property name, matched case-sensitively. It stays
    ''' "Britetec_PartnerNumber" even though the field is spelled with a lower-case p.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Britetec_PartnerNumber() As String
        Get
            Return Me.britetec_PartnerNumberField
        End Get
        Set
            Me.britetec_PartnerNumberField = value
        End Set
    End Property
End Class

''' <summary>
''' One priced item of the incoming list. It repeats pricelist_id and valid_from from the head, but
''' the class never compares them, so an article whose pair differs from its head is read without
''' complaint.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class BriteTec_PriceListArticle

    Private pricelist_idField As String

    Private valid_fromField As String

    Private article_numberField As String

    Private descriptionField As String

    Private unit_of_measureField As String

    Private unit_priceField As String

    ''' <summary>
    ''' price_quantity is an Integer, so the attribute must hold whole-number text such as "100". A
    ''' value of "1.5" or an empty value makes Deserialize throw, and an absent attribute reads as
    ''' 0. The outgoing article keeps the same attribute as a String.
    ''' </summary>
    Private price_quantityField As Integer

    Private unit_weightField As String

    Private orderableField As Integer

    ''' <summary>
    ''' orderableFieldSpecified pairs with orderable through the serializer's Specified naming rule:
    ''' orderable is written only while the flag is True, and reading sets the flag True exactly
    ''' when the attribute was present. For example, orderable = 0 with the flag False writes no
    ''' attribute, while setting the flag writes orderable as "0", so check the flag before trusting
    ''' a 0 read back.
    ''' </summary>
    Private orderableFieldSpecified As Boolean

    ''' <summary>
    ''' sales_module has no Specified flag, unlike orderable and obligatory_sales_module, so it is
    ''' always written and an absent attribute reads as 0.
    ''' </summary>
    Private sales_moduleField As Integer

    Private obligatory_sales_moduleField As Integer

    ''' <summary>
    ''' Plays the same role for obligatory_sales_module as orderableFieldSpecified does for
    ''' orderable.
    ''' </summary>
    Private obligatory_sales_moduleFieldSpecified As Boolean

    ''' <summary>
    ''' ean_code and upc_code stay strings, which keeps leading zeros that a numeric type would
    ''' drop.
    ''' </summary>
    Private ean_codeField As String

    Private upc_codeField As String

    Private pid_idField As String

    Private customs_tariffField As String

    Private product_groupField As String

    Private product_group_nameField As String

    Private article_variantField As String

    Private article_finishField As String

    Private express_articleField As String

    Private lead_time_order_to_deliveryField As String

    Private minimum_order_quantityField As String

    Private operational_unitField As String

    Private category_codeField As String

    Private msg_codeField As String

    Private country_of_originField As String

    Private product_codeField As String

    Private unit_quantity_fromField As String

    Private unit_quantity_toField As String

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
    Public Property price_quantity() As Integer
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
    ''' XmlIgnore keeps the flag itself out of the XML. The serializer still finds it by the name
    ''' orderable plus Specified, so renaming either property breaks the pairing, and orderable is
    ''' then always written.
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

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property obligatory_sales_module() As Integer
        Get
            Return Me.obligatory_sales_moduleField
        End Get
        Set
            Me.obligatory_sales_moduleField = value
        End Set
    End Property

    ''' <summary>
    ''' Same pairing for obligatory_sales_module: the attribute is written only while this is True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property obligatory_sales_moduleSpecified() As Boolean
        Get
            Return Me.obligatory_sales_moduleFieldSpecified
        End Get
        Set
            Me.obligatory_sales_moduleFieldSpecified = value
        End Set
    End Property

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
    ''' DataType "integer" declares the schema type xs:integer while the value stays a String, so
    ''' the number is held as text rather than converted, and digit strings of any length fit.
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
    ''' Declared the same way as lead_time_order_to_delivery; the outgoing article declares
    ''' minimum_order_quantity without a data type.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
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

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property country_of_origin() As String
        Get
            Return Me.country_of_originField
        End Get
        Set
            Me.country_of_originField = value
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

    ''' <summary>
    ''' unit_quantity_from and unit_quantity_to exist only on the incoming article. The outgoing
    ''' article has no matching properties, so a field-by-field copy between the two has nowhere to
    ''' put them.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property unit_quantity_from() As String
        Get
            Return Me.unit_quantity_fromField
        End Get
        Set
            Me.unit_quantity_fromField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property unit_quantity_to() As String
        Get
            Return Me.unit_quantity_toField
        End Get
        Set
            Me.unit_quantity_toField = value
        End Set
    End Property
End Class


End Namespace
