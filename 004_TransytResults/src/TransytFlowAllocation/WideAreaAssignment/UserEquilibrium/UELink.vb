Imports Cpdm.Units
Imports TransytFlowAllocation.AllocationNetwork

Namespace TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
    ''' <summary>
    ''' One path item as the equilibrium solver sees it. Its load is the flow of every path that
    ''' passes through it, of every vehicle type, in pcu.
    ''' </summary>
    Friend Class UELink
        Private ReadOnly _item As ODMatrixPathItem
        Private ReadOnly _settings As FlowAllocation.AllocationSettings
        Private ReadOnly _paths As New List(Of UEPath)

        Public Sub New(ByVal itemIn As ODMatrixPathItem, ByVal settingsIn As FlowAllocation.AllocationSettings)
            If itemIn Is Nothing Then Throw New ArgumentNullException("itemIn")
            _item = itemIn
            _settings = settingsIn
        End Sub

        Public ReadOnly Property Item As ODMatrixPathItem
            Get
                Return _item
            End Get
        End Property

        ''' <summary>
        ''' Called by each path built over this link.
        ''' </summary>
        Public Sub AddPath(ByVal path As UEPath)
            _paths.Add(path)
        End Sub

        ''' <summary>
        ''' The load in pcu per hour.
        ''' </summary>
        Public ReadOnly Property Load As Double
            Get
                Dim total As Double = 0.0
                For Each path As UEPath In _paths
                    total += path.flow.pcu.hour
                Next
                Return total
            End Get
        End Property

        ''' <summary>
        ''' Seconds per pcu at the present load: cruise time plus the item's delay weighting times
        ''' the uniform delay of its green share of the cycle and the random plus oversaturation
        ''' delay over the modelled period.
        ''' </summary>
        Public Function GetCost() As Double
            Dim cruiseTime As Double = 0.0
            If _item.CruiseSpeed.mps > 0 Then cruiseTime = _item.Length.metre / _item.CruiseSpeed.mps

            Dim flow As Double = Math.Max(0.0, Me.Load)
            Dim capacity As Double = _item.Capacity.hour
            Dim saturationFlow As Double = _item.SaturationFlow.hour

            ' Green share of the cycle, taken as capacity over saturation flow.
            Dim greenRatio As Double = 1.0
            If saturationFlow > 0 Then greenRatio = Math.Min(1.0, capacity / saturationFlow)
            Dim degreeOfSaturation As Double = 1.0
            If capacity > 0 Then degreeOfSaturation = Math.Min(1.0, flow / capacity)
            Dim uniformDelay As Double = 0.0
            If greenRatio < 1.0 Then
                uniformDelay = _settings.CycleTime.second * (1.0 - greenRatio) ^ 2 / (2.0 * (1.0 - greenRatio * degreeOfSaturation))
            End If

            ' The mean queue over the period, divided by the flow, is the delay of each pcu.
            Dim randomDelay As Double = 0.0
            If flow > 0 Then
                Dim meanQueue As Double = Global.Capacity.Delay.QueueDelayFormulas.ComputeRandomDelay(_item.Randomness, New VehicleFlowRate(capacity, Kind.Hours), New VehicleFlowRate(flow, Kind.Hours), _settings.ModelledTimePeriod, MeasureModel.Fraction.Zero).hour.hour
                randomDelay = meanQueue / flow * 3600.0
            End If

            Return cruiseTime + _item.AssignmentDelayWeight * (uniformDelay + randomDelay)
        End Function
    End Class
End Namespace
