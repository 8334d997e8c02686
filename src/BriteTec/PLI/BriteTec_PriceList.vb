' Models a price list as a root element holding one Head element followed by any number of Article
' elements, for use with XmlSerializer. The two properties only store and return their fields.
Option Strict Off
Option Explicit On

Imports System
Imports System.Xml.Serialization

Namespace BriteTec.PLI
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class BriteTec_PriceList

        Private headField As BriteTec_PriceListHead

        Private articleField() As BriteTec_PriceListArticle

        Public Property Head() As BriteTec_PriceListHead
            Get
                Return Me.headField
            End Get
            Set(ByVal value As BriteTec_PriceListHead)
                Me.headField = value
            End Set
        End Property

        ''' <summary>
        ''' Each array item is written as its own repeated Article element directly under the root,
        ''' with no wrapping container element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Article")> _
        Public Property Article() As BriteTec_PriceListArticle()
            Get
                Return Me.articleField
            End Get
            Set(ByVal value As BriteTec_PriceListArticle())
                Me.articleField = value
            End Set
        End Property
    End Class

End Namespace
