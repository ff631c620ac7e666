' Scans a cyclic array of flow values from one index to another, wrapping past the end, and
' returns where the first qualifying run of flow begins, or -1. A run opens on a cell at or above
' the zero-flow threshold that follows one below it. It survives dips of up to
' MaximumAllowedHeadway cells and closes on a longer dip. It qualifies when CalculateAverageFlow
' over its cells meets AverageFlowThreshold.
Namespace GapAnalysis
    Friend Class GapDetector
        Public Shared Function FindGapStart(startIndex As Integer, endIndex As Integer, flows As Double(), options As GapDetectionOptions) As Integer
            If options.MaximumAllowedHeadway < 0 Then
                Throw New ArgumentException()
            End If
            If options.ZeroFlowThreshold < 0.0 Then
                Throw New ArgumentException()
            End If
            If options.AverageFlowThreshold < 0.0 Then
                Throw New ArgumentException()
            End If
            If startIndex < 0 Or startIndex > flows.Length Then
                Throw New ArgumentException()
            End If
            If endIndex < 0 Or endIndex >= flows.Length Then
                Throw New ArgumentException()
            End If
            If endIndex = startIndex Then
                Throw New ArgumentException()
            End If
            Dim result As Integer
            Dim starts = New List(Of Integer)()
            Dim zeroCount = 0
            Dim inGap = False
            Dim flowSum = 0.0
            Dim candidateStart = startIndex
            Dim inFlow = False
            ' The circular distance from start to end, so the loop visits span + 1 cells; e.g.
            ' length 6, start 4 and end 1 give span 3, visiting 4, 5, 0, 1.
            Dim span = (endIndex + flows.Length - startIndex) Mod flows.Length
            Dim first = startIndex
            Dim last = startIndex + span
            Dim i = first
            While i <= last
                Dim index = i Mod flows.Length
                Dim flowValue = flows(index)
                If flowValue >= options.ZeroFlowThreshold Then
                    ' Only a rising edge opens a run or clears the dip count. At index 0 the
                    ' previous cell wraps to the array's end.
                    If flows((index + flows.Length - 1) Mod flows.Length) < options.ZeroFlowThreshold Then
                        If inFlow = False Then
                            inFlow = True
                            candidateStart = index
                            flowSum = 0.0
                        End If
                        If inGap Then
                            inGap = False
                        End If
                        zeroCount = 0
                    End If
                    flowSum += flowValue
                Else
                    zeroCount += 1
                    ' When the dip is too long, the run ends at the cell before the dip. E.g.
                    ' flows 0,30,30,0,0,0 with threshold 20 and headway 1: at i 4 the run over
                    ' cells 1..2 averages 60 / 2 = 30.
                    If zeroCount > options.MaximumAllowedHeadway AndAlso Not inGap Then
                        inGap = True
                        If flowSum > 0.0 AndAlso GapDetector.CalculateAverageFlow(candidateStart, (i - zeroCount + flows.Length) Mod flows.Length, flows.Length, flowSum) >= options.AverageFlowThreshold Then
                            If inFlow Then
                                starts.Add(candidateStart)
                            End If
                            flowSum = 0.0
                        End If
                        inFlow = False
                    End If
                End If
                i += 1
            End While
            ' A run still open when the scan ends is judged up to the last visited cell.
            If inFlow AndAlso flowSum > 0.0 AndAlso GapDetector.CalculateAverageFlow(candidateStart, startIndex + span, flows.Length, flowSum) >= options.AverageFlowThreshold Then
                starts.Add(candidateStart)
            End If
            ' Starts are kept in scan order, so the earliest one is returned.
            If starts.Count = 0 Then
                result = -1
            Else
                result = starts(0)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Divides total by the number of cells in the inclusive circular range, so endIndex may
        ''' exceed length.
        ''' </summary>
        Public Shared Function CalculateAverageFlow(startIndex As Integer, endIndex As Integer, length As Integer, total As Double) As Double
            Dim count = (endIndex + length - startIndex) Mod length
            Return total / (count + 1)
        End Function
    End Class
End Namespace
