Imports TransytFlowAllocation.AllocationNetwork

Namespace TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
''' <summary>
''' One path item as the user-equilibrium assignment sees it: the flow every path through it puts
''' on it, and the time it takes to cross at a flow.
''' </summary>
Friend Class UELink

    Public ReadOnly Item As ODMatrixPathItem
    Private ReadOnly _settings As ns228.AllocationSettings

    ''' <summary>
    ''' PCU/hr carried by all the paths through the item.
    ''' </summary>
    Public Load As Double

    Public Sub New(ByVal itemIn As ODMatrixPathItem, ByVal settingsIn As ns228.AllocationSettings)
        Item = itemIn
        _settings = settingsIn
    End Sub

    ''' <summary>
    ''' Seconds to cross at the flow: the cruise time, growing with the ratio of flow to capacity
    ''' (0.15 times its fourth power), plus the weighted queueing delay of half a cycle times the
    ''' square of that ratio.
    ''' </summary>
    Public Function GetCost(ByVal flow As Double) As Double
        Dim cruiseTime As Double = If(Item.CruiseSpeed.mps > 0, Item.Length.metre / Item.CruiseSpeed.mps, 0.0)
        Dim capacity As Double = Item.Capacity.hour
        Dim ratio As Double = If(capacity > 0, flow / capacity, 0.0)
        Return cruiseTime * (1.0 + 0.15 * ratio ^ 4) + Item.AssignmentDelayWeight * 0.5 * _settings.CycleTime.second * ratio ^ 2
    End Function

End Class
End Namespace
