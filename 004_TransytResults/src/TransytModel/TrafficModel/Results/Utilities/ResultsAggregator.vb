' Reduces per-stopline results to single network figures. ComputeMeanJourneySpeed gives a
' flow-weighted mean speed. AggregateResults applies a getValue delegate to each link and combines
' the values by Sum, Value, Max, Min or Average. Sum and Average can weight each link by its share
' of one or more repeat quantities, and each share's total comes from a recursive unweighted Sum
' over the same collection. No state outlives a call.
Imports App.Stopline.Timesteps
Imports Cpdm.Units
Imports DelayMetrics
Imports MeasureModel
Imports FlareCalculation
Imports FrameworkModelUnits.Flow

Namespace TransytModel.TrafficModel.Results.Utilities

#Region "ResultsAggregator"
    Public Class ResultsAggregator
        ''' <summary>
        ''' Divides total flow by the sum of flow/speed, giving a flow-weighted harmonic mean. For
        ''' example, 600 pcu/h at 30 kph and 300 at 60 give 900 / (20 + 5) = 36 kph. Links with
        ''' non-positive speed add neither flow nor time.
        ''' </summary>
        Public Shared Function ComputeMeanJourneySpeed(ByVal results As ICollection(Of IStoplineResults)) As Double
            Dim sumTime As Double = 0
            Dim sumEntryFlow As Double = 0

            For Each res In results
                If res.MeanJourneySpeed.kph > 0 Then
                    sumEntryFlow += res.AverageEntryFlow.hour
                    sumTime += res.AverageEntryFlow.hour / res.MeanJourneySpeed.kph
                End If
            Next

            Dim averageSpeed As Double = 0
            ' When the collection is empty or every link was skipped, sumTime stays 0 and the
            ' result is 0 rather than a division by zero.
            If sumTime > 0 Then
                averageSpeed = (sumEntryFlow / sumTime)
            End If

            Return averageSpeed
        End Function
        ''' <summary>
        ''' Computes average network results, optionally with repeats
        ''' </summary>
        ''' <param name="results">Single links to be aggregated</param>
        ''' <param name="getValue">Method used to extract desired result from links</param>
        ''' <param name="aggregationMethod">Average, Sum, Value, Max or Min aggregation method</param>
        ''' <param name="repeatsGetValue">Methods used to extract result and weights for repeated links, ordered in increasing aggregation level</param>
        Public Shared Function AggregateResults([results] As ICollection(Of IStoplineResults),
                                                getValue As getValue,
                                                aggregationMethod As Shape,
                                                ParamArray repeatsGetValue As getValue()) As Double
            Dim aggregationValue As Double
            Dim totalValue As Double = 0


            Select Case aggregationMethod
                Case Shape.Sum
                    ' Each repeat total is a plain Sum with no repeats. The dictionary is keyed by
                    ' delegate, so passing an equal repeat getter twice makes Add throw.
                    Dim fractionalWeights As New Dictionary(Of getValue, Double)
                    For Each repeatGetValue In repeatsGetValue
                        fractionalWeights.Add(repeatGetValue, AggregateResults(results, repeatGetValue, Shape.Sum))
                    Next

                    For Each linkResult In results
                        ' The weight is a product of shares. A link flow of 200 out of 1000 gives
                        ' 0.2, and a second repeat of 3 out of 6 takes it to 0.1.
                        Dim weight As Double = 1.0
                        For Each repeatGetValue In repeatsGetValue
                            Dim repeatValue As Object = repeatGetValue(linkResult)
                            Dim valueForRepeat As Double = 0
                            ' Only UnitFlowPCU (per hour), Double and Int32 repeat values are
                            ' converted. Any other type leaves valueForRepeat at 0.
                            If TypeOf repeatValue Is UnitFlowPCU Then
                                valueForRepeat = (CType(repeatValue, UnitFlowPCU)).hour
                            End If
                            If TypeOf repeatValue Is Double Then valueForRepeat = CType(repeatValue, Double)
                            If TypeOf repeatValue Is Int32 Then valueForRepeat = CType(repeatValue, Int32)
                            weight *= valueForRepeat / fractionalWeights(repeatGetValue)
                            ' The check follows the division. Double division by zero does not
                            ' throw, so the non-finite weight is simply replaced by 0.
                            If (fractionalWeights(repeatGetValue) = 0) Then
                                weight = 0
                            End If
                        Next
                        ' Each known type is reduced to a fixed unit before weighting: kph for
                        ' speed, seconds for delays and durations, and per hour for flows and
                        ' rates. Any other type throws and aborts the whole aggregation.
                        Dim val As Object = getValue(linkResult)
                        If TypeOf val Is Speed Then
                            totalValue += (CType(val, Speed)).kph * weight
                        ElseIf TypeOf val Is PcuTotalDelay Then
                            totalValue += (CType(val, PcuTotalDelay)).second * weight
                        ElseIf TypeOf val Is AverageDelayPerVeh Then
                            totalValue += (CType(val, AverageDelayPerVeh)).second * weight
                        ElseIf TypeOf val Is Duration Then
                            totalValue += (CType(val, Duration)).second * weight
                        ElseIf TypeOf val Is UnitFlowPCU Then
                            totalValue += (CType(val, UnitFlowPCU)).hour * weight
                        ElseIf TypeOf val Is DelayResult Then
                            totalValue += (CType(val, DelayResult)).hour * weight
                        ElseIf TypeOf val Is PcuDelayRate Then
                            totalValue += (CType(val, PcuDelayRate)).hour.hour * weight
                        ElseIf TypeOf val Is Double Then
                            totalValue += (CType(val, Double)) * weight
                        ElseIf TypeOf val Is Int32 Then
                            totalValue += CType(val, Int32) * weight
                        ElseIf TypeOf val Is Occupancy Then
                            totalValue += (DirectCast(val, Occupancy)).value * weight
                        Else
                            Throw New NotImplementedException("Unrecognised results aggregation type")
                        End If
                    Next
                    aggregationValue = totalValue
                Case Shape.Value
                    ' Takes the first link in enumeration order. An empty collection leaves the
                    ' default 0. CDbl is applied directly, so getValue must return something it
                    ' can convert.
                    For Each link As IStoplineResults In results
                        aggregationValue = CDbl(getValue(link))
                        Exit For
                    Next
                Case Shape.Max
                    ' The running maximum starts at 0, so all-negative values and an empty
                    ' collection both yield 0.
                    For Each link As IStoplineResults In results
                        totalValue = Math.Max(totalValue, CDbl(getValue(link)))
                    Next
                    aggregationValue = totalValue
                Case Shape.Min
                    ' Seeding from the first link keeps 0 from capping the minimum. That link's
                    ' getter is called twice, and an empty collection gives 0.
                    Dim isFirst As Boolean = True
                    For Each link As IStoplineResults In results
                        If isFirst Then totalValue = CDbl(getValue(link))
                        isFirst = False
                        totalValue = Math.Min(totalValue, CDbl(getValue(link)))
                    Next
                    aggregationValue = totalValue
                Case Shape.Average
                    Dim fractionalWeights As New Dictionary(Of getValue, Double)
                    For Each repeatGetValue In repeatsGetValue
                        fractionalWeights.Add(repeatGetValue, AggregateResults(results, repeatGetValue, Shape.Sum))
                    Next

                    For Each link As IStoplineResults In results
                        Dim fractionalWeight As Double = 1.0
                        For Each repeatGetValue In repeatsGetValue
                            ' Unlike Sum, repeat values go straight through CDbl with no unit-type
                            ' handling. With values 10 and 20 and flows 100 and 300, the weights
                            ' are 0.25 and 0.75, giving 17.5; without repeats the result is 15.
                            fractionalWeight *= CDbl(repeatGetValue(link)) / fractionalWeights(repeatGetValue)
                            ' As in Sum, a zero total gives the link no weight rather than NaN.
                            If (fractionalWeights(repeatGetValue) = 0) Then
                                fractionalWeight = 0
                            End If
                        Next
                        totalValue += CDbl(getValue(link)) * fractionalWeight
                    Next
                    ' The divisor is the link count when no repeats are given; with repeats the
                    ' weights already sum to one (to zero when a repeat's total is zero, giving 0).
                    ' An empty collection gives 0 / 0, which is NaN.
                    aggregationValue = If(repeatsGetValue.Length = 0, totalValue / results.Count, totalValue)
            End Select
            Return aggregationValue
        End Function

        ''' <summary>
        ''' Returns one result from a link as Object. The type tests in AggregateResults decide how
        ''' it becomes a number.
        ''' </summary>
        Delegate Function getValue(linkResults As IStoplineResults) As Object
    End Class
#End Region

End Namespace
