' Works out averages for a network approach and for a stopline from the approaches that feed it.
' Approach cruise time averages its upstream sources, or its default source when it has none,
' weighted by each source's FlowSudoProportion. Stopline averages read each approach's
' AverageCruiseTime, CruiseSpeed and Length, weighted by the approach's pcu per hour from
' GetFlows. Every average goes through WeightedMean. Empty inputs return zero, except road length,
' which returns the stopline's own length.
Imports Cpdm.Units
Imports FrameworkModelUnits
Imports NetworkModel

Namespace GapAnalysis
    ''' <summary>
    ''' Averages over the sources feeding an approach, and over the approaches of a stopline, each
    ''' weighted by its flow; with no flow every item weighs the same.
    ''' </summary>
    Friend Class ApproachMetrics

        ''' <summary>
        ''' The cruise time of the sources feeding the approach, or of its default (entry) source
        ''' when nothing feeds it.
        ''' </summary>
        Public Shared Function GetAverageCruiseTime(ByVal approach As Approach) As Duration
            Dim sources As List(Of LinkSource) = GetSources(approach)
            ' With neither upstream nor default source the time is zero, which GetCruiseSpeed then
            ' turns into a zero speed.
            If sources.Count = 0 Then Return Duration.Zero
            Dim weights As List(Of Double) = sources.Select(Function(source) source.FlowSudoProportion).ToList()
            ' Example: sources of 20 s and 40 s with weights 3 and 1 give (60 + 40) / 4 = 25 s.
            Return New Duration(WeightedMean(sources.Select(Function(source) source._cruiseTime.second).ToList(), weights), Kind.Seconds)
        End Function

        ''' <summary>
        ''' The approach length over its average cruise time.
        ''' </summary>
        Public Shared Function GetCruiseSpeed(ByVal approach As Approach) As Speed
            Dim cruiseTime As Duration = GetAverageCruiseTime(approach)
            ' Guards the division below against a zero or negative cruise time.
            If cruiseTime.hour <= 0.0 Then Return Speed.Zero
            ' Example: 0.5 km over 36 s (0.01 h) gives 50 kph.
            Return New Speed(approach.Length.kilometre / cruiseTime.hour, SpeedUnit.KilometresPerHour)
        End Function

        Public Shared Function GetAverageCruiseTime(ByVal stopline As CtmLink) As Duration
            Dim links As List(Of Approach) = stopline.Links.ToList()
            If links.Count = 0 Then Return Duration.Zero
            Return New Duration(WeightedMean(links.Select(Function(link) link.AverageCruiseTime.second).ToList(), GetFlows(links)), Kind.Seconds)
        End Function

        Public Shared Function GetAverageCruiseSpeed(ByVal stopline As CtmLink) As Speed
            Dim links As List(Of Approach) = stopline.Links.ToList()
            If links.Count = 0 Then Return Speed.Zero
            ' Speeds are averaged directly by flow, so the result can differ from average length
            ' over average cruise time.
            Return New Speed(WeightedMean(links.Select(Function(link) link.CruiseSpeed.kph).ToList(), GetFlows(links)), SpeedUnit.KilometresPerHour)
        End Function

        Public Shared Function GetAverageRoadLength(ByVal stopline As CtmLink) As UnitDistance
            Dim links As List(Of Approach) = stopline.Links.ToList()
            ' With no approaches the stopline's own length is returned.
            If links.Count = 0 Then Return stopline._length
            Return New UnitDistance(WeightedMean(links.Select(Function(link) link.Length.metre).ToList(), GetFlows(links)), Phase.Metre)
        End Function

        ''' <summary>
        ''' Pcu per vehicle over all the stopline's approaches.
        ''' </summary>
        Public Shared Function GetPcuFactor(ByVal stopline As CtmLink) As Double
            Dim pcu As Double = 0.0
            Dim vehicles As Double = 0.0
            For Each link As Approach In stopline.Links
                ' Totals are summed before dividing, so busier approaches count for more: 120
                ' pcu/h over 100 veh/h gives 1.2.
                pcu += link.Flow.pcu.hour
                vehicles += link.Flow.veh.hour
            Next
            ' With no vehicle flow, one pcu per vehicle is assumed.
            If vehicles <= 0.0 Then Return 1.0
            Return pcu / vehicles
        End Function

        Private Shared Function GetSources(ByVal approach As Approach) As List(Of LinkSource)
            Dim sources As New List(Of LinkSource)(approach.UpstreamSources)
            If sources.Count = 0 AndAlso approach.DefaultSource IsNot Nothing Then
                sources.Add(approach.DefaultSource)
            End If
            Return sources
        End Function

        Private Shared Function GetFlows(ByVal links As List(Of Approach)) As List(Of Double)
            Return links.Select(Function(link) link.Flow.pcu.hour).ToList()
        End Function

        Private Shared Function WeightedMean(ByVal values As List(Of Double), ByVal weights As List(Of Double)) As Double
            Dim total As Double = weights.Sum()
            ' Average throws on an empty list; every caller returns early when there are no items,
            ' so values is never empty here.
            If total <= 0.0 Then Return values.Average()
            Dim sum As Double = 0.0
            ' Each caller builds values and weights from the same list, so both have the same
            ' count.
            For index As Integer = 0 To values.Count - 1
                sum += values(index) * weights(index)
            Next
            Return sum / total
        End Function

    End Class
End Namespace
