' Treats an exit link as a path item that collects allocated flow and records it in the link's
' flow data for a given time segment. The base item is built with constant settings: no
' constrained entry, zero randomness, no vehicle in service and a weighting of 1.0, identified by
' the link's unique ID. Because the flow starts as Nothing and SetFlow adds to it, Clear has to be
' called first.
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities
Imports TransytFlowAllocation.AllocationNetwork
Imports TransytResults

Namespace FlowAllocation.Paths

    Friend Class ExitLinkPathItem : Inherits ODMatrixPathItem
        Private _exitLink As ExitLink
        Private flowIn As FlowSet

        Public Overrides ReadOnly Property Flow As FlowSet
            Get
                Return flowIn
            End Get
        End Property

        Sub New(ByVal exitLinkIn As ExitLink, ByVal saturationFlowIn As UnitFlowPCU, ByVal capacityIn As UnitFlowPCU, ByVal lengthIn As UnitDistance, ByVal cruiseSpeedIn As Speed, trafficNodeIn As TrafficNode)
            MyBase.New(saturationFlowIn, capacityIn, False, lengthIn, cruiseSpeedIn, 0.0, False, exitLinkIn.UniqueID.Value, trafficNodeIn, 1.0)
            Me._exitLink = exitLinkIn
        End Sub

        ''' <summary>
        ''' Empty, so setting a uniform flow has no effect on exit links.
        ''' </summary>
        Public Overrides Sub SetUniformFlow(ByVal fixedFlow As FlowRate, ByVal timesegment As Integer, ByVal scenarioId As String)
        End Sub

        Public Overrides Sub SetFlow(ByVal newFlow As FlowSet)
            Me.flowIn = FlowSet.Combine(Me.flowIn, newFlow)
        End Sub

        Public Overrides Sub Clear()
            flowIn = New FlowSet()
        End Sub

        Public Overrides Sub SetIndex(ByVal index As Integer)
            ' The link total, in PCU and vehicles, is taken from the Kind3 entry of the summed
            ' flow alone.
            _exitLink.Flows(index).TotalFlowPCU.Value = flowIn(VehicleType.Kind3).pcu
            _exitLink.Flows(index).TotalFlowVeh.Value = flowIn(VehicleType.Kind3).veh
            ' The options are found five parents up; the input traffic unit picks which stored
            ' total, vehicles or PCU, is copied into TotalFlow, and any other value leaves it
            ' untouched. E.g. with PassengerCarUnits and 80 PCU/h stored, TotalFlow becomes 80 per
            ' hour.
            Select Case _exitLink.Parent.Parent.Parent.Parent.Parent.Options.Units.TrafficUnitsInput.Value
                Case TrafficUnitsSetting.TrafficUnit.Vehicles
                    _exitLink.Flows(index).TotalFlow.Value = New FlowValue(_exitLink.Flows(index).TotalFlowVeh.Value.hour, Kind.Hours)
                Case TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
                    _exitLink.Flows(index).TotalFlow.Value = New FlowValue(_exitLink.Flows(index).TotalFlowPCU.Value.hour, Kind.Hours)
            End Select
        End Sub

    End Class

End Namespace
