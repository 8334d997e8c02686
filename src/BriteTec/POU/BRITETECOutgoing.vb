Imports System.Xml.Serialization

Namespace BriteTec.POU

''' <summary>
''' Root of an incoming order update. The root element must be named BRITETECOutgoing, after the
''' class, with no XML namespace. A differently named root fails to deserialize.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),
    System.SerializableAttribute(),
    System.Diagnostics.DebuggerStepThroughAttribute(),
    System.ComponentModel.DesignerCategoryAttribute("code"),
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
    System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)>
Public Class BRITETECOutgoing

    Private orderUpdateHeadField As BRITETECOutgoingOrderUpdateHead

    Private orderUpdateLineField() As BRITETECOutgoingOrderUpdateLine

    Public Property OrderUpdateHead() As BRITETECOutgoingOrderUpdateHead
        Get
            Return Me.orderUpdateHeadField
        End Get
        Set
            Me.orderUpdateHeadField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("OrderUpdateLine")>
    Public Property OrderUpdateLine() As BRITETECOutgoingOrderUpdateLine()
        Get
            Return Me.orderUpdateLineField
        End Get
        Set
            Me.orderUpdateLineField = value
        End Set
    End Property
End Class
End Namespace
