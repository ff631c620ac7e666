' Picks the diagram elements to highlight for a network view by first gathering every element tied
' to a pedestrian crossing or pedestrian link into a partial set, then adding the remaining
' elements to the highlight list. The partial set is never returned; it only filters nodes,
' controller streams, OD locations and matrices. Arms, their traffic streams, non-pedestrian links
' and priority junctions are highlighted without filtering.
Imports DiagramRendering
Imports App.Views
Imports App.NetconUpdates
Imports TransytResults
Imports TRANSYTNetcon.Netcon.ViewDataNS

Namespace TRANSYTNetcon.Netcon.Highlighting
Public Class PedestrianHightlighter : Implements IItemProvider

	Function GetItems(selection As NetworkViewModel) As ICollection(Of DiagramElement) Implements IItemProvider.GetItems
		Dim result_highlight As New List(Of DiagramElement)
		Dim result_showPartial As New List(Of DiagramElement)

		For Each c In selection.Pedestrians.PedestrianCrossings
			' The partial list is checked with linear Contains calls, so cost grows with its size.
			If c.ControllerStream IsNot Nothing AndAlso Not result_showPartial.Contains(c.ControllerStream) Then
				result_showPartial.Add(c.ControllerStream)
			End If
			If c.TrafficNode IsNot Nothing AndAlso Not result_showPartial.Contains(c.TrafficNode) Then
				result_showPartial.Add(c.TrafficNode)
			End If
			' Collects OD locations whose entry connections point at this crossing; AddRange does
			' not skip duplicates, which only matters for list size since the list is used for
			' lookups.
			result_showPartial.AddRange((From local_matrix In selection.OdMatrices From location In local_matrix.locations From entries In location.Value.Location.EntryConnections Where entries.Value.PedestrianCrossing Is c.Crossing Select location.Value).ToList())
			result_showPartial.AddRange((From local_matrix In selection.OdMatrices From location In local_matrix.locations From exits In location.Value.Location.ExitConnections Where exits.Value.PedestrianCrossing Is c.Crossing Select location.Value).ToList())
		Next

		For Each l In selection.Links
			' Non-pedestrian links are highlighted along with their upstream links, while
			' pedestrian links instead mark their end node and controller stream as partial.
			If l.link.xDataNodeItemLink.TrafficType.Value <> LinkTrafficTypeSetting.TrafficType.Pedestrian Then
				result_highlight.Add(l)
				For Each upstream In l.UpstreamLinks
					result_highlight.Add(upstream)
				Next
			Else
				If l.EndTrafficNode IsNot Nothing AndAlso Not result_showPartial.Contains(l.EndTrafficNode) Then
					result_showPartial.Add(l.EndTrafficNode)
				End If
				If Not result_showPartial.Contains(l.ControllerStream) Then
					result_showPartial.Add(l.ControllerStream)
				End If
			End If
		Next

		For Each a In selection.Arms
			result_highlight.Add(a)
			For Each c In a.TrafficStreams
				result_highlight.Add(c)
				For Each upstream In c.Upstreams.Values
					result_highlight.Add(upstream)
				Next
			Next
		Next

		For Each n As TrafficNodeDisplay In selection.TrafficNodes
			If Not result_showPartial.Contains(n) Then result_highlight.Add(n)
		Next

		For Each n As TrafficNodeDisplay In selection.TrafficNodes
			If Not result_showPartial.Contains(n) Then result_highlight.Add(n)
		Next

		For Each s As ControllerStreamView In selection.ControllerStreams
			If Not result_showPartial.Contains(s) Then
				result_highlight.Add(s)
				result_highlight.Add(s.TimingWheel)
			End If
		Next

		For Each m In selection.OdMatrices
			' The matrix is added only if none of its locations is partial, e.g. with three
			' locations and one tied to a crossing, two locations are highlighted and the matrix
			' is not.
			Dim anyVisible = True
			For Each l In m.locations
				If Not result_showPartial.Contains(l.Value) Then
					result_highlight.Add(l.Value)
				Else
					anyVisible = False
				End If
			Next
			If anyVisible Then
				result_highlight.Add(m)
			End If
		Next

		For Each p As PriorityCrossroad In selection.PriorityCrossroads : result_highlight.Add(p) : Next
		For Each p As PriorityRoundabout In selection.PriorityRoundabouts : result_highlight.Add(p) : Next
		For Each p As PriorityTJunction In selection.PriorityTJunctions : result_highlight.Add(p) : Next

		' The list can hold repeats, such as an upstream link shared by several links.
		Return result_highlight
	End Function

End Class
End Namespace
