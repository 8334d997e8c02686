Option Strict Off
Option Explicit On

Namespace BriteTec.INO
    ''' <summary>
    ''' This class is built the same way as InvoiceHead. It maps an InvoiceLine root element in no
    ''' namespace, and every value is an attribute named exactly as its property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class InvoiceLine

        ''' <summary>
        ''' All values are text except reference_line_no, so only that one can make reading a file
        ''' fail on its content.
        ''' </summary>
        Private line_noField As String

        ''' <summary>
        ''' The Integer cannot hold Nothing, so the flag below records whether the attribute was
        ''' present at all.
        ''' </summary>
        Private reference_line_noField As Integer

        ''' <summary>
        ''' The flag defaults to False on construction. Under a binary or SOAP formatter it is
        ''' stored under this field name, which differs from the property name the XML serializer
        ''' uses.
        ''' </summary>
        Private reference_line_noFieldSpecified As Boolean

        ''' <summary>
        ''' Each line carries its own despatch_advice_number. The lines read for one head are not
        ''' required to share a value, and none is checked against the head's.
        ''' </summary>
        Private despatch_advice_numberField As String

        ''' <summary>
        ''' orderId on the line has the same camel-case attribute name as on InvoiceHead. Nothing
        ''' checks that a line's orderId matches that of the head it is read with.
        ''' </summary>
        Private orderIdField As String

        ''' <summary>
        ''' order_line_no is text and has no link in code to line_no or reference_line_no. "1" and
        ''' "0001" stay different values until a caller normalizes them.
        ''' </summary>
        Private order_line_noField As String

        Private purchase_order_numberField As String

        Private factory_order_numberField As String

        ''' <summary>
        ''' cause_of_claim and claim_number are optional and independent, so a line may carry either
        ''' one without the other.
        ''' </summary>
        Private cause_of_claimField As String

        Private claim_numberField As String

        ''' <summary>
        ''' articlenr, product_code and product_ean_code are three separate identifiers. None is
        ''' derived from another, and the EAN code's check digit is not verified.
        ''' </summary>
        Private articlenrField As String

        Private product_codeField As String

        Private product_ean_codeField As String

        ''' <summary>
        ''' country_of_origin_code is unchecked text, like the country fields on the head.
        ''' </summary>
        Private country_of_origin_codeField As String

        ''' <summary>
        ''' Price and quantity fields are text, so "12,50" and "12.50" both load unchanged. What
        ''' they mean depends on the culture a caller uses to parse them.
        ''' </summary>
        Private unit_priceField As String

        ''' <summary>
        ''' price_quantity is carried beside unit_price, and this class applies it to no amount.
        ''' </summary>
        Private price_quantityField As String

        Private invoice_quantityField As String

        Private delivered_quantityField As String

        ''' <summary>
        ''' unit_of_measure is free text compared by nothing here, so "pcs" and "PCS" are different
        ''' strings.
        ''' </summary>
        Private unit_of_measureField As String

        ''' <summary>
        ''' The three line dates are separate from the head's dates. This includes
        ''' actual_delivery_date, which shares its name with a head attribute, and no fallback to
        ''' the head happens here.
        ''' </summary>
        Private confirmed_delivery_dateField As String

        Private actual_delivery_dateField As String

        Private reference_dateField As String

        Private commentsField As String

        ''' <summary>
        ''' The seven line_delivery fields mirror the head's delivery group under a line_delivery_
        ''' prefix. Their attribute names therefore differ from the head's, and a file using the
        ''' head's names here leaves them Nothing.
        ''' </summary>
        Private line_delivery_company_nameField As String

        Private line_delivery_business_unitField As String

        Private line_delivery_address1Field As String

        Private line_delivery_address2Field As String

        Private line_delivery_zipField As String

        Private line_delivery_cityField As String

        Private line_delivery_countryField As String

        ''' <summary>
        ''' customs_tariff stays text, so leading zeros and separators in a tariff code survive the
        ''' round trip.
        ''' </summary>
        Private customs_tariffField As String

        ''' <summary>
        ''' packaging_fee and additional_fee share names with head attributes, but line values are
        ''' not summed into the head's fees.
        ''' </summary>
        Private packaging_feeField As String

        Private additional_feeField As String

        Private line_allowance_percentageField As String

        ''' <summary>
        ''' The allowance amount may be set without the percentage, or the other way round, and both
        ''' load.
        ''' </summary>
        Private line_allowance_amountField As String

        Private line_tax_percentageField As String

        ''' <summary>
        ''' line_tax_amount is not added into the head's total_tax_amount by either class.
        ''' </summary>
        Private line_tax_amountField As String

        ''' <summary>
        ''' line_amount and line_amount_excluding_tax are stored separately. A line with 100.00 and
        ''' 80.00 and a line_tax_amount of 25.00 loads even though 100.00 minus 80.00 is 20.00.
        ''' </summary>
        Private line_amountField As String

        Private line_amount_excluding_taxField As String

        ''' <summary>
        ''' description is an attribute value, so the serializer escapes characters such as &amp;
        ''' and quotes on write and restores them on read.
        ''' </summary>
        Private descriptionField As String

        ''' <summary>
        ''' weight has no unit attribute beside it, so the unit is not recorded in this class.
        ''' </summary>
        Private weightField As String

        ''' <summary>
        ''' line_no is text while reference_line_no is an Integer. Comparing "007" with 7 as text
        ''' does not match, so convert before comparing the two.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_no() As String
            Get
                ' line_no is returned exactly as read, with no padding or trimming, so "7" and
                ' "007" are different line numbers here.
                Return Me.line_noField
            End Get
            Set(ByVal value As String)
                Me.line_noField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer writes this attribute only when reference_line_noSpecified is True, so
        ''' setting the value alone leaves it out of the file. On read, the flag becomes True when
        ''' the attribute is present. Text that is not a valid Int32, such as "", "3.0" or anything
        ''' above 2147483647, makes deserialization throw instead of yielding a value.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property reference_line_no() As Integer
            Get
                ' On read, the serializer parses the attribute with invariant-culture rules, so
                ' "1,000" fails on every machine. An explicit "0" and an absent attribute give the
                ' same value here, and only the flag tells them apart.
                Return Me.reference_line_noField
            End Get
            Set(ByVal value As Integer)
                ' The setter accepts any Int32, including 0 and negative numbers, and leaves the
                ' Specified flag as it was. The serializer writes the value in invariant digits,
                ' so -1 appears as "-1".
                Me.reference_line_noField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. The serializer links it to
        ''' reference_line_no only through the exact name suffix "Specified", so both names must
        ''' change together. After reading a file without the attribute, the value is 0 and the flag
        ''' is False, so check the flag before treating 0 as a line number.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property reference_line_noSpecified() As Boolean
            Get
                ' The serializer reads this flag once per write to decide whether
                ' reference_line_no is emitted.
                Return Me.reference_line_noFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                ' Setting the flag to True without assigning a value makes the next write emit
                ' reference_line_no="0". Setting it to False hides a stored value without clearing
                ' it.
                Me.reference_line_noFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property despatch_advice_number() As String
            Get
                Return Me.despatch_advice_numberField
            End Get
            Set(ByVal value As String)
                ' The setter stores the text without comparing it to any head, so lines for
                ' different despatch advices can be mixed freely.
                Me.despatch_advice_numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property orderId() As String
            Get
                Return Me.orderIdField
            End Get
            Set(ByVal value As String)
                Me.orderIdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property order_line_no() As String
            Get
                Return Me.order_line_noField
            End Get
            Set(ByVal value As String)
                Me.order_line_noField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property purchase_order_number() As String
            Get
                Return Me.purchase_order_numberField
            End Get
            Set(ByVal value As String)
                Me.purchase_order_numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_order_number() As String
            Get
                Return Me.factory_order_numberField
            End Get
            Set(ByVal value As String)
                Me.factory_order_numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property cause_of_claim() As String
            Get
                Return Me.cause_of_claimField
            End Get
            Set(ByVal value As String)
                Me.cause_of_claimField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property claim_number() As String
            Get
                Return Me.claim_numberField
            End Get
            Set(ByVal value As String)
                Me.claim_numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property articlenr() As String
            Get
                Return Me.articlenrField
            End Get
            Set(ByVal value As String)
                Me.articlenrField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property product_code() As String
            Get
                Return Me.product_codeField
            End Get
            Set(ByVal value As String)
                Me.product_codeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property product_ean_code() As String
            Get
                Return Me.product_ean_codeField
            End Get
            Set(ByVal value As String)
                Me.product_ean_codeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property country_of_origin_code() As String
            Get
                Return Me.country_of_origin_codeField
            End Get
            Set(ByVal value As String)
                Me.country_of_origin_codeField = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing here derives line_amount from price and quantities. A line with unit_price
        ''' 12.50, invoice_quantity 4 and line_amount 60.00 loads as it stands.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property unit_price() As String
            Get
                Return Me.unit_priceField
            End Get
            Set(ByVal value As String)
                ' The setter keeps the price text exactly, so a price written with a thousands
                ' separator stays as given until a caller parses it.
                Me.unit_priceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property price_quantity() As String
            Get
                Return Me.price_quantityField
            End Get
            Set(ByVal value As String)
                Me.price_quantityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoice_quantity() As String
            Get
                Return Me.invoice_quantityField
            End Get
            Set(ByVal value As String)
                Me.invoice_quantityField = value
            End Set
        End Property

        ''' <summary>
        ''' The delivered and invoiced quantities are separate texts and are not compared. A
        ''' difference between them is kept, not flagged.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivered_quantity() As String
            Get
                Return Me.delivered_quantityField
            End Get
            Set(ByVal value As String)
                Me.delivered_quantityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property unit_of_measure() As String
            Get
                Return Me.unit_of_measureField
            End Get
            Set(ByVal value As String)
                Me.unit_of_measureField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property confirmed_delivery_date() As String
            Get
                Return Me.confirmed_delivery_dateField
            End Get
            Set(ByVal value As String)
                Me.confirmed_delivery_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property actual_delivery_date() As String
            Get
                Return Me.actual_delivery_dateField
            End Get
            Set(ByVal value As String)
                Me.actual_delivery_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property reference_date() As String
            Get
                Return Me.reference_dateField
            End Get
            Set(ByVal value As String)
                Me.reference_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property comments() As String
            Get
                Return Me.commentsField
            End Get
            Set(ByVal value As String)
                Me.commentsField = value
            End Set
        End Property

        ''' <summary>
        ''' These line delivery fields are independent of the head's delivery address. Nothing here
        ''' falls back to the head's values when they are Nothing or empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_delivery_company_name() As String
            Get
                Return Me.line_delivery_company_nameField
            End Get
            Set(ByVal value As String)
                Me.line_delivery_company_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_delivery_business_unit() As String
            Get
                Return Me.line_delivery_business_unitField
            End Get
            Set(ByVal value As String)
                Me.line_delivery_business_unitField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_delivery_address1() As String
            Get
                Return Me.line_delivery_address1Field
            End Get
            Set(ByVal value As String)
                Me.line_delivery_address1Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_delivery_address2() As String
            Get
                Return Me.line_delivery_address2Field
            End Get
            Set(ByVal value As String)
                Me.line_delivery_address2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_delivery_zip() As String
            Get
                Return Me.line_delivery_zipField
            End Get
            Set(ByVal value As String)
                Me.line_delivery_zipField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_delivery_city() As String
            Get
                Return Me.line_delivery_cityField
            End Get
            Set(ByVal value As String)
                Me.line_delivery_cityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_delivery_country() As String
            Get
                Return Me.line_delivery_countryField
            End Get
            Set(ByVal value As String)
                Me.line_delivery_countryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property customs_tariff() As String
            Get
                Return Me.customs_tariffField
            End Get
            Set(ByVal value As String)
                Me.customs_tariffField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property packaging_fee() As String
            Get
                Return Me.packaging_feeField
            End Get
            Set(ByVal value As String)
                Me.packaging_feeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property additional_fee() As String
            Get
                Return Me.additional_feeField
            End Get
            Set(ByVal value As String)
                Me.additional_feeField = value
            End Set
        End Property

        ''' <summary>
        ''' Percentages are text, so whether "25" or "0.25" means a quarter is not fixed here. The
        ''' allowance and tax amounts are not computed from them.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_allowance_percentage() As String
            Get
                Return Me.line_allowance_percentageField
            End Get
            Set(ByVal value As String)
                Me.line_allowance_percentageField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_allowance_amount() As String
            Get
                Return Me.line_allowance_amountField
            End Get
            Set(ByVal value As String)
                Me.line_allowance_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_tax_percentage() As String
            Get
                Return Me.line_tax_percentageField
            End Get
            Set(ByVal value As String)
                Me.line_tax_percentageField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_tax_amount() As String
            Get
                Return Me.line_tax_amountField
            End Get
            Set(ByVal value As String)
                Me.line_tax_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_amount() As String
            Get
                Return Me.line_amountField
            End Get
            Set(ByVal value As String)
                ' The setter does not touch line_amount_excluding_tax or line_tax_amount, so
                ' changing one amount leaves the others as they were.
                Me.line_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_amount_excluding_tax() As String
            Get
                Return Me.line_amount_excluding_taxField
            End Get
            Set(ByVal value As String)
                Me.line_amount_excluding_taxField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property weight() As String
            Get
                Return Me.weightField
            End Get
            Set(ByVal value As String)
                ' weight is written back exactly as stored, and Nothing leaves it out of the
                ' output like any other string property.
                Me.weightField = value
            End Set
        End Property
    End Class

End Namespace
