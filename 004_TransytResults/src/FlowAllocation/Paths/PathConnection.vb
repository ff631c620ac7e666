Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities
Imports TransytFlowAllocation.AllocationNetwork

Namespace FlowAllocation.Paths

    ''' <summary>
    ''' The join of two path items through one source of the downstream item. Paths running from
    ''' the upstream item into the downstream one give it their flow, which is written into the
    ''' source's flows of the time segment.
    ''' </summary>
    Public MustInherit Class PathConnection
        Implements IFlowAllocation

        Public Property Upstream As ODMatrixPathItem
        Public Property Downstream As ODMatrixPathItem

        Protected flowIn As New FlowSet()

        Public ReadOnly Property Flow As FlowSet Implements IFlowAllocation.Flow
            Get
                Return flowIn
            End Get
        End Property

        ''' <summary>
        ''' Adds to the flow gathered so far, as each path along the connection adds its share.
        ''' </summary>
        Public Sub SetFlow(ByVal newFlow As FlowSet) Implements IFlowAllocation.SetFlow
            flowIn = FlowSet.Combine(flowIn, newFlow)
        End Sub

        Public Sub Clear() Implements IFlowAllocation.Clear
            flowIn = New FlowSet()
        End Sub

        Public MustOverride Sub SetIndex(ByVal index As Integer) Implements IFlowAllocation.SetIndex

        ''' <summary>
        ''' Cuts the connection from its upstream item, which then no longer leads into the
        ''' downstream item this way.
        ''' </summary>
        Public Sub Disconnect()
            If Upstream IsNot Nothing Then Upstream.Downstreams.Remove(Me)
            Upstream = Nothing
        End Sub

        ''' <summary>
        ''' Writes the gathered total into one time segment's flow of a source.
        ''' </summary>
        Protected Sub WriteTotals(ByVal flows As TransytResults.IFlowInput)
            If flows Is Nothing Then Exit Sub
            flows.TotalFlowPCU.Value = flowIn.TotalFlow.pcu
            flows.TotalFlowVeh.Value = flowIn.TotalFlow.veh
            flows.PCUFactor.Value = flowIn.TotalFlow.PcuFactor
        End Sub

    End Class

    ''' <summary>
    ''' A link's source.
    ''' </summary>
    Public Class LinkSourceLink
        Inherits PathConnection

        Private ReadOnly _source As ILinkSource

        Public Sub New(ByVal sourceIn As ILinkSource)
            _source = sourceIn
        End Sub

        Public Overrides Sub SetIndex(ByVal index As Integer)
            WriteTotals(_source.Flows.FirstOrDefault(Function(flows) flows.AttTimesegment.Value = index))
        End Sub

    End Class

    ''' <summary>
    ''' A pedestrian crossing side's entry link source.
    ''' </summary>
    Public Class EntryLinkSourceLink
        Inherits LinkSourceLink

        Public Sub New(ByVal sourceIn As ILinkSource)
            MyBase.New(sourceIn)
        End Sub

    End Class

    ''' <summary>
    ''' A pedestrian crossing side's exit link source.
    ''' </summary>
    Public Class ExitLinkSourceLink
        Inherits LinkSourceLink

        Public Sub New(ByVal sourceIn As ILinkSource)
            MyBase.New(sourceIn)
        End Sub

    End Class

    ''' <summary>
    ''' A traffic stream's source; its flows are kept per traffic type as well as in total.
    ''' </summary>
    Public Class TrafficStreamSourceLink
        Inherits PathConnection

        Private ReadOnly _source As TrafficStreamSourcesSource

        Public Sub New(ByVal sourceIn As TrafficStreamSourcesSource)
            _source = sourceIn
        End Sub

        Public Overrides Sub SetIndex(ByVal index As Integer)
            Dim flows As TransytResults.FlowTotalsDetail = _source.Flowss(index)
            If flows Is Nothing Then Exit Sub
            flows.NormalFlowPCU.Value = flowIn(VehicleType.Kind0).pcu
            flows.NormalFlowVeh.Value = flowIn(VehicleType.Kind0).veh
            flows.BusFlowPCU.Value = flowIn(VehicleType.Kind1).pcu
            flows.BusFlowVeh.Value = flowIn(VehicleType.Kind1).veh
            flows.TramFlowPCU.Value = flowIn(VehicleType.Kind2).pcu
            flows.TramFlowVeh.Value = flowIn(VehicleType.Kind2).veh
            flows.TotalFlowPCU.Value = flowIn.TotalFlow.pcu
            flows.TotalFlowVeh.Value = flowIn.TotalFlow.veh
            flows.PCUFactor.Value = flowIn.TotalFlow.PcuFactor
        End Sub

    End Class

End Namespace
