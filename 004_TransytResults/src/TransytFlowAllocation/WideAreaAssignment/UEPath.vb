Imports App.WideAreaAllocation
Imports ns179
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
''' <summary>
''' One path of one vehicle type in the user-equilibrium assignment: its links, its ends, how its
''' flow is set, and the flow it carries.
''' </summary>
Friend Class UEPath

    Public ReadOnly Links As List(Of UELink)
    Public ReadOnly LocationStart As WideAreaLocation
    Public ReadOnly LocationEnd As WideAreaLocation
    Public ReadOnly AllocationType As MetaEnumerationAllocationType.MetaEnumAllocationType
    Public flow As FlowRate = FlowRate.Zero

    Public Sub New(ByVal linksIn As List(Of UELink), ByVal locationStartIn As WideAreaLocation, ByVal locationEndIn As WideAreaLocation, ByVal allocationTypeIn As MetaEnumerationAllocationType.MetaEnumAllocationType)
        Links = linksIn
        LocationStart = locationStartIn
        LocationEnd = locationEndIn
        AllocationType = allocationTypeIn
    End Sub

    ''' <summary>
    ''' Seconds along the path at the flows its links now carry.
    ''' </summary>
    Public Function GetCost() As Double
        Return Links.Sum(Function(link) link.GetCost(link.Load))
    End Function

    ''' <summary>
    ''' The same ends and the same links in the same order.
    ''' </summary>
    Public Shared Function IsSamePath(ByVal first As UEPath, ByVal second As UEPath) As Boolean
        Return first.LocationStart Is second.LocationStart AndAlso first.LocationEnd Is second.LocationEnd AndAlso first.Links.SequenceEqual(second.Links)
    End Function

End Class
End Namespace
