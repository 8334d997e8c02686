' Two plain data classes map the attributes of an outgoing order-update XML document: one holds
' order header values, the other holds the values of a single order line. Each public property is
' a read/write wrapper over a private String field, and XmlSerializer writes or reads it as an XML
' attribute whose name equals the property name. Every value, including dates, amounts, weights
' and counts, is kept as text, so no parsing, rounding or culture conversion happens here and
' callers must supply values already formatted. No shown code links a header object to its line
' objects, so any pairing of the two is done by the caller.
Imports System.Xml.Serialization
Namespace BriteTec.POU

#Region "Classes"
#Region "BRITETECOutgoingOrderUpdateHead"

    ''' <summary>
    ''' Header record for one order. AnonymousType means the schema type has no name of its own, and
    ''' XmlSerializer needs the implicit public parameterless constructor to create instances.
    ''' Serializable lets runtime serialization copy the private fields, while XmlSerializer uses
    ''' only the public properties. DebuggerStepThrough makes the debugger step over these
    ''' accessors, and DesignerCategory("code") keeps the class opening in the code editor.
    ''' </summary>
    <System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class BRITETECOutgoingOrderUpdateHead

        ''' <summary>
        ''' Backing fields start as Nothing. XmlSerializer leaves out an attribute whose property is
        ''' Nothing, so a header built with only a few properties set produces XML that carries only
        ''' those attributes. On reading, an attribute missing from the input leaves its field at
        ''' Nothing rather than an empty string.
        ''' </summary>
        Private briteTecSales_FactoryNumberField As String

        Private orderIdField As String

        Private statusField As String

        Private purchase_order_numberField As String

        Private factory_order_numberField As String

        Private order_dateField As String

        Private requested_delivery_dateField As String

        Private confirmed_delivery_dateField As String

        Private delivery_company_nameField As String

        Private delivery_business_unitField As String

        Private delivery_address1Field As String

        Private delivery_address2Field As String

        Private delivery_zipField As String

        Private delivery_cityField As String

        Private delivery_countryField As String

        Private invoicing_company_nameField As String

        Private invoicing_business_unitField As String

        Private invoicing_address1Field As String

        Private invoicing_address2Field As String

        Private invoicing_zipField As String

        Private invoicing_cityField As String

        Private invoicing_countryField As String

        Private mode_of_delivery_idField As String

        Private mode_of_delivery_nameField As String

        Private terms_of_payment_idField As String

        Private terms_of_payment_nameField As String

        Private terms_of_delivery_idField As String

        Private terms_of_delivery_nameField As String

        Private order_typeField As String

        Private mark_shipmentField As String

        Private commentsField As String

        Private factory_contact_nameField As String

        Private factory_contact_emailField As String

        Private customer_referenceField As String

        Private currency_codeField As String

        Private weight_codeField As String

        Private limit_chargeField As String

        Private total_order_amountField As String

        Private total_order_weightField As String

        Private total_allowance_amountField As String

        Private estimated_time_of_arrivalField As String

        Private number_of_changesField As String

        Private last_changeField As String

        Private delivery_address_codeField As String

        ''' <summary>
        ''' The XML attribute name comes from the property, so it is written exactly as
        ''' BRITETECSales_FactoryNumber, with casing that differs from the backing field. Renaming
        ''' or recasing this property changes the attribute on the wire, because no explicit
        ''' AttributeName is given.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property BRITETECSales_FactoryNumber() As String
            Get
                Return Me.briteTecSales_FactoryNumberField
            End Get
            Set(ByVal value As String)
                ' The setter stores the value unchanged: no trimming, length check or Nothing
                ' check, so an empty string is written as an attribute with an empty value while
                ' Nothing drops the attribute.
                Me.briteTecSales_FactoryNumberField = value
            End Set
        End Property

        ''' <summary>
        ''' DataType "integer" is the schema's unbounded integer type, which XmlSerializer carries
        ''' in a String property. The digits stay as text, so an identifier longer than any .NET
        ''' integer type can hold still round-trips unchanged.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
        Public Property orderId() As String
            Get
                Return Me.orderIdField
            End Get
            Set(ByVal value As String)
                Me.orderIdField = value
            End Set
        End Property

        ''' <summary>
        ''' The header status is free text here. No set of allowed values is enforced, and it is
        ''' independent of the status held on each line object.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As String)
                Me.statusField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property purchase_order_number() As String
            Get
                Return Me.purchase_order_numberField
            End Get
            Set(ByVal value As String)
                Me.purchase_order_numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property factory_order_number() As String
            Get
                Return Me.factory_order_numberField
            End Get
            Set(ByVal value As String)
                Me.factory_order_numberField = value
            End Set
        End Property

        ''' <summary>
        ''' The dates below are plain strings, so the text format is whatever the caller writes. A
        ''' value such as "2020-01-31" is emitted exactly as given, and nothing checks that a
        ''' confirmed date is on or after the requested one.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property order_date() As String
            Get
                Return Me.order_dateField
            End Get
            Set(ByVal value As String)
                Me.order_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property requested_delivery_date() As String
            Get
                Return Me.requested_delivery_dateField
            End Get
            Set(ByVal value As String)
                Me.requested_delivery_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property confirmed_delivery_date() As String
            Get
                Return Me.confirmed_delivery_dateField
            End Get
            Set(ByVal value As String)
                Me.confirmed_delivery_dateField = value
            End Set
        End Property

        ''' <summary>
        ''' The delivery address fields from here to delivery_country form one group that becomes
        ''' separate flat attributes, not a nested element. Each may be set or left as Nothing on
        ''' its own.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_company_name() As String
            Get
                Return Me.delivery_company_nameField
            End Get
            Set(ByVal value As String)
                Me.delivery_company_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_business_unit() As String
            Get
                Return Me.delivery_business_unitField
            End Get
            Set(ByVal value As String)
                Me.delivery_business_unitField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_address1() As String
            Get
                Return Me.delivery_address1Field
            End Get
            Set(ByVal value As String)
                Me.delivery_address1Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_address2() As String
            Get
                Return Me.delivery_address2Field
            End Get
            Set(ByVal value As String)
                Me.delivery_address2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_zip() As String
            Get
                Return Me.delivery_zipField
            End Get
            Set(ByVal value As String)
                Me.delivery_zipField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_city() As String
            Get
                Return Me.delivery_cityField
            End Get
            Set(ByVal value As String)
                Me.delivery_cityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_country() As String
            Get
                Return Me.delivery_countryField
            End Get
            Set(ByVal value As String)
                Me.delivery_countryField = value
            End Set
        End Property

        ''' <summary>
        ''' The invoicing address repeats the delivery layout with its own fields, so the two
        ''' addresses can differ. Setting one group never fills in the other.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property invoicing_company_name() As String
            Get
                Return Me.invoicing_company_nameField
            End Get
            Set(ByVal value As String)
                Me.invoicing_company_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property invoicing_business_unit() As String
            Get
                Return Me.invoicing_business_unitField
            End Get
            Set(ByVal value As String)
                Me.invoicing_business_unitField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property invoicing_address1() As String
            Get
                Return Me.invoicing_address1Field
            End Get
            Set(ByVal value As String)
                Me.invoicing_address1Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property invoicing_address2() As String
            Get
                Return Me.invoicing_address2Field
            End Get
            Set(ByVal value As String)
                Me.invoicing_address2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property invoicing_zip() As String
            Get
                Return Me.invoicing_zipField
            End Get
            Set(ByVal value As String)
                Me.invoicing_zipField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property invoicing_city() As String
            Get
                Return Me.invoicing_cityField
            End Get
            Set(ByVal value As String)
                Me.invoicing_cityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property invoicing_country() As String
            Get
                Return Me.invoicing_countryField
            End Get
            Set(ByVal value As String)
                Me.invoicing_countryField = value
            End Set
        End Property

        ''' <summary>
        ''' Each delivery mode, payment terms and delivery terms entry comes as an id and a name
        ''' pair in separate properties. Nothing here keeps the id and the name consistent with each
        ''' other.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property mode_of_delivery_id() As String
            Get
                Return Me.mode_of_delivery_idField
            End Get
            Set(ByVal value As String)
                Me.mode_of_delivery_idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property mode_of_delivery_name() As String
            Get
                Return Me.mode_of_delivery_nameField
            End Get
            Set(ByVal value As String)
                Me.mode_of_delivery_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property terms_of_payment_id() As String
            Get
                Return Me.terms_of_payment_idField
            End Get
            Set(ByVal value As String)
                Me.terms_of_payment_idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property terms_of_payment_name() As String
            Get
                Return Me.terms_of_payment_nameField
            End Get
            Set(ByVal value As String)
                Me.terms_of_payment_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property terms_of_delivery_id() As String
            Get
                Return Me.terms_of_delivery_idField
            End Get
            Set(ByVal value As String)
                Me.terms_of_delivery_idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property terms_of_delivery_name() As String
            Get
                Return Me.terms_of_delivery_nameField
            End Get
            Set(ByVal value As String)
                Me.terms_of_delivery_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property order_type() As String
            Get
                Return Me.order_typeField
            End Get
            Set(ByVal value As String)
                Me.order_typeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property mark_shipment() As String
            Get
                Return Me.mark_shipmentField
            End Get
            Set(ByVal value As String)
                Me.mark_shipmentField = value
            End Set
        End Property

        ''' <summary>
        ''' Comments are written as an attribute value. XmlSerializer escapes quotes, ampersands and
        ''' angle brackets, so free text with those characters round-trips intact.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property comments() As String
            Get
                Return Me.commentsField
            End Get
            Set(ByVal value As String)
                Me.commentsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property factory_contact_name() As String
            Get
                Return Me.factory_contact_nameField
            End Get
            Set(ByVal value As String)
                Me.factory_contact_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property factory_contact_email() As String
            Get
                Return Me.factory_contact_emailField
            End Get
            Set(ByVal value As String)
                Me.factory_contact_emailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property customer_reference() As String
            Get
                Return Me.customer_referenceField
            End Get
            Set(ByVal value As String)
                Me.customer_referenceField = value
            End Set
        End Property

        ''' <summary>
        ''' The currency and weight codes are unchecked strings that give the units for the amount
        ''' and weight totals below.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property currency_code() As String
            Get
                Return Me.currency_codeField
            End Get
            Set(ByVal value As String)
                Me.currency_codeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property weight_code() As String
            Get
                Return Me.weight_codeField
            End Get
            Set(ByVal value As String)
                Me.weight_codeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property limit_charge() As String
            Get
                Return Me.limit_chargeField
            End Get
            Set(ByVal value As String)
                Me.limit_chargeField = value
            End Set
        End Property

        ''' <summary>
        ''' Totals are held as text exactly as supplied. For example, "1234.50" stays "1234.50" with
        ''' its trailing zero and its decimal point. No shown code adds up line amounts or weights
        ''' into these totals, so keeping them in step with the lines is the caller's job.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property total_order_amount() As String
            Get
                Return Me.total_order_amountField
            End Get
            Set(ByVal value As String)
                Me.total_order_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property total_order_weight() As String
            Get
                Return Me.total_order_weightField
            End Get
            Set(ByVal value As String)
                Me.total_order_weightField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property total_allowance_amount() As String
            Get
                Return Me.total_allowance_amountField
            End Get
            Set(ByVal value As String)
                Me.total_allowance_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property estimated_time_of_arrival() As String
            Get
                Return Me.estimated_time_of_arrivalField
            End Get
            Set(ByVal value As String)
                Me.estimated_time_of_arrivalField = value
            End Set
        End Property

        ''' <summary>
        ''' Like orderId, this count uses the schema integer type over a String, so "3" round-trips
        ''' as the text "3" and is not converted to a number.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
        Public Property number_of_changes() As String
            Get
                Return Me.number_of_changesField
            End Get
            Set(ByVal value As String)
                Me.number_of_changesField = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike number_of_changes, this has no schema data type and is stored as any string.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property last_change() As String
            Get
                Return Me.last_changeField
            End Get
            Set(ByVal value As String)
                Me.last_changeField = value
            End Set
        End Property

        ''' <summary>
        ''' This is a single attribute kept apart from the delivery address fields above; setting it
        ''' changes none of them.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property delivery_address_code() As String
            Get
                Return Me.delivery_address_codeField
            End Get
            Set(ByVal value As String)
                Me.delivery_address_codeField = value
            End Set
        End Property
    End Class

