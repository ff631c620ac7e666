' Turns histograms that map a whole-number queue size to its sample count into percentile values
' for pcu or vehicle counts, interpolating linearly inside the bucket where the target falls. It
' also supplies the sampling gate that the metrics classes check before each update.
Imports MeasureModel

Namespace App.Traffic.Analysis
    Friend Class QueueStatistics
        Public Enum SampleMode
            Disabled = 0
            Enabled = 1
        End Enum
        Public Shared Function ComputePcuPercentile(points As IPointCounts, percentile As Double) As Occupancy
            Dim pcuValue As Double = PcuAtPercentile(points.PointsPcu, points.PointCount, percentile)
            Return New Occupancy(pcuValue)
        End Function
        Public Shared Function ComputeVehPercentile(points As IPointCounts, percentile As Double) As Fraction
            Dim vehAtPercentile As Double = PcuAtPercentile(points.PointsVeh, points.PointCount, percentile)
            Return New Fraction(vehAtPercentile)
        End Function
        Private Shared Function PcuAtPercentile(pointCounts As Dictionary(Of Integer, Integer), pointCount As Integer, percentile As Double) As Double
            Dim indexes As New List(Of Integer)(pointCounts.Keys)
            indexes.Sort()
            ' CInt rounds half to even, so 10 samples at the 65th percentile give a target of 6.
            Dim pcuAtPercentileReal As Integer = CInt(pointCount * (percentile / 100))
            Dim pcuCount As Integer = 0
            Dim previousIndex As Integer = 0
            Dim index As Integer
            Dim previousCount As Integer
            Dim i As Integer
            For i = 0 To indexes.Count - 1
                index = indexes(i)
                previousCount = pcuCount
                pcuCount += pointCounts(index)
                ' Stop at the first size whose running total passes the target; previousIndex is
                ' then the size before it, or 0 if it is the first.
                If pcuCount > pcuAtPercentileReal Then
                    Exit For
                End If
                previousIndex = index
            Next
            ' No size passed the target, as at the 100th percentile, so return the largest size,
            ' or 0 when the histogram is empty.
            If i = indexes.Count Then
                Return If(indexes.Count > 0, indexes.Last(), 0)
            End If
            ' A crossing in the last bucket returns that size with no interpolation.
            If i = indexes.Count - 1 Then
                Return index
            End If
            ' Example {0:5, 2:3, 4:2} at 65: the crossing is at size 2, with a 0.5 share below it
            ' and a 0.3 share inside it, so 0 + (0.15/0.3) × 2 = 1.
            Dim percentileLower As Double = previousCount / pointCount
            Dim percentileHigher As Double = pcuCount / pointCount - percentileLower
            Dim percentileDiff As Double = percentile / 100 - percentileLower
            Dim pcuDiff As Double = index - previousIndex
            Return previousIndex + (percentileDiff / percentileHigher) * pcuDiff
        End Function
        Private Shared Function ComparePolicies(baseline As Double, candidate As Double) As Double
            If baseline = 0 Then
                Return 1
            Else
                Dim value As Double = Math.Log10(candidate + 1)
                Dim base As Double = Math.Log10(baseline + 1)
                Dim ratio As Double = (value - base) * (1 / value)
                Return If(Double.IsNaN(ratio), 0, ratio)
            End If
        End Function
        ''' <summary>
        ''' Accepts every count, so each metrics update applies its sample.
        ''' </summary>
        Public Shared Function IsSampleDue(count As Integer) As Boolean
            Return True
        End Function
    End Class
End Namespace
