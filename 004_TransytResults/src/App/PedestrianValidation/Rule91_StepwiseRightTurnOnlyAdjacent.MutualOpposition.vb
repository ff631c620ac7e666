Imports TRANSYTDataModel.TRANSYTData

Imports TRANSYT.DataFileNS
Imports System.Collections.Generic

Namespace App.PedestrianValidation

Partial Friend Class StepwiseRightTurnValidator

	''' <summary>
	''' True when the link is opposed, directly or through a chain of give-way items, by an item
	''' that the link itself opposes. The chain walked so far is held in visitedItems.
	''' </summary>
	Private Shared Function GetMutuallyOpposedStreams(ByVal dataFileTransyt As DataFileTransyt, ByVal visitedItems As List(Of Core.IModelObject), ByVal link As Link) As Boolean
		If Not link.IsGiveWay.Value Then Return False
		Return IsOpposedByChain(dataFileTransyt, visitedItems, link, link.GiveWayData.Conflicts.Cast(Of TransytResults.IConflict)())
	End Function

	''' <summary>
	''' As for links; a stream's conflicts are those of its movements or of all its traffic,
	''' whichever its opposed traffic setting names.
	''' </summary>
	Private Shared Function GetMutuallyOpposedStreams(ByVal dataFileTransyt As DataFileTransyt, ByVal visitedItems As List(Of Core.IModelObject), ByVal trafficStream As TrafficStream) As Boolean
		If Not trafficStream.IsGiveWay.Value Then Return False
		Dim conflicts As IEnumerable(Of TransytResults.IConflict)
		If trafficStream.GiveWayData.OpposedTraffic.Value = MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement Then
			conflicts = (From movement In trafficStream.GiveWayData.Movements From conflict In movement.Conflicts Select CType(conflict, TransytResults.IConflict)).ToList()
		Else
			conflicts = trafficStream.GiveWayData.AllMovements.Conflicts.Cast(Of TransytResults.IConflict)().ToList()
		End If
		Return IsOpposedByChain(dataFileTransyt, visitedItems, trafficStream, conflicts)
	End Function

	''' <summary>
	''' Follows each controlling item in turn. Reaching the first item of the chain again means
	''' mutual opposition; items already on the chain are not walked twice.
	''' </summary>
	Private Shared Function IsOpposedByChain(ByVal dataFileTransyt As DataFileTransyt, ByVal visitedItems As List(Of Core.IModelObject), ByVal item As Core.IModelObject, ByVal conflicts As IEnumerable(Of TransytResults.IConflict)) As Boolean
		visitedItems.Add(item)
		For Each conflict In conflicts
			Dim controllingItem As Core.IModelObject = Nothing
			Select Case conflict.ControllingType.Value
				Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
					controllingItem = dataFileTransyt.TransytData.Network.FindLink(conflict.ControllingLink.Value)
				Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
					controllingItem = dataFileTransyt.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingTrafficStream.Value))
				Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
					controllingItem = dataFileTransyt.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingFromTrafficStream.Value))
			End Select

			If controllingItem Is Nothing Then Continue For
			If controllingItem Is visitedItems(0) Then Return True
			If visitedItems.Contains(controllingItem) Then Continue For

			If TypeOf controllingItem Is Link Then
				If GetMutuallyOpposedStreams(dataFileTransyt, visitedItems, DirectCast(controllingItem, Link)) Then Return True
			Else
				If GetMutuallyOpposedStreams(dataFileTransyt, visitedItems, DirectCast(controllingItem, TrafficStream)) Then Return True
			End If
		Next
		Return False
	End Function

End Class

End Namespace
