' Static accessors each read one value from a stopline results object, so any of them can be
' passed where a function from IStoplineResults to a value is expected and applied to stopline
' after stopline. Most simply return a property as it stands, keeping its type: Occupancy,
' Duration, UnitFlowPCU, PcuDelayRate, DelayResult or Double. The two performance-index accessors
' instead check the stopline's input IncludeInPi flag and return 0 when it is false. The eight
' fuel accessors read the members of the Fuel object in a fixed order: cruise, delay, stops and
' total, then the economy figures in the same order. The accessors keep no state of their own, so
' they need no particular call order.
Imports App.Stopline.Timesteps
Imports Cpdm.Units
Imports DelayMetrics
Imports MeasureModel
Imports FrameworkModelUnits.Flow

Namespace FlareCalculation

    ''' <summary>
    ''' One shared accessor per stopline result, each taking a single IStoplineResults, the shape
    ''' expected by the aggregator's getValue delegate.
    ''' </summary>
    Friend Class PerformanceMetricAccessors

        ''' <summary>
        ''' Returns an Occupancy, which the Sum case adds by its value.
        ''' </summary>
        Public Shared Function GetAverageFlowOnRed(stoplineResults As IStoplineResults) As Occupancy
            Return stoplineResults.AverageFlowOnRed
        End Function

        ''' <summary>
        ''' Returns the combined penalty figure as a plain Double with no unit type, so a caller
        ''' adds it directly.
        ''' </summary>
        Public Shared Function GetAllPenalties(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.AllPenalties
        End Function

        ''' <summary>
        ''' Stoplines not flagged IncludeInPerformanceIndex contribute 0, so summing over every link
        ''' gives the index of the included links only.
        ''' </summary>
        Public Shared Function GetUnweightedPerformanceIndex(stoplineResults As IStoplineResults) As Double
            Dim result As Double
            ' The flag comes from InputData, not from the computed results. For example, stoplines
            ' with indexes 10 and 4, the second with IncludeInPi false, yield 10 and 0, so a sum
            ' over both gives 10.
            If stoplineResults.InputData.IncludeInPi Then
                result = stoplineResults.UnweightedPerformanceIndex
            Else
                result = 0
            End If
            Return result
        End Function

        ''' <summary>
        ''' Uses the same inclusion rule as GetUnweightedPerformanceIndex, so that the unweighted
        ''' and final indexes cover the same links.
        ''' </summary>
        Public Shared Function GetFinalPerformanceIndex(stoplineResults As IStoplineResults) As Double
            Dim result As Double
            ' If only this check were changed, a stopline could count toward one index but not the
            ' other, and the two totals would no longer cover the same stoplines.
            If stoplineResults.InputData.IncludeInPi Then
                result = stoplineResults.FinalPerformanceIndex
            Else
                result = 0
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns a Duration rather than a Double, so a caller that combines it must handle that
        ''' unit type.
        ''' </summary>
        Public Shared Function GetAverageCruiseTimePerPcu(stoplineResults As IStoplineResults) As Duration
            Return stoplineResults.AverageCruiseTimePerPcu
        End Function

        ''' <summary>
        ''' Entry flow in pcu, the same quantity that ComputeMeanJourneySpeed uses as its weight.
        ''' </summary>
        Public Shared Function GetAverageEntryFlow(stoplineResults As IStoplineResults) As UnitFlowPCU
            Return stoplineResults.AverageEntryFlow
        End Function

        ''' <summary>
        ''' Exit flow is a separate property from entry flow, and both return UnitFlowPCU.
        ''' </summary>
        Public Shared Function GetAverageOutFlow(stoplineResults As IStoplineResults) As UnitFlowPCU
            Return stoplineResults.AverageOutFlow
        End Function

        ''' <summary>
        ''' Returns UnitFlowPCU, one of the repeat value types the Sum case converts to a weight,
        ''' using its per-hour value.
        ''' </summary>
        Public Shared Function GetFlowPcu(stoplineResults As IStoplineResults) As UnitFlowPCU
            ' Reads the pcu member of the Flow object, which is a different property from
            ' AverageEntryFlow and AverageOutFlow.
            Return stoplineResults.Flow.pcu
        End Function

        Public Shared Function GetAverageDelayPerVeh(stoplineResults As IStoplineResults) As AverageDelayPerVeh
            Return stoplineResults.AverageDelayPerVeh
        End Function

        ''' <summary>
        ''' The uniform delay and the random-plus-oversaturated delay below are both PcuDelayRate
        ''' values, kept as separate accessors so each can be read on its own.
        ''' </summary>
        Public Shared Function GetAverageUniformDelay(stoplineResults As IStoplineResults) As PcuDelayRate
            Return stoplineResults.AverageUniformDelay
        End Function

        Public Shared Function GetAverageRandomPlusOversaturatedDelay(stoplineResults As IStoplineResults) As PcuDelayRate
            Return stoplineResults.AverageRandomPlusOversaturatedDelay
        End Function

        Public Shared Function GetUnweightedCostOfDelay(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.UnweightedCostOfDelay
        End Function

        Public Shared Function GetWeightedCostOfDelay(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.WeightedCostOfDelay
        End Function

        Public Shared Function GetMeanStopsPerVeh(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.MeanStopsPerVeh
        End Function

        ''' <summary>
        ''' Returns a DelayResult rather than a Double, as RandomStops does below, so these two need
        ''' handling for that type where the stop-cost accessors do not.
        ''' </summary>
        Public Shared Function GetUniformStops(stoplineResults As IStoplineResults) As DelayResult
            Return stoplineResults.UniformStops
        End Function

        Public Shared Function GetRandomStops(stoplineResults As IStoplineResults) As DelayResult
            Return stoplineResults.RandomStops
        End Function

        Public Shared Function GetUnweightedCostOfStops(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.UnweightedCostOfStops
        End Function

        Public Shared Function GetWeightedCostOfStops(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.WeightedCostOfStops
        End Function

        Public Shared Function GetExcessQueuePenalty(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.ExcessQueuePenalty
        End Function

        ''' <summary>
        ''' Each fuel component has its own accessor because the delegate takes no index argument.
        ''' </summary>
        Public Shared Function GetFuelComponent0(stoplineResults As IStoplineResults) As Double
            ' The number in each fuel accessor's name is its position in the fixed order, with 0
            ' for cruise fuel.
            Return stoplineResults.Fuel.FuelCruise
        End Function

        Public Shared Function GetFuelComponent1(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.Fuel.FuelDelay
        End Function

        Public Shared Function GetFuelComponent2(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.Fuel.FuelStops
        End Function

        ''' <summary>
        ''' Index 3 reads the total, not a sum of indexes 0 to 2 worked out here.
        ''' </summary>
        Public Shared Function GetFuelComponent3(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.Fuel.FuelTotal
        End Function

        ''' <summary>
        ''' Indexes 4 to 7 give the fuel economy values in the same order as the fuel values at 0 to
        ''' 3.
        ''' </summary>
        Public Shared Function GetFuelComponent4(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.Fuel.FuelEconomyCruise
        End Function

        Public Shared Function GetFuelComponent5(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.Fuel.FuelEconomyDelay
        End Function

        Public Shared Function GetFuelComponent6(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.Fuel.FuelEconomyStops
        End Function

        Public Shared Function GetFuelComponent7(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.Fuel.FuelEconomyTotal
        End Function

        ''' <summary>
        ''' Distance and time spent are plain Doubles, while JourneyTimePerPcu below returns a
        ''' Duration.
        ''' </summary>
        Public Shared Function GetDistanceTravelled(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.DistanceTravelled
        End Function

        Public Shared Function GetTimeSpent(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.TimeSpent
        End Function

        Public Shared Function GetJourneyTimePerPcu(stoplineResults As IStoplineResults) As Duration
            Return stoplineResults.JourneyTimePerPcu
        End Function

        ''' <summary>
        ''' This penalty is a separate property from ExcessQueuePenalty, and both are returned as
        ''' Double without any inclusion check.
        ''' </summary>
        Public Shared Function GetExcessDosPenalty(stoplineResults As IStoplineResults) As Double
            Return stoplineResults.ExcessDosPenalty
        End Function

    End Class

End Namespace
