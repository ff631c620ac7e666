' Draws one controller stream's signal diagram. Each phase is matched to one LaneQueueTracker, and
' the trackers are then stepped through the last lane simulation one second at a time, painting
' one column per second. It relies on the form's xOrigin, spacing, totalSeconds and PhaseUnit, and
' leaves yOrigin below the diagram for the drawing that follows.
Imports LaneQueueModel
Imports Localisation
Imports Cpdm.Units

Namespace TRANSYT_GUI.Forms
Partial Public Class frmSignalsCheck

    ''' <summary>
    ''' The controller's signals in the last lane simulation, second by second: the stage running
    ''' along the top, then one row per phase (in the order ComputeDiagramHeight counts them),
    ''' green while the phase shows green and, with effective greens ticked, a lighter strip while
    ''' traffic may go. The flows are drawn below it.
    ''' </summary>
    Private Sub DrawControllerStream(ByVal controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal g As Graphics)
        Dim font As New Font("Arial", 7)
        ' Rows are 2.5 phase units tall, e.g. PhaseUnit 10 gives 25 pixels; CInt rounds halves to
        ' even, so PhaseUnit 5 gives 12.
        Dim rowHeight As Integer = CInt(PhaseUnit * 2.5)
        ' Leaves a one-pixel gap between seconds unless spacing is under 3, e.g. spacing 4 gives
        ' 3-pixel bars, spacing 2 gives 2-pixel bars.
        Dim barWidth As Integer = spacing - If(spacing < 3, 0, 1)
        Dim controllerId As String = controllerStream.UniqueID.Value
        Dim results As App.Traffic.Analysis.SimulationResults = datafiletransyt.LastRunLaneAnalysisResults

        ' Each phase is followed through the first signalled lane or crossing that it controls.
        Dim phases As New List(Of String)
        Dim trackers As New List(Of LaneQueueTracker)
        For Each arm In datafiletransyt.TransytData.Network.Arms.Arms
            For Each stream In arm.TrafficStreams.TrafficStreams
                ' A phase is taken once, from the first qualifying stream that has a lane, so
                ' phases and trackers stay aligned by index.
                If stream.IsSignalControlled.IsTrue AndAlso stream.Signals.ControllerStream.Value = controllerId AndAlso Not phases.Contains(stream.Signals.Phase.Value) AndAlso stream.Lanes.Lanes.Count > 0 Then
                    phases.Add(stream.Signals.Phase.Value)
                    trackers.Add(New LaneQueueTracker(stream.Lanes.Lanes.First, results, controllerId))
                End If
            Next
        Next
        ' Crossings are scanned after arms, so their phases get the lower rows, and a phase
        ' already found on a traffic stream is not added again.
        For Each crossing In datafiletransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings
            If crossing.Signals.ControllerStream.Value = controllerId AndAlso Not phases.Contains(crossing.Signals.Phase.Value) Then
                phases.Add(crossing.Signals.Phase.Value)
                ' A crossing tracker has no lane and is identified by the crossing's ID instead.
                trackers.Add(New LaneQueueTracker(Nothing, results, controllerId, crossing.UniqueID.Value))
            End If
        Next

        g.DrawString(String.Format(Translator.Translate("Controller stream {0}"), controllerId), font, Brushes.White, xOrigin + 2, PhaseUnit)
        ' With no simulation results only this prompt is drawn, but the phase names below are
        ' still listed.
        If results Is Nothing Then
            g.DrawString(Translator.Translate("Run the lane simulation to see its signals."), font, Brushes.White, xOrigin + 2, PhaseUnit + 15)
        Else
            Dim lastStage As String = ""
            ' Inclusive bounds give totalSeconds + 1 columns.
            For second As Integer = 0 To totalSeconds
                ' The 30 pixels after xOrigin leave room for the phase names; e.g. second 10 at
                ' spacing 4 lands at xOrigin + 70.
                Dim x As Integer = xOrigin + 30 + second * spacing
                Dim time As New Duration(second, Kind.Seconds)
                For index As Integer = 0 To trackers.Count - 1
                    Dim tracker As LaneQueueTracker = trackers(index)
                    tracker.Update(time, Nothing, Nothing, False)
                    Dim y As Integer = PhaseUnit + 30 + index * rowHeight
                    ' The bar stops 8 pixels short of the row, leaving 3 pixels for the
                    ' effective-green strip and a 5-pixel gap before the next row.
                    g.FillRectangle(If(tracker.SignalsActualGreen, Brushes.Green, Brushes.DarkRed), x, y, barWidth, rowHeight - 8)
                    If chkEffectiveGreens.Checked AndAlso tracker.SignalsEffectiveGreen Then g.FillRectangle(Brushes.Lime, x, y + rowHeight - 8, barWidth, 3)
                Next
                ' The stage label comes from the first tracker only and is drawn only when it
                ' changes, so each stage name appears once, where it starts.
                If trackers.Count > 0 AndAlso trackers(0).SignalStageID <> lastStage Then
                    lastStage = trackers(0).SignalStageID
                    g.DrawString(lastStage, font, Brushes.White, x, PhaseUnit + 15)
                End If
            Next
        End If
        For index As Integer = 0 To phases.Count - 1
            g.DrawString(phases(index), font, Brushes.White, xOrigin + 2, PhaseUnit + 30 + index * rowHeight)
        Next

        ' yOrigin comes from ComputeDiagramHeight, not from the rows drawn here, so both must
        ' count the same phases.
        yOrigin = PhaseUnit + ComputeDiagramHeight(controllerStream)
        font.Dispose()
    End Sub

End Class
End Namespace
