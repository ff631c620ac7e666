' Checks the give-way capacity calculator and the queue-delay formulas with small hand-picked
' inputs. Most cases check only which way a result moves; the zero-opposing-flow capacities are
' the exception and are checked exactly. Each give-way case starts from the shared saturation flow
' and changes one argument at a time: the opposing value, the storage occupancy or the final
' boolean. The delay cases change capacity and flow over a one-hour period. One short period with
' a starting queue ties the mean from ComputeRandomDelay to the start and end queues from
' ComputeRandomQueue.
Imports Capacity.Delay
Imports Cpdm.Units
Imports FrameworkModelUnits.Flow
Imports GapAnalysis
Imports MeasureModel

Namespace Run.Tests

    Public Class CapacityAndDelayTests

        ''' <summary>
        ''' 1800 PCU/h saturation flow shared by every give-way case, so each case differs only in
        ''' the arguments it changes.
        ''' </summary>
        Private Shared ReadOnly Saturation As New UnitFlowPCU(1800.0, Kind.Hours)

        <Fact>
        Public Sub GiveWayCapacityFallsAsTheOpposingTrafficGetsBusier()
            Dim light As UnitFlowPCU = GiveWayCapacityCalculator.ComputeCapacity(Saturation, 0.2, 10.0, 1.0, Occupancy.Zero, True)
            Dim heavy As UnitFlowPCU = GiveWayCapacityCalculator.ComputeCapacity(Saturation, 0.8, 10.0, 1.0, Occupancy.Zero, True)
            Dim saturated As UnitFlowPCU = GiveWayCapacityCalculator.ComputeCapacity(Saturation, 999999.0, 10.0, 1.0, Occupancy.Zero, True)
            Assert.True(light.hour > heavy.hour)
            Assert.True(saturated.hour < 0.05 * light.hour)
        End Sub

        <Fact>
        Public Sub StorageAheadOfTheGiveWayLineRaisesItsCapacity()
            Dim noStorage As UnitFlowPCU = GiveWayCapacityCalculator.ComputeCapacity(Saturation, 0.6, 10.0, 0.5, Occupancy.Zero, True)
            Dim twoSpaces As UnitFlowPCU = GiveWayCapacityCalculator.ComputeCapacity(Saturation, 0.6, 10.0, 0.5, New Occupancy(2.0), True)
            Assert.True(twoSpaces.hour > noStorage.hour)
        End Sub

        <Fact>
        Public Sub OnlyTheFirstOpposingStoplineTakesThe230Off()
            Dim first As UnitFlowPCU = GiveWayCapacityCalculator.ComputeCapacity(Saturation, 0.0, 0.0, 1.0, Occupancy.Zero, True)
            Dim later As UnitFlowPCU = GiveWayCapacityCalculator.ComputeCapacity(Saturation, 0.0, 0.0, 1.0, Occupancy.Zero, False)
            ' With nothing opposing, the first stopline gives 1800 − 230 = 1570 PCU/h. A later
            ' stopline keeps the full 1800.
            Assert.Equal(1570.0, first.hour, 6)
            Assert.Equal(1800.0, later.hour, 6)
        End Sub

        <Fact>
        Public Sub RandomPlusOversaturatedDelayGrowsWithFlowAndFallsWithCapacity()
            Dim period As New Duration(1.0, Kind.Hours)
            Dim lowFlow As Double = QueueDelayFormulas.ComputeRandomDelay(1.0, New Cpdm.Units.VehicleFlowRate(900.0, Kind.Hours), New Cpdm.Units.VehicleFlowRate(600.0, Kind.Hours), period, Fraction.Zero).hour.hour
            Dim highFlow As Double = QueueDelayFormulas.ComputeRandomDelay(1.0, New Cpdm.Units.VehicleFlowRate(900.0, Kind.Hours), New Cpdm.Units.VehicleFlowRate(850.0, Kind.Hours), period, Fraction.Zero).hour.hour
            Dim moreCapacity As Double = QueueDelayFormulas.ComputeRandomDelay(1.0, New Cpdm.Units.VehicleFlowRate(1200.0, Kind.Hours), New Cpdm.Units.VehicleFlowRate(850.0, Kind.Hours), period, Fraction.Zero).hour.hour
            Assert.True(highFlow > lowFlow)
            Assert.True(moreCapacity < highFlow)
            Dim classicLow As Double = QueueDelayFormulas.ComputeRandomPlusOversat(QueueDelayFormulas.DelayDistribution.Stochastic, period, New Cpdm.Units.VehicleFlowRate(600.0, Kind.Hours), New Cpdm.Units.VehicleFlowRate(900.0, Kind.Hours))
            Dim classicHigh As Double = QueueDelayFormulas.ComputeRandomPlusOversat(QueueDelayFormulas.DelayDistribution.Stochastic, period, New Cpdm.Units.VehicleFlowRate(850.0, Kind.Hours), New Cpdm.Units.VehicleFlowRate(900.0, Kind.Hours))
            Assert.True(classicHigh > classicLow)
        End Sub

        <Fact>
        Public Sub AQueueDrainingThroughAShortPeriodAveragesItsStartAndEndQueues()
            ' Below capacity, an initial queue of 20 falls at one rate through the whole 36 s period.
            Dim period As New Duration(0.01, Kind.Hours)
            ' 0.01 h is 36 s. A flow of 450 against a capacity of 900 keeps the queue draining, so
            ' the mean should equal the plain average of 20 and the final queue.
            Dim mean As Double = QueueDelayFormulas.ComputeRandomDelay(1.0, New Cpdm.Units.VehicleFlowRate(900.0, Kind.Hours), New Cpdm.Units.VehicleFlowRate(450.0, Kind.Hours), period, New Fraction(20.0)).hour.hour
            Dim final As Double = QueueDelayFormulas.ComputeRandomQueue(1.0, New Cpdm.Units.VehicleFlowRate(900.0, Kind.Hours), New Cpdm.Units.VehicleFlowRate(450.0, Kind.Hours), period, New Fraction(20.0)).value
            Assert.True(final < 20.0)
            Assert.Equal((20.0 + final) / 2, mean, 6)
        End Sub

    End Class

End Namespace
