Imports System.Xml.Serialization
Namespace BriteTec.COI

#Region "BRITETECOutgoingOrderLine"

    ''' <summary>
    ''' One line of a customer order handed to Common.FillSalesOrder, in the form of the order
    ''' messages beside it (POU): every value is text mapped to an XML attribute, so no parsing,
    ''' range check or format check happens here. FillSalesOrder parses quantity and unit_price.
    ''' </summary>
    <System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class BRITETECOutgoingOrderLine

        Private line_noField As String

        Private articlenrField As String

        Private descriptionField As String

        Private unit_priceField As String

        Private quantityField As String

        ''' <summary>
        ''' The line's number in the order, used to name the line in messages.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property line_no() As String
            Get
                Return Me.line_noField
            End Get
            Set(ByVal value As String)
                Me.line_noField = value
            End Set
        End Property

        ''' <summary>
        ''' The article code as the partner sends it. It is mapped to a component by the caller's
        ''' mapping function.
        ''' </summary>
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
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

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
        ''' Unlike the order update line, the quantity carries no integer DataType: decimal
        ''' quantities are accepted as text.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property quantity() As String
            Get
                Return Me.quantityField
            End Get
            Set(ByVal value As String)
                Me.quantityField = value
            End Set
        End Property
    End Class

#End Region

End Namespace
