Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace CustomsDeclarations
    <Serializable(), _
     GeneratedCode("xsd", "4.6.1055.0"), _
     DebuggerStepThrough(), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True)> _
    Public Class BG415AGOODSSHIPMENTGOODITEM
        Private goodsItemNoField As Integer

        Private statisticalValueField As Decimal

        Private pRODDOCField() As BG415AGOODSSHIPMENTGOODITEMPRODDOC

        Private cOMMODITYField As BG415AGOODSSHIPMENTGOODITEMCOMMODITY

        Private gOVERNMENTPROCEDUREField As BG415AGOODSSHIPMENTGOODITEMGOVERNMENTPROCEDURE

        Private oRIGINField As BG415AGOODSSHIPMENTGOODITEMORIGIN

        Private pACKAGINGField As BG415AGOODSSHIPMENTGOODITEMPACKAGING

        Public Property GoodsItemNo() As Integer
            Get
                Return Me.goodsItemNoField
            End Get
            Set(value As Integer)
                Me.goodsItemNoField = value
            End Set
        End Property

        Public Property StatisticalValue() As Decimal
            Get
                Return Me.statisticalValueField
            End Get
            Set(value As Decimal)
                Me.statisticalValueField = value
            End Set
        End Property

        <XmlElementAttribute("PRODDOC")>
        Public Property PRODDOC() As BG415AGOODSSHIPMENTGOODITEMPRODDOC()
            Get
                Return Me.pRODDOCField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMPRODDOC())
                Me.pRODDOCField = value
            End Set
        End Property

        Public Property COMMODITY() As BG415AGOODSSHIPMENTGOODITEMCOMMODITY
            Get
                Return Me.cOMMODITYField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITY)
                Me.cOMMODITYField = value
            End Set
        End Property

        Public Property GOVERNMENTPROCEDURE() As BG415AGOODSSHIPMENTGOODITEMGOVERNMENTPROCEDURE
            Get
                Return Me.gOVERNMENTPROCEDUREField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMGOVERNMENTPROCEDURE)
                Me.gOVERNMENTPROCEDUREField = value
            End Set
        End Property

        Public Property ORIGIN() As BG415AGOODSSHIPMENTGOODITEMORIGIN
            Get
                Return Me.oRIGINField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMORIGIN)
                Me.oRIGINField = value
            End Set
        End Property

        Public Property PACKAGING() As BG415AGOODSSHIPMENTGOODITEMPACKAGING
            Get
                Return Me.pACKAGINGField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMPACKAGING)
                Me.pACKAGINGField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     GeneratedCode("xsd", "4.6.1055.0"), _
     DebuggerStepThrough(), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True)> _
    Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITY

        Private goodDescriptionField As String

        Private cLASSIFICATIONField As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATION

        Private dUTYTAXFEEField As BG415AGOODSSHIPMENTGOODITEMCOMMODITYDUTYTAXFEE

        Private gOODSMEASUREField As BG415AGOODSSHIPMENTGOODITEMCOMMODITYGOODSMEASURE

        Private iNVOICELINEField As BG415AGOODSSHIPMENTGOODITEMCOMMODITYINVOICELINE

        Public Property GoodDescription() As String
            Get
                Return Me.goodDescriptionField
            End Get
            Set(value As String)
                Me.goodDescriptionField = value
            End Set
        End Property

        Public Property CLASSIFICATION() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATION
            Get
                Return Me.cLASSIFICATIONField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATION)
                Me.cLASSIFICATIONField = value
            End Set
        End Property

        Public Property DUTYTAXFEE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYDUTYTAXFEE
            Get
                Return Me.dUTYTAXFEEField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYDUTYTAXFEE)
                Me.dUTYTAXFEEField = value
            End Set
        End Property

        Public Property GOODSMEASURE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYGOODSMEASURE
            Get
                Return Me.gOODSMEASUREField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYGOODSMEASURE)
                Me.gOODSMEASUREField = value
            End Set
        End Property

        Public Property INVOICELINE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYINVOICELINE
            Get
                Return Me.iNVOICELINEField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYINVOICELINE)
                Me.iNVOICELINEField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     GeneratedCode("xsd", "4.6.1055.0"), _
     DebuggerStepThrough(), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True)> _
    Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATION
        Private commodityCodeField As UInteger

        Private taricCodeField As Integer

        Private aDDTARICCODEField() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDTARICCODE

        Private aDDCOMMODITYCODEField As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDCOMMODITYCODE

        Public Property CommodityCode() As UInteger
            Get
                Return Me.commodityCodeField
            End Get
            Set(value As UInteger)
                Me.commodityCodeField = value
            End Set
        End Property

        Public Property TaricCode() As Integer
            Get
                Return Me.taricCodeField
            End Get
            Set(value As Integer)
                Me.taricCodeField = value
            End Set
        End Property

        <XmlElementAttribute("ADDTARICCODE")>
        Public Property ADDTARICCODE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDTARICCODE()
            Get
                Return Me.aDDTARICCODEField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDTARICCODE())
                Me.aDDTARICCODEField = value
            End Set
        End Property

        Public Property ADDCOMMODITYCODE() As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDCOMMODITYCODE
            Get
                Return Me.aDDCOMMODITYCODEField
            End Get
            Set(value As BG415AGOODSSHIPMENTGOODITEMCOMMODITYCLASSIFICATIONADDCOMMODITYCODE)
                Me.aDDCOMMODITYCODEField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     GeneratedCode("xsd", "4.6.1055.0"), _
     DebuggerStepThrough(), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True)> _
    Public Class BG415AGOODSSHIPMENTGOODITEMCOMMODITYGOODSMEASURE
        Private grossMassKgField As Decimal

        Private netMassKgField As Decimal

        Private supplementaryUnitsField As Decimal

        Private supplementaryUnitsFieldSpecified As Boolean

        Private supplementaryUnitsCodeField As String

        Public Property GrossMassKg() As Decimal
            Get
                Return Me.grossMassKgField
            End Get
            Set(value As Decimal)
                Me.grossMassKgField = value
            End Set
        End Property

        Public Property NetMassKg() As Decimal
            Get
                Return Me.netMassKgField
            End Get
            Set(value As Decimal)
                Me.netMassKgField = value
            End Set
        End Property

        Public Property SupplementaryUnits() As Decimal
            Get
                Return Me.supplementaryUnitsField
            End Get
            Set(value As Decimal)
                Me.supplementaryUnitsField = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public Property SupplementaryUnitsSpecified() As Boolean
            Get
                Return Me.supplementaryUnitsFieldSpecified
            End Get
            Set(value As Boolean)
                Me.supplementaryUnitsFieldSpecified = value
            End Set
        End Property

        Public Property SupplementaryUnitsCode() As String
            Get
                Return Me.supplementaryUnitsCodeField
            End Get
            Set(value As String)
                Me.supplementaryUnitsCodeField = value
            End Set
        End Property
    End Class
End Namespace
