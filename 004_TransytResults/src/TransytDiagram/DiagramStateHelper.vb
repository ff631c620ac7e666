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

    End Class
End Namespace
