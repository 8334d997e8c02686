' Stand-in for the ERP's general-ledger helpers (RKbaseCommon.AccountHelper, DimensionHelper,
' JournalDetailAttribute and its collection): the dimensions (attributes) of a journal line.
Imports System.IO
Imports System.Xml.Serialization

Namespace RKbaseCommon

    Public Class AccountHelper
        Public Const DebitStr As String = "D"
        Public Const CreditStr As String = "C"
        ''' <summary>Below this a difference of amounts is rounding, not money.</summary>
        Public Const ZeroEps As Double = 0.001

        ''' <summary>The company's own currency: the setting MainCurrency (BGN when unset).</summary>
        Public Shared ReadOnly Property MainCurrency As String
            Get
                Return CommonRes.SettingStr("MainCurrency", "BGN")
            End Get
        End Property
    End Class

    Public Class JournalDetailAttribute
        Public Property ID As Integer
        Public Property GlJournalDetailID As Integer
        Public Property AttrID As String
        Public Property Value As String
        Public Property AttrValueSetID As Object
        Public Property IsSystem As Boolean
        Public Property ValueDescription As String
        Public Property ValueDescriptionEng As String
        Public Property Weight As Double = 1
    End Class

    ''' <summary>The dimensions of a journal line; kept in text columns as XML.</summary>
    Public Class JournalDetailAttributeCollection
        Inherits List(Of JournalDetailAttribute)

        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(List(Of JournalDetailAttribute)))

        ''' <summary>Rows with the columns of GLJournalDetailAttr (and the value descriptions, where read).</summary>
        Public Shared Function FromDataTable(ByVal dt As DataTable) As JournalDetailAttributeCollection
            Dim res As New JournalDetailAttributeCollection()
            For Each r As DataRow In dt.Rows
                Dim col = Function(name As String) If(dt.Columns.Contains(name), r(name), Nothing)
                res.Add(New JournalDetailAttribute With {.ID = CommonRes.GetInt(col("ID")), .GlJournalDetailID = CommonRes.GetInt(col("GLJournalDetailID")),
                    .AttrID = CommonRes.GetStr(col("AttrID")), .Value = CommonRes.GetStr(col("Value")), .AttrValueSetID = col("AttrValueSetID"),
                    .IsSystem = CommonRes.GetBool(col("IsSystem")), .ValueDescription = CommonRes.GetStr(col("ValueDescription")),
                    .ValueDescriptionEng = CommonRes.GetStr(col("ValueDescriptionEng")), .Weight = CommonRes.GetDbl(col("Weight"), 1)})
            Next
            Return res
        End Function

        Public Shared Function FromXML(ByVal xml As String) As JournalDetailAttributeCollection
            Dim res As New JournalDetailAttributeCollection()
            If String.IsNullOrWhiteSpace(xml) Then Return res
            Using sr As New StringReader(xml)
                res.AddRange(CType(Serializer.Deserialize(sr), List(Of JournalDetailAttribute)))
            End Using
            Return res
        End Function

        Public Function ToXML() As String
            Using sw As New StringWriter()
                Serializer.Serialize(sw, New List(Of JournalDetailAttribute)(Me))
                Return sw.ToString()
            End Using
        End Function
    End Class

    Public Class DimensionHelper
        ''' <summary>The dimensions of a journal line (GLJournalDetailAttr).</summary>
        Public Shared Function GetOrderDetailAttributes(ByVal detailID As Integer) As DataTable
            Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM GLJournalDetailAttr WHERE GLJournalDetailID=@PARAM0", False, detailID)
        End Function
    End Class

End Namespace
