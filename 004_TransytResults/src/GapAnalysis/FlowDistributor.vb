' Builds, for one stopline, the inflow that reaches it from each upstream source in every timestep
' of the cycle. Upstream outflows are shifted by a travel offset and spread over the following
' timesteps by a dispersion factor. These values come from the source objects for a given fraction
' of the link length. BuildTimestepGrid samples that fraction at evenly spaced points. For each
' point it calls SolveInflowUpstream for the per-source inflows and ComputeNodeFlows for their
' combined total. It stores one SourceStoplineTimestep per sample in each timestep's list.
' AddDischargePcu does the shifting and spreading, and the Chilean PDM option switches per-source
' inflows to AddSplitDischargePcu.
Imports App.Links
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports Cpdm.Timing
Imports Cpdm.Units
Imports MeasureModel
Imports NetworkModel

Namespace GapAnalysis
    Friend Class FlowDistributor

        Public Shared Function BuildTimestepGrid(ByVal simulatorIn As NetworkSimulator, ByVal InputData As IStoplineResults,
                                                 ByVal UseLimitFunction As Boolean) As List(Of List(Of SourceStoplineTimestep))
            ' The sample count is half the link length in metres, kept within 5 to 50, e.g. 8 m
            ' gives 5, 60 m gives 30 and 200 m gives 50.
            Dim int_timestepinterval As Integer = CInt((InputData.InputData.Length.metre / 2))
            int_timestepinterval = Math.Max(5, int_timestepinterval)
            int_timestepinterval = Math.Min(50, int_timestepinterval)
            ' Pedestrian stoplines use twice as many samples, so up to 100.
            If (InputData.InputData.Stopline._isPedestrian) Then
                int_timestepinterval *= 2
            End If
            Dim vm = (InputData.InputData.AverageCruiseTime.second / int_timestepinterval)
            Dim distance = (InputData.InputData.Length.kilometre / int_timestepinterval)
            ' The interval count cancels out, so this is cruise seconds per kilometre of link,
            ' e.g. 6 s over 0.06 km gives 100.
            Dim timeOfTimestepVehicleTravelBetweenTimesteps = vm / distance

            Dim allDischargingPcus As New List(Of List(Of SourceStoplineTimestep))

            ' One list per timestep of the stopline's network; each sample appends one entry to
            ' every list.
            For i = 0 To InputData.InputData.Stopline._network.TimeSteps - 1
                allDischargingPcus.Add(New List(Of SourceStoplineTimestep))
            Next

            ' Runs from 0 to the interval inclusive, so percentage covers both ends, 0 and 1, and
            ' each list ends with interval + 1 entries.
            For intervalStep As Integer = 0 To int_timestepinterval
                Dim percentage As Double = (intervalStep / int_timestepinterval)
                Dim inflows = SolveInflowUpstream(simulatorIn, InputData, percentage)
                ' The combined inflow of all sources, stored as the first value of each
                ' SourceStoplineTimestep.
                Dim queuLength = ComputeNodeFlows(simulatorIn, InputData, percentage)
                For i As Integer = 0 To InputData.InputData.Stopline._network.TimeSteps - 1

                    Dim qualityPcu As FrameworkModelUnits.Flow.UnitFlowPCU = queuLength(i)
                    ' Flow is turned into occupancy by scaling with the seconds-per-kilometre
                    ' factor above.
                    Dim distanceQueueStructPcu As New Occupancy(queuLength(i).second * timeOfTimestepVehicleTravelBetweenTimesteps)
                    Dim inflowsBySource As New Dictionary(Of LinkSource, FrameworkModelUnits.Flow.UnitFlowPCU)
                    Dim occupanciesBySource As New Dictionary(Of LinkSource, Occupancy)

                    ' Per-source inflows and occupancies are keyed by the same LinkSource objects
                    ' that SolveInflowUpstream used as keys.
                    For Each item As LinkSource In InputData.InputData.UpstreamSources
                        inflowsBySource.Add(item, inflows(item)(i))
                        occupanciesBySource.Add(item,
                            New Occupancy(inflows(item)(i).second * timeOfTimestepVehicleTravelBetweenTimesteps))
                    Next

                    allDischargingPcus(i).Add(New SourceStoplineTimestep(qualityPcu,
                                                                         distanceQueueStructPcu,
                                                                         inflowsBySource,
                                                                         occupanciesBySource, UseLimitFunction))

                Next

            Next
            Return allDischargingPcus
        End Function

        Private Shared Function SolveInflowUpstream(ByVal simulatorIn As NetworkSimulator,
                                                    ByVal InputData As IStoplineResults,
                                                    ByVal percentage As Double) _
            As Dictionary(Of LinkSource, FrameworkModelUnits.Flow.UnitFlowPCU())
            Dim AllInflows As New Dictionary(Of LinkSource, FrameworkModelUnits.Flow.UnitFlowPCU())

            For Each networklink As LinkSource In InputData.InputData.UpstreamSources
                ' VB array bounds are upper indices, so this has TimeSteps + 1 slots and the last
                ' is not copied into sourceInflows.
                Dim SumOfInflows(InputData.InputData.Stopline._network.TimeSteps) As Double
                For i As Integer = 0 To InputData.InputData.Stopline._network.TimeSteps - 1
                    SumOfInflows(i) = 0
                Next

                ' Both the spread fraction per timestep and the start delay depend on how far
                ' along the link this sample lies.
                Dim partialTimestep As Double = networklink.ComputeDispersionFactor(percentage)
                Dim dt As Duration = networklink.ComputeDispersionStart(percentage)
                Dim timestepsTime As Integer
                If simulatorIn.InputData.UseChileanPdm Then
                    ' The delay in seconds is turned into a whole number of timesteps, rounded by
                    ' CInt.
                    timestepsTime = CInt(dt.second * InputData.InputData.Network.StepsPerSecond)
                Else
                    timestepsTime = CInt(dt.second * InputData.InputData.Network.StepsPerSecond)
                End If

                ' The upstream link's simulated timesteps supply the outflow that is shifted onto
                ' this stopline.
                Dim Link As IStoplineSet = simulatorIn.Links(networklink._upstreamLink)
                If simulatorIn.InputData.UseChileanPdm Then
                    AddSplitDischargePcu(simulatorIn,
                                         Link.Results.timesteps,
                                         timestepsTime,
                                         partialTimestep,
                                         networklink.FlowMultiplier,
                                         SumOfInflows)
                Else
                    AddDischargePcu(simulatorIn,
                                    Link.Results.timesteps,
                                    timestepsTime, partialTimestep, networklink.FlowMultiplier,
                                    SumOfInflows)
                End If

                ' Like SumOfInflows, this array has one slot more than the timestep count; only
                ' the first TimeSteps slots are filled.
                Dim sourceInflows(InputData.InputData.Stopline._network.TimeSteps) As FrameworkModelUnits.Flow.UnitFlowPCU
                If InputData.InputData.UpstreamSources.Count() = 0 Then
                    For i As Integer = 0 To InputData.InputData.Stopline._network.TimeSteps - 1
                        sourceInflows(i) = InputData.timesteps(i).EntryFlow
                    Next
                Else

                    ' Per-hour sums become flow values, one array per source, stored under that
                    ' source.
                    For i As Integer = 0 To InputData.InputData.Stopline._network.TimeSteps - 1
                        sourceInflows(i) = New FrameworkModelUnits.Flow.UnitFlowPCU(SumOfInflows(i), Kind.Hours)
                    Next
                End If
                AllInflows.Add(networklink, sourceInflows)
            Next
            Return AllInflows
        End Function

        Private Shared Sub AddDischargePcu(ByVal simulatorIn As NetworkSimulator,
                                           ByVal upstreamTimesteps As LinkTimestepBase(), ByVal timestepsTime As Integer,
                                           ByVal partialTimestep As Double, ByVal linkmultiplier As Double,
                                           ByRef SumOfInflows As Double())
            ' Carried flow above this threshold keeps being spread after the main loop.
            Dim vn = 0.0005
            Dim LaneCount = simulatorIn.InputData.TimeSteps
            Dim lastFlow As Double = 0.0
            Dim steps As Integer = 0

            For i As Integer = 0 To LaneCount - 1

                ' steps is the target slot: the upstream index moved forward by the delay and
                ' passed through ModuloWrapper.WrapIntoRange with LaneCount.
                steps = ModuloWrapper.WrapIntoRange(i + timestepsTime, LaneCount)

                Dim lastinflow As FrameworkModelUnits.Flow.UnitFlowPCU = upstreamTimesteps(i).OutFlow
                Dim countk As Double = (lastinflow.hour * linkmultiplier)
                lastFlow += countk

                ' Each timestep releases partialTimestep of the carried flow and keeps the rest,
                ' e.g. factor 0.5 and one pulse of 100 give 50, then 25, then 12.5 in later slots.
                Dim Element As Double = lastFlow * partialTimestep
                ' Adds to the slot rather than replacing it, so several sources sharing one array
                ' accumulate.
                SumOfInflows(steps) += Element
                lastFlow -= Element
            Next
            ' The tail of the carried flow keeps going to the following slots until it falls to
            ' 0.0005 or below.
            Do While (lastFlow > vn)
                steps = ModuloWrapper.WrapIntoRange(steps + 1, LaneCount)
                Dim Element = lastFlow * partialTimestep
                SumOfInflows(steps) += Element
                lastFlow -= Element
            Loop
            ' Whatever small amount remains goes to the last slot used, so the carried flow is
            ' placed in full.
            SumOfInflows(steps) += lastFlow
        End Sub

        Private Shared Sub AddSplitDischargePcu(ByVal simulatorIn As NetworkSimulator, ByVal upstreamTimesteps As LinkTimestepBase(),
                                                ByVal timestepsTime As Integer, ByVal partialTimestep As Double,
                                                ByVal linkmultiplier As Double, ByRef SumOfInflows As Double())
            Dim LaneCount = simulatorIn.InputData.TimeSteps

            Dim steps As Integer = 0
            ' M, the count of later timesteps an outflow is taken to spread over, comes from the
            ' dispersion factor, the delay and the timestep length.
            Dim MaximumAmountOfTimestepsforOutflows As Integer = CInt((((1 / partialTimestep) + timestepsTime - 1) /
                simulatorIn.InputData.TimestepLength.second)) -
                                                                 timestepsTime
            ' With M = 2 this is 1/9.
            Dim fraction As Double =
                    (1 / (Math.Pow((1 + MaximumAmountOfTimestepsforOutflows), 2)))

            Dim result As Double = 0
            Dim it As Double
            For i As Integer = 0 To LaneCount - 1

                steps = ModuloWrapper.WrapIntoRange(i + timestepsTime, LaneCount)

                Dim SumOfFirstTimesteps = 0.0
                Dim SumOfPreviousTimesteps = 0.0
                Dim SumOfLastTimestep = 0.0

                ' Both inner sums equal M(M+1)/2 times the same scaled outflow, e.g. 1 + 0 = 1 for
                ' M = 1.
                For l As Integer = 1 To MaximumAmountOfTimestepsforOutflows + 1
                    it = upstreamTimesteps(i).OutFlow.hour * linkmultiplier
                    Dim kd As Double = (MaximumAmountOfTimestepsforOutflows + 1 - l) * it
                    SumOfFirstTimesteps += kd
                    it = upstreamTimesteps(i).OutFlow.hour * linkmultiplier
                    Dim fld As Double = (MaximumAmountOfTimestepsforOutflows + 1 - l) * it
                    SumOfPreviousTimesteps += fld
                Next

                it = upstreamTimesteps(i).OutFlow.hour * linkmultiplier
                SumOfLastTimestep = (MaximumAmountOfTimestepsforOutflows + 1) * it
                ' The three sums add to (M+1)² times the scaled outflow; for M = 2 that is 3 + 3 +
                ' 3 = 9, and fraction 1/9 brings it back to one outflow.
                result = fraction * (SumOfFirstTimesteps + SumOfPreviousTimesteps + SumOfLastTimestep)

                ' The slot is overwritten, not added to, so a later upstream index that maps to
                ' the same slot replaces the earlier value.
                SumOfInflows(steps) = result
            Next
        End Sub

        ''' <summary>
        ''' Gives the total inflow of all sources for one sample, used as the stopline's node flow
        ''' in BuildTimestepGrid.
        ''' </summary>
        Public Shared Function ComputeNodeFlows(ByVal simulatorIn As NetworkSimulator, ByVal InputData As IStoplineResults,
                                                ByVal percentage As Double) As FrameworkModelUnits.Flow.UnitFlowPCU()
            Dim Data(InputData.InputData.Stopline._network.TimeSteps) As Double
            For i As Integer = 0 To InputData.InputData.Stopline._network.TimeSteps - 1
                Data(i) = 0
            Next

            ' Every source is spread into the single Data array, so their contributions sum; only
            ' AddDischargePcu is used here, whatever the PDM option.
            For Each networklink As LinkSource In InputData.InputData.UpstreamSources
                Dim partialTimestep As Double = networklink.ComputeDispersionFactor(percentage)
                Dim dt As Duration = networklink.ComputeDispersionStart(percentage)
                Dim timestepsTime As Integer
                If simulatorIn.InputData.UseChileanPdm Then
                    timestepsTime = CInt(dt.second * simulatorIn.InputData.StepsPerSecond)
                Else
                    timestepsTime = CInt(dt.second * simulatorIn.InputData.StepsPerSecond)
                End If

                Dim Link As IStoplineSet = simulatorIn.Links(networklink._upstreamLink)
                AddDischargePcu(simulatorIn,
                                Link.Results.timesteps,
                                timestepsTime,
                                partialTimestep,
                                networklink.FlowMultiplier,
                                Data)
            Next

            Dim nodeFlows(InputData.InputData.Stopline._network.TimeSteps) As FrameworkModelUnits.Flow.UnitFlowPCU

            ' A stopline with no upstream sources takes its own entry flow for each timestep
            ' instead.
            If InputData.InputData.UpstreamSources.Count() = 0 Then
                For i As Integer = 0 To InputData.InputData.Stopline._network.TimeSteps - 1
                    nodeFlows(i) = InputData.timesteps(i).EntryFlow
                Next
            Else

                For i As Integer = 0 To InputData.InputData.Stopline._network.TimeSteps - 1
                    nodeFlows(i) = New FrameworkModelUnits.Flow.UnitFlowPCU(Data(i), Kind.Hours)
                Next
            End If
            Return nodeFlows
        End Function
    End Class
End Namespace
