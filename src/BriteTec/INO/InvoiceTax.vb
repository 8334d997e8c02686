' Maps one invoice tax line onto an XML element whose data is carried entirely in attributes, for
' reading and writing with XmlSerializer. Each public property only stores and returns its private
' field, so the class does no checking or conversion. Percentages and amounts are held as text, so
' a value read in is written back unchanged. The integer charge number is paired with a Boolean
' flag that decides whether that attribute appears at all.
Option Strict Off
Option Explicit On

Namespace BriteTec.INO

    ''' <summary>
    ''' With an anonymous type and an empty namespace, the element is matched only by its local
    ''' name, as a root in no XML namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class InvoiceTax

        Private line_noField As String

        ''' <summary>
        ''' An Integer cannot be null, so zero is both the default and a real value; the flag below
        ''' tells the serializer whether to write it.
        ''' </summary>
        Private charge_noField As Integer

        Private charge_noFieldSpecified As Boolean

        Private type_of_taxField As String

        ''' <summary>
        ''' Held as a string, so no rounding or culture-specific number formatting is applied;
        ''' callers parse and format the value themselves.
        ''' </summary>
        Private tax_percentageField As String

        Private tax_categoryField As String

        Private taxable_amountField As String

        Private tax_amountField As String

        Private tax_amount_vat_currencyField As String

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property line_no() As String
            Get
                Return Me.line_noField
            End Get
            Set(ByVal value As String)
                Me.line_noField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property charge_no() As Integer
            Get
                Return Me.charge_noField
            End Get
            Set(ByVal value As Integer)
                Me.charge_noField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer treats a Boolean named after a member plus Specified as that member's
        ''' presence flag: when False, charge_no is left out on write, so setting charge_no alone
        ''' does not emit it.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property charge_noSpecified() As Boolean
            Get
                Return Me.charge_noFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.charge_noFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property type_of_tax() As String
            Get
                Return Me.type_of_taxField
            End Get
            Set(ByVal value As String)
                Me.type_of_taxField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property tax_percentage() As String
            Get
                Return Me.tax_percentageField
            End Get
            Set(ByVal value As String)
                Me.tax_percentageField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property tax_category() As String
            Get
                Return Me.tax_categoryField
            End Get
            Set(ByVal value As String)
                Me.tax_categoryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property taxable_amount() As String
            Get
                Return Me.taxable_amountField
            End Get
            Set(ByVal value As String)
                Me.taxable_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property tax_amount() As String
            Get
                Return Me.tax_amountField
            End Get
            Set(ByVal value As String)
                Me.tax_amountField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property tax_amount_vat_currency() As String
            Get
                Return Me.tax_amount_vat_currencyField
            End Get
            Set(ByVal value As String)
                Me.tax_amount_vat_currencyField = value
            End Set
        End Property
    End Class

End Namespace
