Imports Cpdm.Units
Imports App.WideAreaAllocation
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
    ''' <summary>
    ''' One route between two wide-area locations for one vehicle type, over UELinks that it shares
    ''' with the other paths. Its flow starts at zero.
    ''' </summary>
    Friend Class UEPath
        Private ReadOnly _links As List(Of UELink)
        Public ReadOnly LocationStart As WideAreaLocation
        Public ReadOnly LocationEnd As WideAreaLocation
        Public ReadOnly AllocationType As MetaEnumerationAllocationType.MetaEnumAllocationType
        Public flow As FlowRate = FlowRate.Zero

        Public Sub New(ByVal linksIn As List(Of UELink), ByVal locationStartIn As WideAreaLocation, ByVal locationEndIn As WideAreaLocation, ByVal allocationTypeIn As MetaEnumerationAllocationType.MetaEnumAllocationType)
            If linksIn Is Nothing Then Throw New ArgumentNullException("linksIn")
            _links = linksIn
            LocationStart = locationStartIn
            LocationEnd = locationEndIn
            AllocationType = allocationTypeIn
            For Each link As UELink In _links
                link.AddPath(Me)
            Next
        End Sub

        Public ReadOnly Property Links As IList(Of UELink)
            Get
                Return _links
            End Get
        End Property

        ''' <summary>
        ''' Seconds per pcu along the path at the present loads.
        ''' </summary>
        Public Function GetCost() As Double
            Dim cost As Double = 0.0
            For Each link As UELink In _links
                cost += link.GetCost()
            Next
            Return cost
        End Function

        ''' <summary>
        ''' Whether both run between the same locations over the same links in the same order.
        ''' </summary>
        Public Shared Function IsSamePath(ByVal first As UEPath, ByVal second As UEPath) As Boolean
            If first Is second Then Return True
            If first Is Nothing OrElse second Is Nothing Then Return False
            If first.LocationStart IsNot second.LocationStart OrElse first.LocationEnd IsNot second.LocationEnd Then Return False
            Return first._links.SequenceEqual(second._links)
        End Function
    End Class
End Namespace
