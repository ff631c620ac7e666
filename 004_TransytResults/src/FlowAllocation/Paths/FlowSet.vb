' Holds one flow rate per vehicle type in a dictionary keyed by VehicleType, and supports
' totalling across types and adding two sets. Allocation code starts from an empty set of four
' zero rates and grows it by passing each new contribution to Combine. Combine returns a fresh set
' rather than changing either input. TotalFlow and Combine read all four kinds, so they need sets
' that hold all four entries.
Imports Cpdm.Units
Imports TRANSYTDataModel.Utilities

Namespace FlowAllocation.Paths

    ''' <summary>
    ''' The FlowSet class holds the flow of each vehicle type.
    ''' </summary>
    Public Class FlowSet

        ''' <summary>
        ''' The setter adds a key if it is missing, while the getter needs the key to be present
        ''' already.
        ''' </summary>
        Protected _vehicleFlows As IDictionary(Of VehicleType, FlowRate)

        Default Public Property Flow(ByVal vehType As VehicleType) As FlowRate
            Get
                Return _vehicleFlows(vehType)
            End Get
            Set(ByVal value As FlowRate)
                _vehicleFlows(vehType) = value
            End Set
        End Property

        Public ReadOnly Property TotalFlow As FlowRate
            Get
                ' Adds the four rates, so the PCU and vehicle totals come out together; e.g. 100,
                ' 20, 0 and 5 PCU/h give 125 PCU/h.
                Return _vehicleFlows(VehicleType.Kind0) + _vehicleFlows(VehicleType.Kind1) + _vehicleFlows(VehicleType.Kind2) + _vehicleFlows(VehicleType.Kind3)
            End Get
        End Property

        Sub New()
            Me.New(FlowRate.Zero, FlowRate.Zero, FlowRate.Zero, FlowRate.Zero)
        End Sub

        ''' <summary>
        ''' Fills only Kind0, Kind1 and Kind2, leaving Kind3 out of the dictionary.
        ''' </summary>
        Sub New(ByVal normalIn As FlowRate, ByVal busIn As FlowRate, ByVal tramIn As FlowRate)
            _vehicleFlows = New Dictionary(Of VehicleType, FlowRate)
            _vehicleFlows(VehicleType.Kind0) = normalIn
            _vehicleFlows(VehicleType.Kind1) = busIn
            _vehicleFlows(VehicleType.Kind2) = tramIn
        End Sub

        Sub New(ByVal normalIn As FlowRate, ByVal busIn As FlowRate, ByVal tramIn As FlowRate, ByVal pedestrianIn As FlowRate)
            _vehicleFlows = New Dictionary(Of VehicleType, FlowRate)
            _vehicleFlows(VehicleType.Kind0) = normalIn
            _vehicleFlows(VehicleType.Kind1) = busIn
            _vehicleFlows(VehicleType.Kind2) = tramIn
            _vehicleFlows(VehicleType.Kind3) = pedestrianIn
        End Sub

        ''' <summary>
        ''' Adds two flow sets together.
        ''' </summary>
        ''' <param name="a"></param>
        ''' <param name="b"></param>
        ''' <returns></returns>
        Public Shared Function Combine(ByVal a As FlowSet, ByVal b As FlowSet) As FlowSet
            ' Starts from a new zero set and writes each kind's sum, so neither input changes;
            ' e.g. Kind0 flows of 300 and 200 give 500. Both inputs must be non-Nothing and hold
            ' all four kinds.
            Dim result As New FlowSet()
            result(VehicleType.Kind1) = a(VehicleType.Kind1) + b(VehicleType.Kind1)
            result(VehicleType.Kind0) = a(VehicleType.Kind0) + b(VehicleType.Kind0)
            result(VehicleType.Kind3) = a(VehicleType.Kind3) + b(VehicleType.Kind3)
            result(VehicleType.Kind2) = a(VehicleType.Kind2) + b(VehicleType.Kind2)
            Return result
        End Function

    End Class

End Namespace
