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

        ''' <summary>The amount the dimensions stand for, when several sets are summarized.</summary>
        <XmlIgnore>
        Public Property Amount As Double

        Public Function AddNew(ByVal attrID As String, ByVal attrValueSetID As Object, ByVal value As Object, ByVal description As String,
                               ByVal descriptionEng As String, ByVal isSystem As Boolean, ByVal weight As Double) As JournalDetailAttribute
            Dim a As New JournalDetailAttribute With {.AttrID = attrID, .AttrValueSetID = If(CommonRes.GetStr(attrValueSetID) = "", Nothing, attrValueSetID),
                .Value = CommonRes.GetStr(value), .ValueDescription = description, .ValueDescriptionEng = descriptionEng, .IsSystem = isSystem, .Weight = weight}
            Add(a)
            Return a
        End Function

        ''' <summary>
        ''' Takes the dimensions of other that this set lacks. A dimension both have keeps its value when
        ''' keepExisting, else takes other's. Without keepExisting, every value this set lacks is added, so one
        ''' dimension can hold several weighted values (AD_UNIT MAN and COM, TelrariaCommon.12/.13).
        ''' </summary>
        Public Sub MergeDimensions(ByVal other As JournalDetailAttributeCollection, Optional ByVal keepExisting As Boolean? = Nothing)
            If other Is Nothing Then Return
            For Each a In other
                Dim mine = Me.Where(Function(x) String.Equals(x.AttrID, a.AttrID, StringComparison.OrdinalIgnoreCase)).ToList()
                If Not keepExisting.HasValue Then
                    If Not mine.Any(Function(x) String.Equals(x.Value, a.Value, StringComparison.OrdinalIgnoreCase)) Then Add(a)
                ElseIf mine.Count = 0 Then
                    Add(a)
                ElseIf Not keepExisting Then
                    For Each m In mine
                        Remove(m)
                    Next
                    Add(a)
                End If
            Next
        End Sub

        ''' <summary>The dimensions of a dimension group (DimGroupAttributes).</summary>
        Public Shared Function FromDimensionGroup(ByVal dimGroupID As Integer) As JournalDetailAttributeCollection
            Return FromDataTable(MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM DimGroupAttributes WHERE DimGroupID=@PARAM0", False, dimGroupID))
        End Function

        ''' <summary>
        ''' One set from several, each standing for its Amount: every dimension value gets as Weight its
        ''' share (its set's amount times its own weight in the set) of the amount of all the sets that have that dimension.
        ''' </summary>
        Public Shared Function SummarizeDimensions(ByVal sets As IEnumerable(Of JournalDetailAttributeCollection)) As JournalDetailAttributeCollection
            Dim res As New JournalDetailAttributeCollection With {.Amount = sets.Sum(Function(x) x.Amount)}
            Dim pairs = sets.SelectMany(Function(x) x.Select(Function(a) New With {a, .Amount = x.Amount * a.Weight}))
            For Each g In pairs.GroupBy(Function(p) p.a.AttrID.ToUpperInvariant())
                Dim total = g.Sum(Function(p) p.Amount)
                For Each v In g.GroupBy(Function(p) p.a.Value)
                    Dim first = v.First().a
                    res.AddNew(first.AttrID, first.AttrValueSetID, first.Value, first.ValueDescription, first.ValueDescriptionEng, first.IsSystem,
                               If(total = 0, 1.0 / g.Select(Function(p) p.a.Value).Distinct().Count(), v.Sum(Function(p) p.Amount) / total))
                Next
            Next
            Return res
        End Function

        ''' <summary>AttrID to value.</summary>
        Public Function ToDictionary() As Dictionary(Of String, String)
            Dim res As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each a In Me
                res(a.AttrID) = a.Value
            Next
            Return res
        End Function

        ''' <summary>The set a key of DimensionHelper.GetDimensionsAttrKey stands for.</summary>
        Public Shared Function FromAttrKey(ByVal attrKey As String) As JournalDetailAttributeCollection
            Dim res As New JournalDetailAttributeCollection()
            For Each part In CommonRes.GetStr(attrKey).Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim kv = part.Split({","c}, 2)
                res.AddNew(kv(0), Nothing, If(kv.Length > 1, kv(1), ""), "", "", False, 1)
            Next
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
        ''' <summary>The AttrID=Value pairs of a key of GetDimensionsAttrKey.</summary>
        Public Shared Function GetDimensionsDictionary(ByVal attrKey As String) As Dictionary(Of String, String)
            Return JournalDetailAttributeCollection.FromAttrKey(attrKey).ToDictionary()
        End Function

        ''' <summary>A key for a set of dimensions: AttrID,Value pairs sorted by AttrID, joined by '|' ("AD_ENTITY,X|AD_UNIT,MAN").</summary>
        Public Shared Function GetDimensionsAttrKey(ByVal dims As Dictionary(Of String, String)) As String
            Return String.Join("|", dims.OrderBy(Function(kv) kv.Key, StringComparer.OrdinalIgnoreCase).Select(Function(kv) kv.Key & "," & kv.Value))
        End Function

        ''' <summary>The dimensions of a journal line (GLJournalDetailAttr).</summary>
        Public Shared Function GetOrderDetailAttributes(ByVal detailID As Integer) As DataTable
            Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM GLJournalDetailAttr WHERE GLJournalDetailID=@PARAM0", False, detailID)
        End Function
    End Class

End Namespace
