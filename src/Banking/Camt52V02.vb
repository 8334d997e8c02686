' Declares the classes that XmlSerializer maps to and from a statement XML document. Document is
' the root element, in no namespace, and holds the statement body, which holds a group header,
' repeated statements and optional supplementary data. Each property only reads or writes its
' backing field, with no validation.
Imports System.Xml.Serialization

Namespace BankingSchemas

'''<remarks/>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Partial Public Class Document

    ''' <summary>
    ''' Stays Nothing when the input has no BkToCstmrStmt element, and when Nothing the serializer
    ''' writes no element for it.
    ''' </summary>
    Private bkToCstmrStmtField As BankToCustomerStatementV10

    '''<remarks/>
    Public Property BkToCstmrStmt() As BankToCustomerStatementV10
        Get
            Return Me.bkToCstmrStmtField
        End Get
        Set(value As BankToCustomerStatementV10)
            Me.bkToCstmrStmtField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="")> _
Partial Public Class BankToCustomerStatementV10

    Private grpHdrField As GroupHeader81

    ''' <summary>
    ''' The XmlElement attribute makes each statement a sibling Stmt element with no wrapping list
    ''' element, so three Stmt elements deserialize to an array of length 3.
    ''' </summary>
    Private stmtField() As AccountStatement11

    ''' <summary>
    ''' Uses the same flat layout as Stmt, so Nothing or an empty array writes no SplmtryData
    ''' element.
    ''' </summary>
    Private splmtryDataField() As SupplementaryData1

    '''<remarks/>
    Public Property GrpHdr() As GroupHeader81
        Get
            Return Me.grpHdrField
        End Get
        Set(value As GroupHeader81)
            Me.grpHdrField = value
        End Set
    End Property

    '''<remarks/>
    <XmlElement("Stmt")> _
    Public Property Stmt() As AccountStatement11()
        Get
            Return Me.stmtField
        End Get
        Set(value As AccountStatement11())
            Me.stmtField = value
        End Set
    End Property

    '''<remarks/>
    <XmlElement("SplmtryData")> _
    Public Property SplmtryData() As SupplementaryData1()
        Get
            Return Me.splmtryDataField
        End Get
        Set(value As SupplementaryData1())
            Me.splmtryDataField = value
        End Set
    End Property
End Class
End Namespace
