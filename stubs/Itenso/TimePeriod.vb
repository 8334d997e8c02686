' Small working replacement for the time period library Itenso.TimePeriod (not served by a registry): time
' ranges, collections of them, and subtracting one set of periods from another.
Namespace Itenso.TimePeriod

    Public Class TimeRange
        Public Property Start As Date
        Public Property [End] As Date
        Public ReadOnly Property IsReadOnly As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal start As Date, ByVal [end] As Date, Optional ByVal isReadOnly As Boolean = False)
            Me.Start = If(start <= [end], start, [end])
            Me.End = If(start <= [end], [end], start)
            Me.IsReadOnly = isReadOnly
        End Sub

        Public Sub New(ByVal start As Date, ByVal duration As TimeSpan, Optional ByVal isReadOnly As Boolean = False)
            Me.New(start, start + duration, isReadOnly)
        End Sub

        Public ReadOnly Property Duration As TimeSpan
            Get
                Return [End] - Start
            End Get
        End Property
    End Class

    Public Class TimePeriodCollection
        Inherits List(Of TimeRange)

        ''' <summary>From the earliest start to the latest end.</summary>
        Public ReadOnly Property Duration As TimeSpan
            Get
                If Count = 0 Then Return TimeSpan.Zero
                Return Me.Max(Function(p) p.End) - Me.Min(Function(p) p.Start)
            End Get
        End Property

        ''' <summary>The durations of the periods added up.</summary>
        Public ReadOnly Property TotalDuration As TimeSpan
            Get
                Return New TimeSpan(Me.Sum(Function(p) p.Duration.Ticks))
            End Get
        End Property
    End Class

    Public Class TimePeriodSubtractor(Of T As TimeRange)

        ''' <summary>The time of the source periods (overlaps counted once) that no subtracting period covers.</summary>
        Public Function SubtractPeriods(ByVal sourcePeriods As IEnumerable(Of TimeRange), ByVal subtractingPeriods As IEnumerable(Of TimeRange)) As TimePeriodCollection
            Dim res As New TimePeriodCollection()
            Dim cuts = Combine(subtractingPeriods)
            For Each p In Combine(sourcePeriods)
                Dim from = p.Start
                For Each c In cuts.Where(Function(x) x.End > p.Start AndAlso x.Start < p.End)
                    If c.Start > from Then res.Add(New TimeRange(from, c.Start))
                    If c.End > from Then from = c.End
                Next
                If from < p.End Then res.Add(New TimeRange(from, p.End))
            Next
            Return res
        End Function

        ''' <summary>The periods sorted, touching or overlapping ones joined.</summary>
        Private Shared Function Combine(ByVal periods As IEnumerable(Of TimeRange)) As List(Of TimeRange)
            Dim res As New List(Of TimeRange)
            For Each p In periods.OrderBy(Function(x) x.Start)
                If res.Count > 0 AndAlso p.Start <= res.Last().End Then
                    If p.End > res.Last().End Then res.Last().End = p.End
                Else
                    res.Add(New TimeRange(p.Start, p.End))
                End If
            Next
            Return res
        End Function
    End Class

End Namespace