#End Region

#Region "BRITETECOutgoingOrderUpdateLine"

    ''' <summary>
    ''' Record for one order line, with the same serializer attributes as the header class. Several
    ''' property names, such as requested_delivery_date, confirmed_delivery_date, comments and
    ''' status, repeat header names, but they are separate fields on a separate object, so a line
    ''' value never replaces or inherits the header value.
    ''' </summary>
    <System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class BRITETECOutgoingOrderUpdateLine

        ''' <summary>
        ''' As in the header class, every field is a String that starts as Nothing, and a property
        ''' left unset is left out of the serialized line.
        ''' </summary>
        Private line_noField As String

        Private articlenrField As String

        Private product_codeField As String

        Private descriptionField As String

        Private unit_priceField As String

        Private price_quantityField As String

        Private quantityField As String

        Private weightField As String

        Private unit_of_measureField As String

        Private requested_delivery_dateField As String

        Private confirmed_delivery_dateField As String

        Private commentsField As String

        Private total_order_line_amountField As String

        Private total_order_line_weightField As String

        Private line_allowance_amountField As String

        Private statusField As String

        Private reference_line_noField As String

        Private product_ean_codeField As String

        ''' <summary>
        ''' The line number uses the schema integer type over a String, so a value such as "10" is
        ''' written as the text "10". Nothing here checks that line numbers are unique or ordered
        ''' across lines.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
        Public Property line_no() As String
            Get
                Return Me.line_noField
            End Get
            Set(ByVal value As String)
                ' The setter stores the value as given, so uniqueness, order and numeric form are
                ' left to whoever builds the lines.
                Me.line_noField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property articlenr() As String
            Get
                Return Me.articlenrField
            End Get
            Set(ByVal value As String)
                Me.articlenrField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property product_code() As String
            Get
                Return Me.product_codeField
            End Get
            Set(ByVal value As String)
                Me.product_codeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' The unit price is text, kept apart from the integer-typed quantity fields. Its decimal
        ''' format and currency follow the caller's formatting and the header's currency_code.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property unit_price() As String
            Get
                Return Me.unit_priceField
            End Get
            Set(ByVal value As String)
                Me.unit_priceField = value
            End Set
        End Property

        ''' <summary>
        ''' This is an integer-typed String like quantity. No shown code multiplies unit_price,
        ''' price_quantity or quantity, so total_order_line_amount is not derived from them here and
        ''' must be set on its own.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
        Public Property price_quantity() As String
            Get
                Return Me.price_quantityField
            End Get
            Set(ByVal value As String)
                Me.price_quantityField = value
            End Set
        End Property

        ''' <summary>
        ''' The quantity keeps the schema integer type over a String, so a value such as "25"
        ''' travels as digits only.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>
        Public Property quantity() As String
            Get
                Return Me.quantityField
            End Get
            Set(ByVal value As String)
                Me.quantityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property weight() As String
            Get
                Return Me.weightField
            End Get
            Set(ByVal value As String)
                Me.weightField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property unit_of_measure() As String
            Get
                Return Me.unit_of_measureField
            End Get
            Set(ByVal value As String)
                Me.unit_of_measureField = value
            End Set
        End Property

        ''' <summary>
        ''' This per-line date sits apart from the header's requested_delivery_date. When the caller
        ''' leaves it as Nothing, the attribute is left out for this line only.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property requested_delivery_date() As String
            Get
                Return Me.requested_delivery_dateField
            End Get
            Set(ByVal value As String)
                Me.requested_delivery_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property confirmed_delivery_date() As String
            Get
                Return Me.confirmed_delivery_dateField
            End Get
            Set(ByVal value As String)
                Me.confirmed_delivery_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property comments() As String
            Get
                Return Me.commentsField
            End Get
            Set(ByVal value As String)
                Me.commentsField = value
            End Set
        End Property

        ''' <summary>
        ''' The line amount and line weight totals are stored strings. No shown code checks them
        ''' against the header totals or against each other.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property total_order_line_amount() As String
            Get
                Return Me.total_order_line_amountField
            End Get
            Set(ByVal value As String)
                Me.total_order_line_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property total_order_line_weight() As String
            Get
                Return Me.total_order_line_weightField
            End Get
            Set(ByVal value As String)
                Me.total_order_line_weightField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property line_allowance_amount() As String
            Get
                Return Me.line_allowance_amountField
            End Get
            Set(ByVal value As String)
                Me.line_allowance_amountField = value
            End Set
        End Property

        ''' <summary>
        ''' The line status is free text set per line. It does not come from the header status.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As String)
                Me.statusField = value
            End Set
        End Property

        ''' <summary>
        ''' This has no integer data type, unlike line_no, so it may hold any text. Nothing checks
        ''' that it matches the line_no of another line.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property reference_line_no() As String
            Get
                Return Me.reference_line_noField
            End Get
            Set(ByVal value As String)
                Me.reference_line_noField = value
            End Set
        End Property

        ''' <summary>
        ''' This is an unchecked string, so no length or check-digit validation happens before it is
        ''' written.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property product_ean_code() As String
            Get
                Return Me.product_ean_codeField
            End Get
            Set(ByVal value As String)
                Me.product_ean_codeField = value
            End Set
        End Property
    End Class

#End Region

#End Region

End Namespace
