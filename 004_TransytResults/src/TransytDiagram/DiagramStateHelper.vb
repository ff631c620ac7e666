Imports System.Runtime.CompilerServices

Namespace TransytDiagram
    ''' <summary>
    ''' Diagram state kept between an import and the first opening of its diagram window: a file
    ''' imported without diagram data waits for the window to lay it out once.
    ''' </summary>
    Public NotInheritable Class DiagramStateHelper

        Private Class DiagramState
            Public WaitingForConversion As Boolean
        End Class

        Private Shared ReadOnly States As New ConditionalWeakTable(Of TransytDiagramData, DiagramState)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Marks the diagram as waiting: the next diagram window lays it out before showing it.
        ''' </summary>
        Public Shared Sub SetWaitingForUserInteractionToConvertOLDFilesToNewFormat(ByVal diagramData As TransytDiagramData)
            States.GetOrCreateValue(diagramData).WaitingForConversion = True
        End Sub

        Public Shared Function IsWaitingForUserInteractionToConvertOLDFilesToNewFormat(ByVal diagramData As TransytDiagramData) As Boolean
            Dim state As DiagramState = Nothing
            Return States.TryGetValue(diagramData, state) AndAlso state.WaitingForConversion
        End Function

        Public Shared Sub SetConvertOldFileToNewFormatAsConvertedAndClearInterrupt(ByVal diagramData As TransytDiagramData)
            Dim state As DiagramState = Nothing
            If States.TryGetValue(diagramData, state) Then
                state.WaitingForConversion = False
            End If
        End Sub

        ''' <summary>
        ''' Joins every link and traffic stream to its upstream connectors and recalculates the
        ''' sheet, so each item has its diagram geometry.
        ''' </summary>
        Public Shared Sub AutolinkAllElements(ByVal diagramData As TransytDiagramData)
            diagramData.WorldTransyt.ResolveUpstreamConnections()
            diagramData.World.Recalculate()
            SetConvertOldFileToNewFormatAsConvertedAndClearInterrupt(diagramData)
        End Sub

        ''' <summary>
        ''' Gives every link a straight line from its start node to its end node. A link missing
        ''' one of its nodes reaches out from the other one, its own length long, on the side the
        ''' layout says it approaches from.
        ''' </summary>
        Public Shared Sub PlaceLinks(ByVal diagramData As TransytDiagramData, ByVal layout As LayoutBase)
            For Each link As DiagramLink In diagramData.WorldTransyt.Links
                Dim reach As Double = Math.Max(link.xDataNodeItemLink.Length.Value.metre, 50.0)
                Dim startPoint As Framework.GenericClasses.Geometry.Vector3D
                Dim endPoint As Framework.GenericClasses.Geometry.Vector3D
                If link.EndTrafficNode IsNot Nothing Then
                    endPoint = New Framework.GenericClasses.Geometry.Vector3D(link.EndTrafficNode.Position.RawValue)
                    If link.StartTrafficNode IsNot Nothing AndAlso link.StartTrafficNode IsNot link.EndTrafficNode Then
                        startPoint = New Framework.GenericClasses.Geometry.Vector3D(link.StartTrafficNode.Position.RawValue)
                    Else
                        startPoint = endPoint + layout.GetApproachVector(link) * reach
                    End If
                ElseIf link.StartTrafficNode IsNot Nothing Then
                    startPoint = New Framework.GenericClasses.Geometry.Vector3D(link.StartTrafficNode.Position.RawValue)
                    endPoint = startPoint - layout.GetApproachVector(link) * reach
                Else
                    Continue For
                End If
                link.line.StartBend.Position.RawValue = startPoint
                link.line.StartBend.Position.SnapAndCommit()
                link.line.EndBend.Position.RawValue = endPoint
                link.line.EndBend.Position.SnapAndCommit()
            Next
        End Sub

    End Class
End Namespace
