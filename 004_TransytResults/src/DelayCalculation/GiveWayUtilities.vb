' Helpers for give-way control: one finds the downstream locked streams that a stream's paths run
' into, and the other pauses or resumes a lane's controlling-flow window according to whether its
' signal approach is blocked.
Imports Control
Imports LaneSimulation.Context
Imports LaneSimulationModel.Layout
Imports LaneSimulationModel.Vehicles

Namespace DelayCalculation
    Friend Class GiveWayUtilities

        ''' <summary>
        ''' For each path through the stream, scans at most two streams ahead and stops at the first
        ''' monitored stream. It records the first locked stream not already found, and the HashSet
        ''' keeps each stream once.
        ''' </summary>
        Public Shared Function GetConflictingStreams(ByVal stream As TrafficStream, Optional ByVal excludeSelf As Boolean = False) As List(Of TrafficStream)
            Dim conflicting As New HashSet(Of TrafficStream)()
            Dim maxStreamsAhead As Integer = 2
            For Each streamPath As OdMatrixPath In stream.Paths
                Dim position As Integer = streamPath.IndexOfStream(stream)
                ' A stream at the end of the path has nothing downstream, so that path adds
                ' nothing.
                If position < streamPath.Streams.Count - 1 Then
                    For index As Integer = position + 1 To streamPath.Streams.Count - 1
                        If streamPath.Streams(index).IsMonitored Then
                            Exit For
                        End If
                        ' A locked stream that is already collected does not end the scan, so a
                        ' second locked stream within the two-step limit can still be added for
                        ' that path.
                        If index - position <= maxStreamsAhead AndAlso streamPath.Streams(index).IsLocked AndAlso Not conflicting.Contains(streamPath.Streams(index)) Then
                            conflicting.Add(streamPath.Streams(index))
                            Exit For
                        End If
                    Next
                End If
            Next
            Return conflicting.ToList()
        End Function

        ''' <summary>
        ''' Only lanes have a controlling window, so other signalised items are left unchanged,
        ''' although IsBlocked is still evaluated for them.
        ''' </summary>
        Public Shared Sub UpdateGiveWayController(ByVal context As SimulationContext, ByVal simStep As SimulationStep, ByVal approach As SignalApproach)
            Dim blocked As Boolean = approach.IsBlocked(simStep, context)
            If TypeOf approach.SignalisedItem Is Lane Then
                UpdateControllingWindow(DirectCast(approach.SignalisedItem, Lane), blocked, context, simStep)
            End If
        End Sub

        Private Shared Sub UpdateControllingWindow(ByVal targetLane As Lane, ByVal blocked As Boolean, ByVal context As SimulationContext, ByVal simStep As SimulationStep)
            ' Acts only when UseQuickResponseV2 is on and the lane has a window: a blocked
            ' approach pauses the window at the current step; otherwise it is unpaused.
            If context.Options.UseQuickResponseV2 AndAlso targetLane.DepartingVehsWindowForControllingFlow IsNot Nothing Then
                If blocked Then
                    targetLane.DepartingVehsWindowForControllingFlow.Pause(context, simStep)
                    Return
                End If
                targetLane.DepartingVehsWindowForControllingFlow.Unpause(context, simStep)
            End If
        End Sub
    End Class
End Namespace
