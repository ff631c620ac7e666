' Treats an entry link as a path item that gathers flow during allocation and writes it to the
' link's flow record for a time segment. The base item gets fixed settings: no constrained entry,
' zero randomness, no vehicle in service and a weighting of 1.0, with the link's unique ID as its
' ID. Clear must run before SetFlow, because the flow starts as Nothing and each SetFlow adds to
' it.
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities
Imports TransytFlowAllocation.AllocationNetwork
Imports TransytResults

Namespace FlowAllocation.Paths

    Friend Class EntryLinkPathItem : Inherits ODMatrixPathItem
        Private _entryLink As EntryLink
        Private flowIn As FlowSet

        Public Overrides ReadOnly Property Flow As FlowSet
            Get
                Return Me.flowIn
            End Get
        End Property

        Sub New(ByVal entryLinkIn As EntryLink, ByVal saturationFlowIn As UnitFlowPCU, ByVal capacityIn As UnitFlowPCU, ByVal lengthIn As UnitDistance, ByVal cruiseSpeedIn As Speed, trafficNodeIn As TrafficNode)
            MyBase.New(saturationFlowIn, capacityIn, False, lengthIn, cruiseSpeedIn, 0.0, False, entryLinkIn.UniqueID.Value, trafficNodeIn, 1.0)
            Me._entryLink = entryLinkIn
        End Sub

        ''' <summary>
        ''' Does nothing for entry links, so a uniform fixed flow leaves this item unchanged.
        ''' </summary>
        Public Overrides Sub SetUniformFlow(ByVal fixedFlow As FlowRate, ByVal timesegment As Integer, ByVal scenarioId As String)

        End Sub

        Public Overrides Sub SetFlow(ByVal newFlow As FlowSet)
            Me.flowIn = FlowSet.Combine(Me.flowIn, newFlow)
        End Sub

        Public Overrides Sub Clear()
            Me.flowIn = New FlowSet()
        End Sub

        Public Overrides Sub SetIndex(ByVal index As Integer)
            ' Only the Kind3 entry of the summed flow is stored as the link's total, in both PCU
            ' and vehicles.
            _entryLink.Flows(index).TotalFlowPCU.Value = flowIn(VehicleType.Kind3).pcu
            _entryLink.Flows(index).TotalFlowVeh.Value = flowIn(VehicleType.Kind3).veh
            ' Reaches the options five parents up, then copies whichever stored total matches the
            ' input traffic units into TotalFlow; any other setting leaves TotalFlow as it was.
            ' E.g. with Vehicles set and 120 veh/h stored, TotalFlow becomes 120 per hour.
            Select Case _entryLink.Parent.Parent.Parent.Parent.Parent.Options.Units.TrafficUnitsInput.Value
                Case TrafficUnitsSetting.TrafficUnit.Vehicles
                    _entryLink.Flows(index).TotalFlow.Value = New FlowValue(_entryLink.Flows(index).TotalFlowVeh.Value.hour, Kind.Hours)
                Case TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
                    _entryLink.Flows(index).TotalFlow.Value = New FlowValue(_entryLink.Flows(index).TotalFlowPCU.Value.hour, Kind.Hours)
            End Select
        End Sub

    End Class

End Namespace
