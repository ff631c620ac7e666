' Builds per-time-segment flows for every link and its sources according to the profile type.
' Index 0 of a flow set holds the whole-period hourly flow and indices 1 to N hold the segment
' flows. Flat copies index 0 into every segment, Gaussian spreads it through GetGauss, and Direct
' averages the segments back into index 0. With a single time segment, the link is forced to
' Direct and its sources are not visited.
Imports System.Runtime.InteropServices
Imports TRANSYT.DataFileNS
Imports Cpdm.Units
Imports TransytSorting
Imports TransytResults
Imports TRANSYTDataModel

Namespace Transyt.CycleTiming
Friend Class ProfileFlowBuilder

#Region "Public Shared Methods"


    ''' <summary>
    ''' An unknown profile type throws NotImplementedException part way through, after earlier links
    ''' have already been updated.
    ''' </summary>
    Public Shared Sub ApplyProfileFlows(ByVal dataFile As DataFileTransyt)
        Dim timeSegments As Integer = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
        Dim modelledTimePeriod As Integer = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.ModelledTimePeriod.Value

        'Assign to all
        For Each link As TransytData.Link In dataFile.TransytData.Network.Links.Links

            If timeSegments = 1 Then
                link.Flows.ProfileType.Value = ProfileTypeSetting.ProfileType.Direct
            Else

                Select Case link.Flows.ProfileType.Value
                    Case ProfileTypeSetting.ProfileType.Flat
                        Dim flow = link.Flows.getFlowsObj(0).TotalFlow.Value.hour
                        For timesegment = 1 To timeSegments
                            link.Flows.getFlowsObj(timesegment).TotalFlow.Value = New FlowValue(flow, Kind.Hours)
                        Next
                    Case ProfileTypeSetting.ProfileType.Gaussian
                        Dim profile = GetGauss(link.Flows.getFlowsObj(0).TotalFlow.Value.hour, timeSegments, modelledTimePeriod)
                        For timesegment = 1 To timeSegments
                            link.Flows.getFlowsObj(timesegment).TotalFlow.Value = New FlowValue(profile(timesegment - 1), Kind.Hours)
                        Next
                    ' Direct treats the entered segment flows as authoritative. For example,
                    ' segments of 100, 200 and 300 per hour give an average of 200, which is
                    ' written to index 0.
                    Case ProfileTypeSetting.ProfileType.Direct
                        Dim total As Double = 0

                        For timesegment = 1 To timeSegments
                            total += link.Flows.getFlowsObj(timesegment).TotalFlow.Value.hour
                        Next

                        Dim averageflow = total / timeSegments

                        link.Flows.getFlowsObj(0).TotalFlow.Value = New FlowValue(averageflow, Kind.Hours)
                    Case Else
                        Throw New NotImplementedException("Unknown Profile Type")
                End Select

                'Loop around all sources
                For Each source As TransytData.LinkSourcesSource In link.Sources.Sources
                    If timeSegments = 1 Then
                        source.ProfileType.Value = ProfileTypeSetting.ProfileType.Direct
                    Else

                        Select Case source.ProfileType.Value
                            Case ProfileTypeSetting.ProfileType.Flat
                                Dim flow = source(0).TotalFlow.Value.hour
                                For timesegment = 1 To timeSegments
                                    source(timesegment).TotalFlow.Value = New FlowValue(flow, Kind.Hours)
                                Next
                            Case ProfileTypeSetting.ProfileType.Gaussian
                                Dim profile = GetGauss(source(0).TotalFlow.Value.hour, timeSegments, modelledTimePeriod)
                                For timesegment = 1 To timeSegments
                                    source(timesegment).TotalFlow.Value = New FlowValue(profile(timesegment - 1), Kind.Hours)
                                Next
                            Case ProfileTypeSetting.ProfileType.Direct
                                Dim total As Double = 0

                                For timesegment = 1 To timeSegments
                                    total += source(timesegment).TotalFlow.Value.hour
                                Next

                                Dim averageflow = total / timeSegments

                                source(0).TotalFlow.Value = New FlowValue(averageflow, Kind.Hours)
                            Case Else
                                Throw New NotImplementedException("Unknown Profile Type")
                        End Select
                    End If
                Next
            End If

        Next
    End Sub

    ''' <summary>
    ''' Returns one flow per segment, with entry i-1 for segment i, evaluated at each segment's
    ''' midpoint. The base flow is scaled by 0.75. Midpoints before 15 or after the period minus 15
    ''' get that flat value, and the rest follow a bell curve centred on half the period, peaking at
    ''' 1.5 times the scaled flow.
    ''' </summary>
    Private Shared Function GetGauss(ByVal origFlow As Double, ByVal numberOfTimeSegments As Integer, ByVal modelledTimePeriod As Integer) As List(Of Double)

        Dim leftStartLimit As Double = 15 ' Mins
        Dim timeSegmentDuration As Double = modelledTimePeriod / numberOfTimeSegments
        Dim leftFlowChange As Double = 15.0F
        Dim leftEndLimit As Double = modelledTimePeriod / 2
        Dim rightStartLimit As Double = modelledTimePeriod - leftStartLimit
        origFlow *= 0.75
        Dim leftFlowPeak As Double = origFlow

        Dim middlePeak As Double = 1.5 * origFlow
        Dim rightFlow As Double = origFlow

        ' Dispersial:
        Dim dispersial As Double = 450.0 / Math.Log(1.5)

        Dim returnValues As List(Of Double) = New List(Of Double)

        For interval As Double = 1 To numberOfTimeSegments

            ' For example, a period of 60 with 4 segments gives a duration of 15 and midpoints
            ' 7.5, 22.5, 37.5 and 52.5. For q = 1000, the outer two flows are 750 and the inner
            ' two are 1125 × exp(-56.25/2219.7) ≈ 1097.
            Dim timeOfPoint = (interval * timeSegmentDuration) - (timeSegmentDuration * 0.5)
            Dim flowValue As Double = -1

            If timeOfPoint < leftFlowChange Then
                flowValue = leftFlowPeak
            ElseIf timeOfPoint > rightStartLimit Then
                flowValue = rightFlow
            Else
                flowValue = middlePeak * Math.Exp(-((timeOfPoint - leftEndLimit) ^ 2) / (2 * dispersial))
            End If

            returnValues.Add(flowValue)

        Next

        Return returnValues
    End Function

#End Region

End Class
End Namespace
