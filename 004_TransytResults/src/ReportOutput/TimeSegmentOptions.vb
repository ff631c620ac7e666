' Carries two read-only flags saying whether time segments and a summary time segment are
' included, plus two lists of segment numbers. SetLists and SetListsFromTuple replace both lists
' by reference.
Namespace ReportOutput
Public Class TimeSegmentOptions

  Public ReadOnly IncludeTimeSegments As Boolean
  Public ReadOnly IncludeSummaryTimeSegment As Boolean

  Public TimeSegments As New List(Of Integer)
  Public SummaryTimeSegments As New List(Of Integer)

  Sub New(ByVal DoTimeSegmentsIn As Boolean, ByVal DoSummaryTimeSegmentIn As Boolean)
    IncludeTimeSegments = DoTimeSegmentsIn
    IncludeSummaryTimeSegment = DoSummaryTimeSegmentIn
  End Sub

  Public Sub SetListsFromTuple(ByVal lists As Tuple(Of List(Of Integer), List(Of Integer)))
    SetLists(lists.Item1, lists.Item2)
  End Sub

  Public Sub SetLists(ByVal timeSegmentsIn As List(Of Integer), ByVal summaryTimeSegmentsIn As List(Of Integer))
    TimeSegments = timeSegmentsIn
    SummaryTimeSegments = summaryTimeSegmentsIn
  End Sub

End Class
End Namespace
