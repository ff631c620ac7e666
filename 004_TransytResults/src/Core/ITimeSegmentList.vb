Namespace Core
  ''' <summary>
  ''' Its default property takes a time segment, alongside the positional Item inherited from IList.
  ''' </summary>
  Public Interface ITimeSegmentList(Of T)
    Inherits System.Collections.Generic.IList(Of T)
    Inherits ISchemaEnumerable(Of T)

    'Must have an additional index property: GetItemByTimeSegment(index as integer) as T
    Default ReadOnly Property GetItemByTimeSegment(ByVal timeSegment As System.Int32) As T
  End Interface
End Namespace
