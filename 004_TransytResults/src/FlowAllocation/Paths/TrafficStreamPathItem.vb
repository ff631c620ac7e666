' Treats a traffic stream as a path item that gathers the flows allocated to it and writes them
' into the stream's per-segment flow data. Its weighting comes from the stream's
' AssignmentDelayWeighting divided by 100, while the other settings are passed in by the caller.
' As with the link items, Clear must run before SetFlow, because the flow starts as Nothing and
' each SetFlow adds to it.
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities
Imports TransytFlowAllocation.AllocationNetwork
Imports App.TransytHelpers

Namespace FlowAllocation.Paths

    Friend Class TrafficStreamPathItem : Inherits ODMatrixPathItem
        Private _trafficStream As TrafficStream
        Private flowIn As FlowSet

        Public Overrides ReadOnly Property Flow As FlowSet
            Get
                Return flowIn
            End Get
        End Property

        Sub New(ByVal trafficstreamIn As TrafficStream, ByVal saturationFlowIn As UnitFlowPCU, ByVal capacityIn As UnitFlowPCU, ByVal isConstrainedEntryIn As Boolean, ByVal lengthIn As UnitDistance, ByVal cruiseSpeedIn As Speed, randomnessIn As Double, vehicleInServiceIn As Boolean, ByVal idIn As String, ByVal trafficNodeIn As TrafficNode)
            ' The weighting is divided by 100: 50 gives 0.5, and 100 gives 1.0, the value the
            ' entry and exit link items pass.
            MyBase.New(saturationFlowIn, capacityIn, isConstrainedEntryIn, lengthIn, cruiseSpeedIn, randomnessIn, vehicleInServiceIn, idIn, trafficNodeIn, trafficstreamIn.Modelling.AssignmentDelayWeighting.Value / 100)
            If trafficstreamIn Is Nothing Then Throw New ArgumentNullException("trafficstreamIn")
            Me._trafficStream = trafficstreamIn
        End Sub

        Public Overrides Sub SetFlow(ByVal newFlow As FlowSet)
            Me.flowIn = FlowSet.Combine(Me.flowIn, newFlow)
        End Sub

        Public Overrides Sub Clear()
            flowIn = New FlowSet()
        End Sub

        ''' <summary>
        ''' Does nothing for traffic streams.
        ''' </summary>
        Public Overrides Sub SetUniformFlow(ByVal fixedFlow As FlowRate, ByVal timesegment As Integer, ByVal scenarioId As String)
        End Sub

        ''' <summary>
        ''' Add calculated flows to data structure.
        ''' </summary>
        ''' <param name="index">time segment index</param>
        ''' <remarks></remarks>
        Public Overrides Sub SetIndex(ByVal index As Integer)
            ' A per-type flow is written only for the types StreamVehicleTypes returns, while the
            ' totals below sum all four kinds in the set.
            For Each vehType In VehicleTypeHelper.StreamVehicleTypes()
                _trafficStream.GetFlowAt(index).SetFlow(vehType, flowIn(vehType))
            Next
            _trafficStream.GetFlowAt(index).TotalFlowPCU.Value = flowIn.TotalFlow.pcu
            _trafficStream.GetFlowAt(index).TotalFlowVeh.Value = flowIn.TotalFlow.veh
        End Sub

    End Class

End Namespace
