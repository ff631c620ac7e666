' Draws the traffic streams and pedestrian crossings of one stage in the signal controller
' sequence diagram, both through DrawLink. A stream is drawn once, labelled with its display id
' and phase ids, and every downstream connector takes the stream's conflict flag. A crossing is
' drawn once per segment, with its label only on the first segment.
Imports FrameworkGui.Controls.StageSequenceDiagram
Imports Framework.GenericClasses.Geometry

Namespace LaneSimulationUi
    Partial Friend Class SignalControllerSequenceDiagram

        ''' <summary>
        ''' Draws a traffic stream like a link: its outline, its phases and whether it gives way to a
        ''' running conflict.
        ''' </summary>
        Private Sub DrawTrafficStreamData(ByVal _graphics As System.Drawing.Graphics, ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D)
            Dim streamPhases As List(Of SignalModel.PlanPhase) = Me.PhasesOnTrafficStream(stream)
            ' With no phases the label shows "?"; phases with ids A and C show "A, C".
            Dim phaseText As String = If(streamPhases.Count = 0, "?", String.Join(", ", streamPhases.Select(Function(phase) phase.Id)))
            Dim hasConflict As Boolean = Me.DoesTrafficStreamHaveConflict(stream, stage)
            ' Maps each downstream connector to the stream's conflict flag, so DrawLink marks
            ' every connector alike. A downstream listed twice would make Add throw.
            Dim connectorConflicts As New Dictionary(Of Core.IConnectable, Boolean)
            For Each downstream As Core.IConnectable In stream.Downstreams
                connectorConflicts.Add(downstream, hasConflict)
            Next
            Dim text As String = String.Format(Localisation.Translator.Translate("Traffic Stream {0}, {1}"), stream.DisplayID.ToString(), phaseText)
            Me.DrawLink(_graphics, stage, streamPhases, hasConflict, Me.GetTrafficStreamBoundaries(stream, ptBottomRight, ptTopLeft), ptTopLeft, ptBottomRight, text, False, False, False, False, False, True, True, False, stream.DisplayID.ToString(), True, stream.Downstreams, connectorConflicts, "")
        End Sub

        ''' <summary>
        ''' Draws each segment of a crossing in the colour of its phases.
        ''' </summary>
        Private Sub DrawPedestrianLinkData(ByVal _graphics As System.Drawing.Graphics, ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D)
            Dim crossingPhases As List(Of SignalModel.PlanPhase) = Me.PhasesOnPedestrianLink(crossing)
            Dim text As String = String.Format(Localisation.Translator.Translate("Crossing {0}"), crossing.UniqueID.Value)
            For Each segment As SegmentBounds In Me.GetPedestrianCrossingBoundaries(crossing, ptBottomRight, ptTopLeft)
                ' Crossings are never drawn as conflicting and get no connectors, so empty
                ' collections are passed.
                Me.DrawLink(_graphics, stage, crossingPhases, False, segment, ptTopLeft, ptBottomRight, text, False, False, False, False, False, segment Is Nothing, False, False, crossing.UniqueID.Value, False, New List(Of Core.IConnectable), New Dictionary(Of Core.IConnectable, Boolean), "")
                ' Clearing the label after the first pass keeps later segments of the same
                ' crossing unlabelled.
                text = ""
            Next
        End Sub

    End Class
End Namespace
