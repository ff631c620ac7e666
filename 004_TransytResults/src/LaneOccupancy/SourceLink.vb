' Link timestep for a source that adds a source queue and holds its cells as LaneOccupancyMonitor
' objects. The constructor copies the untyped list into a typed array, and Dispose releases each
' cell.
Namespace LaneOccupancy
Friend Class SourceLink
    Inherits App.Stopline.Timesteps.LinkTimestepBase
    Private _Cells As LaneOccupancyMonitor()
    Public ReadOnly Property SourceQueue As MeasureModel.Occupancy
    Public Overrides ReadOnly Property Cells As App.Stopline.Timesteps.CellTimestepBase()
        Get
            ' Returns the internal array itself, so callers share the same cell instances.
            Return _Cells
        End Get
    End Property
    Public Sub New(sourceQueueIn As MeasureModel.Occupancy, cellsIn As ArrayList, entryFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU, outFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU, justPiIn As Boolean)
        MyBase.New(entryFlowIn, outFlowIn, justPiIn)
        ' An empty list gives a zero-length array.
        ReDim _Cells(cellsIn.Count - 1)
        For n As Integer = 0 To cellsIn.Count - 1
            ' Throws InvalidCastException if an element isn't a LaneOccupancyMonitor.
            _Cells(n) = CType(cellsIn(n), LaneOccupancyMonitor)
        Next
        _SourceQueue = sourceQueueIn
    End Sub
    Public Overrides Sub Dispose()
        ' The Nothing check makes a second Dispose call harmless once the array is cleared below.
        If _Cells IsNot Nothing Then
            For Each c In _Cells
                c.Dispose()
            Next
        End If
        _Cells = Nothing
    End Sub
End Class
End Namespace
