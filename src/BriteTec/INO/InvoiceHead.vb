Option Strict Off
Option Explicit On

Namespace BriteTec.INO
    ''' <summary>
    ''' The xsd tool produces this class from a schema, and rerunning the tool overwrites this file,
    ''' so format changes belong in the schema rather than here. The root element must be named
    ''' InvoiceHead and carry no namespace. A document whose root declares a namespace fails to
    ''' deserialize with an "was not expected" error. DebuggerStepThrough makes the debugger skip
    ''' these accessors, so put breakpoints in callers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class InvoiceHead

        ''' <summary>
        ''' Every field is a String, so the serializer copies text in and out without checking it.
        ''' Amounts, dates, rates and codes keep exactly the text the file held, and a malformed
        ''' value only surfaces when a caller parses it. Because the class is Serializable, a binary
        ''' or SOAP formatter stores these private fields by name. Renaming a field breaks such
        ''' stored data even though the XML output does not change.
        ''' </summary>
        Private briteTecFactory_SalesNumberField As String

        ''' <summary>
        ''' The sales company's VAT number and the factory company's VAT number are two independent
        ''' strings. Nothing here compares them or checks either one's form, so identical, blank or
        ''' swapped values load as they stand.
        ''' </summary>
        Private salescompany_vat_numberField As String

        Private factorycompany_vat_numberField As String

        ''' <summary>
        ''' orderId, purchase_order_number and factory_order_number are three unrelated attributes
        ''' in this class. Setting one never fills, clears or checks the others, so a file may carry
        ''' any combination of them.
        ''' </summary>
        Private orderIdField As String

        ''' <summary>
        ''' invoice_type is free text here. The class limits it to no list of values, so an
        ''' unexpected type code reaches the caller unchanged, and any branching on it belongs in
        ''' the caller.
        ''' </summary>
        Private invoice_typeField As String

        Private purchase_order_numberField As String

        Private factory_order_numberField As String

        ''' <summary>
        ''' Identifiers held as text keep their exact form. "00042" stays "00042", whereas
        ''' converting it to an Integer would give 42 and drop the leading zeros that a partner may
        ''' rely on when matching.
        ''' </summary>
        Private invoice_numberField As String

        ''' <summary>
        ''' reference_to_invoice is only a string. No lookup of the referenced invoice happens here,
        ''' and this class treats a head with the field set exactly like one without it.
        ''' </summary>
        Private reference_to_invoiceField As String

        ''' <summary>
        ''' despatch_advice_number also exists on InvoiceLine. The two classes are separate root
        ''' elements, and nothing compares the head's value with the values on any lines.
        ''' </summary>
        Private despatch_advice_numberField As String

        ''' <summary>
        ''' The five date fields from here to exchange_rate_date hold raw text. Two files that write
        ''' dates in different layouts both load, and only a caller's parse shows which layout was
        ''' used.
        ''' </summary>
        Private invoice_dateField As String

        Private invoice_due_dateField As String

        Private actual_delivery_dateField As String

        Private shipping_dateField As String

        Private exchange_rate_dateField As String

        ''' <summary>
        ''' payment_instructions is an attribute value, so the serializer escapes characters such as
        ''' &amp; and &lt; on write and restores them on read. The text round-trips without breaking
        ''' the XML around it.
        ''' </summary>
        Private payment_instructionsField As String

        ''' <summary>
        ''' The factory, delivery and invoicing addresses are three parallel groups of seven strings
        ''' each: company name, business unit, two address lines, zip, city and country. Nothing
        ''' copies one group into another.
        ''' </summary>
        Private factory_company_nameField As String

        Private factory_business_unitField As String

        Private factory_address1Field As String

        Private factory_address2Field As String

        ''' <summary>
        ''' Postal codes stay text, so a code with a leading zero such as "01234" keeps it. Codes
        ''' that contain letters or spaces also load unchanged.
        ''' </summary>
        Private factory_zipField As String

        Private factory_cityField As String

        ''' <summary>
        ''' The country is whatever text the file gives. It is not checked against any code list, so
        ''' a full country name and a two-letter code are accepted alike.
        ''' </summary>
        Private factory_countryField As String

        ''' <summary>
        ''' The delivery fields are filled only from their own attributes. When the file has none of
        ''' them, all seven stay Nothing rather than taking the factory or invoicing address.
        ''' </summary>
        Private delivery_company_nameField As String

        Private delivery_business_unitField As String

        Private delivery_address1Field As String

        Private delivery_address2Field As String

        Private delivery_zipField As String

        Private delivery_cityField As String

        Private delivery_countryField As String

        ''' <summary>
        ''' The invoicing group likewise stands alone. Deciding whether the goods and the bill go to
        ''' the same place means comparing this group with the delivery group in calling code.
        ''' </summary>
        Private invoicing_company_nameField As String

        Private invoicing_business_unitField As String

        Private invoicing_address1Field As String

        Private invoicing_address2Field As String

        Private invoicing_zipField As String

        Private invoicing_cityField As String

        Private invoicing_countryField As String

        ''' <summary>
        ''' organisation_number is separate from both VAT numbers and is neither derived from nor
        ''' checked against them.
        ''' </summary>
        Private organisation_numberField As String

        ''' <summary>
        ''' Each id here has a matching name field. The pair is stored side by side without any
        ''' lookup, so an id and a name that disagree both load as given.
        ''' </summary>
        Private terms_of_payment_idField As String

        Private terms_of_payment_nameField As String

        ''' <summary>
        ''' The delivery mode uses the same id and name pairing as the terms of payment, and it has
        ''' the same lack of cross-checks.
        ''' </summary>
        Private mode_of_delivery_idField As String

        Private mode_of_delivery_nameField As String

        ''' <summary>
        ''' The four financial institution fields describe one account as separate strings. None is
        ''' required, so a file may carry a SWIFT id with no account holder, or the other way round.
        ''' </summary>
        Private financial_institution_account_holder_idField As String

        Private financial_institution_account_holder_nameField As String

        Private financial_institution_nameField As String

        ''' <summary>
        ''' The SWIFT id's length and characters are not checked, so a mistyped code surfaces only
        ''' where a caller uses it.
        ''' </summary>
        Private financial_institution_swift_idField As String

        ''' <summary>
        ''' netting_payer and netting_payee are plain text with no link to the company, VAT or
        ''' organisation fields above.
        ''' </summary>
        Private netting_payerField As String

        Private netting_payeeField As String

        ''' <summary>
        ''' delay_interest is text with no unit fixed here, so this class does not settle whether
        ''' "8" is a percentage or an amount.
        ''' </summary>
        Private delay_interestField As String

        ''' <summary>
        ''' comments is stored as an attribute of the root element, not as element content, so even
        ''' a long free text lives inside one attribute value.
        ''' </summary>
        Private commentsField As String

        ''' <summary>
        ''' The contact fields carry no format checks. An email without an @ sign or a telephone
        ''' number containing letters loads without error.
        ''' </summary>
        Private factory_contact_nameField As String

        Private factory_contact_emailField As String

        Private factory_contact_telephoneField As String

        ''' <summary>
        ''' customer_reference is independent of purchase_order_number and orderId, and nothing
        ''' fills one from another.
        ''' </summary>
        Private customer_referenceField As String

        ''' <summary>
        ''' currency_code pairs with the plain amounts below only by naming, and home_currency_code
        ''' pairs with the *_home_currency totals the same way. The pairing exists only in the
        ''' names.
        ''' </summary>
        Private currency_codeField As String

        Private home_currency_codeField As String

        ''' <summary>
        ''' currency_code_vat may differ from currency_code. No tax amount in this class is
        ''' converted into it.
        ''' </summary>
        Private currency_code_vatField As String

        ''' <summary>
        ''' The six fee and charge fields are each optional. An absent fee reads back as Nothing,
        ''' not "0", and Decimal.Parse(Nothing) throws, so code that sums fees must handle Nothing
        ''' first.
        ''' </summary>
        Private credit_feeField As String

        Private administration_feeField As String

        Private packaging_feeField As String

        Private freight_chargeField As String

        Private limit_chargeField As String

        Private additional_feeField As String

        ''' <summary>
        ''' Most totals come in pairs of an invoice-currency value and a home-currency value. Each
        ''' half is set separately, so one can be present while the other is Nothing.
        ''' </summary>
        Private total_invoice_amountField As String

        Private total_invoice_amount_home_currencyField As String

        ''' <summary>
        ''' total_line_amount is not summed from InvoiceLine objects. InvoiceHead has no property
        ''' that holds lines, so a head and its lines are read as separate root elements and nothing
        ''' in either class links them.
        ''' </summary>
        Private total_line_amountField As String

        Private total_invoice_amount_excluding_taxField As String

        Private total_invoice_amount_excluding_tax_home_currencyField As String

        ''' <summary>
        ''' total_allowance_amount and total_allowances_and_charges are distinct attributes. Neither
        ''' is computed from the other or from the fee fields.
        ''' </summary>
        Private total_allowance_amountField As String

        Private total_tax_amountField As String

        Private total_tax_amount_home_currencyField As String

        ''' <summary>
        ''' Nothing here requires reference_to_invoice to be set when these original-invoice tax
        ''' totals are, or the reverse.
        ''' </summary>
        Private total_tax_amount_original_invoiceField As String

        Private total_tax_amount_original_invoice_home_currencyField As String

        Private total_allowances_and_chargesField As String

        ''' <summary>
        ''' Nothing restricts the sign or size of the rounding amount, so a negative text such as
        ''' "-0.02" loads as readily as a positive one.
        ''' </summary>
        Private rounding_amountField As String

        ''' <summary>
        ''' non_taxable_amount is not added to or subtracted from any total in this class.
        ''' </summary>
        Private non_taxable_amountField As String

        ''' <summary>
        ''' The direction of the rate is not fixed here. This class does not state whether "10.5"
        ''' converts the invoice currency to the home currency or the reverse.
        ''' </summary>
        Private exchange_rateField As String

        ''' <summary>
        ''' The class declares no constructor, so VB supplies the public parameterless one that
        ''' XmlSerializer needs. Adding a constructor with parameters without also declaring a
        ''' parameterless one makes creating the serializer throw.
        ''' </summary>
        Private message_versionField As String

        ''' <summary>
        ''' Each property maps to an XML attribute of exactly the same name on the root element, and
        ''' XML names are case-sensitive. Renaming a property, or changing this one's leading
        ''' capital, changes which attribute is read and written. Nothing omits the attribute on
        ''' write, and an absent attribute reads back as Nothing. An empty string writes the
        ''' attribute with an empty value, so readers can tell the two apart.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property BriteTecFactory_SalesNumber() As String
            Get
                ' The getter returns the stored string unchanged, and no trimming happens on read,
                ' so leading or trailing spaces inside the attribute value in the file are kept.
                Return Me.briteTecFactory_SalesNumberField
            End Get
            Set(ByVal value As String)
                ' During reading, the serializer calls this setter once for each attribute it
                ' finds. The setter stores the value with no check or length limit and raises no
                ' change notification, so bound views do not see updates.
                Me.briteTecFactory_SalesNumberField = value
            End Set
        End Property

        ''' <summary>
        ''' The XmlAttribute on each property here gives no explicit name, so the CLR property name
        ''' itself is the XML attribute name. Any rename is therefore a format change.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property salescompany_vat_number() As String
            Get
                Return Me.salescompany_vat_numberField
            End Get
            Set(ByVal value As String)
                Me.salescompany_vat_numberField = value
            End Set
        End Property

        ''' <summary>
        ''' "factorycompany" is run together without an underscore, unlike factory_company_name. The
        ''' attribute keeps that exact spelling, so aligning the two names would stop this value
        ''' from being read.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factorycompany_vat_number() As String
            Get
                Return Me.factorycompany_vat_numberField
            End Get
            Set(ByVal value As String)
                Me.factorycompany_vat_numberField = value
            End Set
        End Property

        ''' <summary>
        ''' This name is camel case, unlike the underscored names around it, and must keep that form
        ''' to match the attribute name.
        ''' </summary>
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
        Public Property invoice_type() As String
            Get
                Return Me.invoice_typeField
            End Get
            Set(ByVal value As String)
                Me.invoice_typeField = value
            End Set
        End Property

        ''' <summary>
        ''' purchase_order_number also appears on InvoiceLine under the same attribute name, but the
        ''' head's value and the lines' values are never compared.
        ''' </summary>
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
        Public Property invoice_number() As String
            Get
                Return Me.invoice_numberField
            End Get
            Set(ByVal value As String)
                Me.invoice_numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property reference_to_invoice() As String
            Get
                Return Me.reference_to_invoiceField
            End Get
            Set(ByVal value As String)
                Me.reference_to_invoiceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property despatch_advice_number() As String
            Get
                Return Me.despatch_advice_numberField
            End Get
            Set(ByVal value As String)
                Me.despatch_advice_numberField = value
            End Set
        End Property

        ''' <summary>
        ''' Dates are plain text with no format enforced. Converting one to a DateTime needs the
        ''' partner's format given explicitly. Nothing here checks the dates against each other, so
        ''' a due date earlier than the invoice date loads without error.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoice_date() As String
            Get
                ' The getter returns Nothing for a file without this attribute, so any date parse
                ' of this value needs a Nothing check first.
                Return Me.invoice_dateField
            End Get
            Set(ByVal value As String)
                Me.invoice_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoice_due_date() As String
            Get
                Return Me.invoice_due_dateField
            End Get
            Set(ByVal value As String)
                Me.invoice_due_dateField = value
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
        Public Property shipping_date() As String
            Get
                Return Me.shipping_dateField
            End Get
            Set(ByVal value As String)
                Me.shipping_dateField = value
            End Set
        End Property

        ''' <summary>
        ''' The exchange rate date, like the rate itself, is stored as given and is not checked to
        ''' match any other date on the invoice.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property exchange_rate_date() As String
            Get
                Return Me.exchange_rate_dateField
            End Get
            Set(ByVal value As String)
                Me.exchange_rate_dateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property payment_instructions() As String
            Get
                Return Me.payment_instructionsField
            End Get
            Set(ByVal value As String)
                Me.payment_instructionsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_company_name() As String
            Get
                Return Me.factory_company_nameField
            End Get
            Set(ByVal value As String)
                Me.factory_company_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_business_unit() As String
            Get
                Return Me.factory_business_unitField
            End Get
            Set(ByVal value As String)
                Me.factory_business_unitField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_address1() As String
            Get
                Return Me.factory_address1Field
            End Get
            Set(ByVal value As String)
                Me.factory_address1Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_address2() As String
            Get
                Return Me.factory_address2Field
            End Get
            Set(ByVal value As String)
                Me.factory_address2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_zip() As String
            Get
                Return Me.factory_zipField
            End Get
            Set(ByVal value As String)
                Me.factory_zipField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_city() As String
            Get
                Return Me.factory_cityField
            End Get
            Set(ByVal value As String)
                Me.factory_cityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_country() As String
            Get
                Return Me.factory_countryField
            End Get
            Set(ByVal value As String)
                Me.factory_countryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivery_company_name() As String
            Get
                Return Me.delivery_company_nameField
            End Get
            Set(ByVal value As String)
                Me.delivery_company_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivery_business_unit() As String
            Get
                Return Me.delivery_business_unitField
            End Get
            Set(ByVal value As String)
                Me.delivery_business_unitField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivery_address1() As String
            Get
                Return Me.delivery_address1Field
            End Get
            Set(ByVal value As String)
                Me.delivery_address1Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivery_address2() As String
            Get
                Return Me.delivery_address2Field
            End Get
            Set(ByVal value As String)
                Me.delivery_address2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivery_zip() As String
            Get
                Return Me.delivery_zipField
            End Get
            Set(ByVal value As String)
                Me.delivery_zipField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivery_city() As String
            Get
                Return Me.delivery_cityField
            End Get
            Set(ByVal value As String)
                Me.delivery_cityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delivery_country() As String
            Get
                Return Me.delivery_countryField
            End Get
            Set(ByVal value As String)
                Me.delivery_countryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoicing_company_name() As String
            Get
                Return Me.invoicing_company_nameField
            End Get
            Set(ByVal value As String)
                Me.invoicing_company_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoicing_business_unit() As String
            Get
                Return Me.invoicing_business_unitField
            End Get
            Set(ByVal value As String)
                Me.invoicing_business_unitField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoicing_address1() As String
            Get
                Return Me.invoicing_address1Field
            End Get
            Set(ByVal value As String)
                Me.invoicing_address1Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoicing_address2() As String
            Get
                Return Me.invoicing_address2Field
            End Get
            Set(ByVal value As String)
                Me.invoicing_address2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoicing_zip() As String
            Get
                Return Me.invoicing_zipField
            End Get
            Set(ByVal value As String)
                Me.invoicing_zipField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoicing_city() As String
            Get
                Return Me.invoicing_cityField
            End Get
            Set(ByVal value As String)
                Me.invoicing_cityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property invoicing_country() As String
            Get
                Return Me.invoicing_countryField
            End Get
            Set(ByVal value As String)
                Me.invoicing_countryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property organisation_number() As String
            Get
                Return Me.organisation_numberField
            End Get
            Set(ByVal value As String)
                Me.organisation_numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property terms_of_payment_id() As String
            Get
                Return Me.terms_of_payment_idField
            End Get
            Set(ByVal value As String)
                Me.terms_of_payment_idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property terms_of_payment_name() As String
            Get
                Return Me.terms_of_payment_nameField
            End Get
            Set(ByVal value As String)
                Me.terms_of_payment_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property mode_of_delivery_id() As String
            Get
                Return Me.mode_of_delivery_idField
            End Get
            Set(ByVal value As String)
                Me.mode_of_delivery_idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property mode_of_delivery_name() As String
            Get
                Return Me.mode_of_delivery_nameField
            End Get
            Set(ByVal value As String)
                Me.mode_of_delivery_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property financial_institution_account_holder_id() As String
            Get
                Return Me.financial_institution_account_holder_idField
            End Get
            Set(ByVal value As String)
                Me.financial_institution_account_holder_idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property financial_institution_account_holder_name() As String
            Get
                Return Me.financial_institution_account_holder_nameField
            End Get
            Set(ByVal value As String)
                Me.financial_institution_account_holder_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property financial_institution_name() As String
            Get
                Return Me.financial_institution_nameField
            End Get
            Set(ByVal value As String)
                Me.financial_institution_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property financial_institution_swift_id() As String
            Get
                Return Me.financial_institution_swift_idField
            End Get
            Set(ByVal value As String)
                Me.financial_institution_swift_idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property netting_payer() As String
            Get
                Return Me.netting_payerField
            End Get
            Set(ByVal value As String)
                Me.netting_payerField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property netting_payee() As String
            Get
                Return Me.netting_payeeField
            End Get
            Set(ByVal value As String)
                Me.netting_payeeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property delay_interest() As String
            Get
                Return Me.delay_interestField
            End Get
            Set(ByVal value As String)
                Me.delay_interestField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property comments() As String
            Get
                Return Me.commentsField
            End Get
            Set(ByVal value As String)
                ' The setter does not filter characters. A value that contains a character XML
                ' does not allow, such as a NUL, makes writing the document throw rather than
                ' being dropped.
                Me.commentsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_contact_name() As String
            Get
                Return Me.factory_contact_nameField
            End Get
            Set(ByVal value As String)
                Me.factory_contact_nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_contact_email() As String
            Get
                Return Me.factory_contact_emailField
            End Get
            Set(ByVal value As String)
                ' The setter accepts any text, including Nothing, and the serializer writes it
                ' back exactly as stored.
                Me.factory_contact_emailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property factory_contact_telephone() As String
            Get
                Return Me.factory_contact_telephoneField
            End Get
            Set(ByVal value As String)
                Me.factory_contact_telephoneField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property customer_reference() As String
            Get
                Return Me.customer_referenceField
            End Get
            Set(ByVal value As String)
                Me.customer_referenceField = value
            End Set
        End Property

        ''' <summary>
        ''' The three currency codes are independent strings. Nothing here checks their form or ties
        ''' any amount to one of them, so an amount is only meaningful together with the code the
        ''' producer intended for it.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property currency_code() As String
            Get
                Return Me.currency_codeField
            End Get
            Set(ByVal value As String)
                ' The code is stored as given, with no case change. "eur" and "EUR" therefore stay
                ' different strings, and comparisons in callers must account for that.
                Me.currency_codeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property home_currency_code() As String
            Get
                Return Me.home_currency_codeField
            End Get
            Set(ByVal value As String)
                Me.home_currency_codeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property currency_code_vat() As String
            Get
                Return Me.currency_code_vatField
            End Get
            Set(ByVal value As String)
                Me.currency_code_vatField = value
            End Set
        End Property

        ''' <summary>
        ''' Fees and charges are text. Their sum is not compared with total_allowances_and_charges
        ''' or any other total, so inconsistent files load without complaint.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property credit_fee() As String
            Get
                Return Me.credit_feeField
            End Get
            Set(ByVal value As String)
                ' Any text is accepted here, including a negative or non-numeric value. The fee
                ' becomes a number only where a caller parses it.
                Me.credit_feeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property administration_fee() As String
            Get
                Return Me.administration_feeField
            End Get
            Set(ByVal value As String)
                Me.administration_feeField = value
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
        Public Property freight_charge() As String
            Get
                Return Me.freight_chargeField
            End Get
            Set(ByVal value As String)
                Me.freight_chargeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property limit_charge() As String
            Get
                Return Me.limit_chargeField
            End Get
            Set(ByVal value As String)
                Me.limit_chargeField = value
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
        ''' Totals are not computed from lines, fees or tax entries; each holds whatever was set or
        ''' read. For example, a file with total_invoice_amount 125.00,
        ''' total_invoice_amount_excluding_tax 100.00 and total_tax_amount 30.00 deserializes
        ''' without error. Any consistency check has to happen in the code that uses these values.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_invoice_amount() As String
            Get
                Return Me.total_invoice_amountField
            End Get
            Set(ByVal value As String)
                Me.total_invoice_amountField = value
            End Set
        End Property

        ''' <summary>
        ''' Home-currency amounts are not derived from exchange_rate. With exchange_rate "10.5" and
        ''' total_invoice_amount "100", this property keeps whatever text the file held rather than
        ''' 1050.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_invoice_amount_home_currency() As String
            Get
                Return Me.total_invoice_amount_home_currencyField
            End Get
            Set(ByVal value As String)
                Me.total_invoice_amount_home_currencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_line_amount() As String
            Get
                Return Me.total_line_amountField
            End Get
            Set(ByVal value As String)
                Me.total_line_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_invoice_amount_excluding_tax() As String
            Get
                Return Me.total_invoice_amount_excluding_taxField
            End Get
            Set(ByVal value As String)
                Me.total_invoice_amount_excluding_taxField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_invoice_amount_excluding_tax_home_currency() As String
            Get
                Return Me.total_invoice_amount_excluding_tax_home_currencyField
            End Get
            Set(ByVal value As String)
                Me.total_invoice_amount_excluding_tax_home_currencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_allowance_amount() As String
            Get
                Return Me.total_allowance_amountField
            End Get
            Set(ByVal value As String)
                Me.total_allowance_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_tax_amount() As String
            Get
                Return Me.total_tax_amountField
            End Get
            Set(ByVal value As String)
                Me.total_tax_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_tax_amount_home_currency() As String
            Get
                Return Me.total_tax_amount_home_currencyField
            End Get
            Set(ByVal value As String)
                Me.total_tax_amount_home_currencyField = value
            End Set
        End Property

        ''' <summary>
        ''' The original-invoice tax totals are separate text values. Nothing here reads them from
        ''' the invoice named in reference_to_invoice.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_tax_amount_original_invoice() As String
            Get
                Return Me.total_tax_amount_original_invoiceField
            End Get
            Set(ByVal value As String)
                Me.total_tax_amount_original_invoiceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_tax_amount_original_invoice_home_currency() As String
            Get
                Return Me.total_tax_amount_original_invoice_home_currencyField
            End Get
            Set(ByVal value As String)
                Me.total_tax_amount_original_invoice_home_currencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property total_allowances_and_charges() As String
            Get
                Return Me.total_allowances_and_chargesField
            End Get
            Set(ByVal value As String)
                Me.total_allowances_and_chargesField = value
            End Set
        End Property

        ''' <summary>
        ''' The rounding amount is not applied to any total here; it is carried as text alongside
        ''' them.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property rounding_amount() As String
            Get
                Return Me.rounding_amountField
            End Get
            Set(ByVal value As String)
                Me.rounding_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property non_taxable_amount() As String
            Get
                Return Me.non_taxable_amountField
            End Get
            Set(ByVal value As String)
                Me.non_taxable_amountField = value
            End Set
        End Property

        ''' <summary>
        ''' The rate is text, and its decimal separator passes through untouched. Parsing must name
        ''' a culture explicitly. For example, Decimal.Parse("1.25") under a culture that uses the
        ''' comma as decimal separator treats the period as a group separator and yields 125.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property exchange_rate() As String
            Get
                ' The getter hands back the raw text, so each caller that needs a number repeats
                ' the parse, and each must use the same culture to get the same value.
                Return Me.exchange_rateField
            End Get
            Set(ByVal value As String)
                Me.exchange_rateField = value
            End Set
        End Property

        ''' <summary>
        ''' By default XmlSerializer skips attributes this class does not declare, and declared
        ''' attributes missing from the file stay Nothing. A file written for another message
        ''' version therefore loads without error. Only the serializer's UnknownAttribute event
        ''' reveals attributes that were dropped.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property message_version() As String
            Get
                ' A file written without message_version still loads completely. The getter then
                ' returns Nothing, and no other property changes how it is read.
                Return Me.message_versionField
            End Get
            Set(ByVal value As String)
                Me.message_versionField = value
            End Set
        End Property
    End Class

End Namespace
