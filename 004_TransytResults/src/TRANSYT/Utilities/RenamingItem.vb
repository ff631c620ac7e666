' Wraps one model object that is a candidate for renaming, recording its type, current identifier,
' proposed name and geometry. It also answers which node or controller the object belongs to.
' Geometry comes either from a sequence of bends or from a single position, depending on which
' constructor is used. When selection filtering is requested, an item counts as included only if
' it was in the selected set; otherwise every item counts. Matching and identifier lookup cast
' Item to Arm, PedestrianCrossing or Link according to ItemType, so the two must agree.
Imports App.RouteCreation

Namespace TRANSYT.Utilities
	Public Class RenamingItem

		''' <summary>
		''' Holds the selectedItemsOnly flag passed at construction; IsIncluded uses it to decide
		''' whether selection filters this item.
		''' </summary>
		Private IsInitialised As Boolean = False

		Public Sub New(xItemIn As Core.IModelObject, bendsIn As IEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend), selectedItemsOnlyIn As Boolean, selectedItemsHashsetIn As HashSet(Of Core.IModelObject), itemTypeIn As RenamingItemType, idIn As String)
			Item = xItemIn
			' Item must be assigned before this call because the selection check looks Item up in
			' the hash set.
			ProcessSelectedItems(selectedItemsOnlyIn, selectedItemsHashsetIn)
			Me.IsInitialised = selectedItemsOnlyIn

			' Positions keeps one vector per bend, in enumeration order; with no bends the list
			' stays empty and Position returns Nothing.
			GetWktFromBends(bendsIn)
			Me.ItemType = itemTypeIn
			Me.ExistingName = idIn
		End Sub

		Public Sub New(xItemIn As Core.IModelObject, positionIn As TransytResults.IPosition, selectedItemsOnlyIn As Boolean, selectedItemsHashsetIn As HashSet(Of Core.IModelObject), itemTypeIn As RenamingItemType, idIn As String)
			Item = xItemIn
			ProcessSelectedItems(selectedItemsOnlyIn, selectedItemsHashsetIn)
			Me.IsInitialised = selectedItemsOnlyIn
			GetWktFromPoint(positionIn)
			Me.ItemType = itemTypeIn
			Me.ExistingName = idIn
		End Sub


		Private Sub ProcessSelectedItems(selectedItemsOnlyIn As Boolean, selectedItemsHashsetIn As HashSet(Of Core.IModelObject))
			If selectedItemsOnlyIn Then
				' When filtering is off, IsSelected is left at False, which IsIncluded then
				' ignores.
				If selectedItemsHashsetIn.Contains(Me.Item) Then
					Me.IsSelected = True
				End If
			End If

		End Sub

		Private Sub GetWktFromBends(bends As IEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend))
			Me.Positions = New List(Of Framework.DataModel.Types.MetaVector)
			For Each bend In bends
				Me.Positions.Add(bend.Position)
			Next
		End Sub

		Private Sub GetWktFromPoint(location As TransytResults.IPosition)
			Me.Positions = New List(Of Framework.DataModel.Types.MetaVector)
			Me.Positions.Add(location.Position)
		End Sub

		Property Item As Core.IModelObject
		Property ItemDescription As String
		Property ItemType As RenamingItemType
		Property ExistingName As String
		Property ProposedName As String
		Property IsCirculating As Boolean

		ReadOnly Property IsIncluded As Boolean
			Get
				' With filtering off the result is True whatever the selection; with filtering on
				' it equals IsSelected. For example, selectedItemsOnly True and an item absent
				' from the set gives False.
				If (Me.IsInitialised And Me.IsSelected) Or (Not Me.IsInitialised) Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property

		Property IsSelected As Boolean

		Property Positions As List(Of Framework.DataModel.Types.MetaVector)

		ReadOnly Property Position As Framework.DataModel.Types.MetaVector
			Get
				' A single vector is the point case. A bend path with two or more vectors, or with
				' none, has no single position and yields Nothing.
				If Me.Positions.Count = 1 Then
					Return Me.Positions(0)
				Else
					Return Nothing
				End If
			End Get
		End Property

		Property Angle As Double

		Property AssociatedExit As RenamingItem

		Public Function IsMatchingItem(exitForMatching As RenamingItem) As Boolean
			If exitForMatching.ItemType = RenamingItemType.Node Then
				If Me.ItemType = RenamingItemType.Arm Then
					' A node matches when the item's TrafficNode value equals the node item's
					' ExistingName, compared as strings.
					If DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Arm).TrafficNode.Value <> exitForMatching.ExistingName Then Return False
					Return True
				ElseIf Me.ItemType = RenamingItemType.PedestrianCrossing Then
					If DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.PedestrianCrossing).TrafficNode.Value <> exitForMatching.ExistingName Then Return False
					Return True
				ElseIf Me.ItemType = RenamingItemType.Link Then
					If DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Link).TrafficNode.Value <> exitForMatching.ExistingName Then Return False
					Return True
				End If
			ElseIf exitForMatching.ItemType = RenamingItemType.Controller Then
				If Me.ItemType = RenamingItemType.Arm Then
					Dim baseItem As TRANSYTDataModel.TRANSYTData.Arm = DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Arm)
					' For arms only the first traffic stream's controller stream is compared; a
					' missing controller stream means no match.
					If baseItem.TrafficStreams.TrafficStreams.FirstOrDefault.ControllerStreamObj Is Nothing OrElse baseItem.TrafficStreams.TrafficStreams.FirstOrDefault.ControllerStreamObj.UniqueID.Value <> exitForMatching.ExistingName Then Return False
					Return True
				ElseIf Me.ItemType = RenamingItemType.PedestrianCrossing Then
					Dim baseItem As TRANSYTDataModel.TRANSYTData.PedestrianCrossing = DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
					If baseItem.ControllerStreamObj Is Nothing OrElse baseItem.ControllerStreamObj.UniqueID.Value <> exitForMatching.ExistingName Then Return False
					Return True
				ElseIf Me.ItemType = RenamingItemType.Link Then
					Dim baseItem As TRANSYTDataModel.TRANSYTData.Link = DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Link)
					If baseItem.ControllerStreamObj IsNot Nothing AndAlso baseItem.ControllerStreamObj.UniqueID.Value = exitForMatching.ExistingName Then Return True
				End If
			End If
			' Any other pairing of types, such as a Node or Controller candidate, or an Arm as the
			' exit, falls through to False.
			Return False
		End Function

		''' <summary>
		''' Mirrors the lookup in IsMatchingItem but returns the identifier itself.
		''' IsMatchingItem(x) is True exactly when this returns x.ExistingName for x.ItemType and
		''' the needed controller stream exists.
		''' </summary>
		Public Function GetIdentifierFor(typeToGet As RenamingItemType) As String
			If typeToGet = RenamingItemType.Node Then
				If Me.ItemType = RenamingItemType.Arm Then
					Return DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Arm).TrafficNode.Value
				ElseIf Me.ItemType = RenamingItemType.PedestrianCrossing Then
					Return DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.PedestrianCrossing).TrafficNode.Value
				ElseIf Me.ItemType = RenamingItemType.Link Then
					Return DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Link).TrafficNode.Value
				End If
			ElseIf typeToGet = RenamingItemType.Controller Then
				If Me.ItemType = RenamingItemType.Arm Then
					Dim baseItem As TRANSYTDataModel.TRANSYTData.Arm = DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Arm)
					' An arm with no controller stream on its first traffic stream gives an empty
					' identifier rather than Nothing.
					If baseItem.TrafficStreams.TrafficStreams.FirstOrDefault.ControllerStreamObj Is Nothing Then Return String.Empty
					Return baseItem.TrafficStreams.TrafficStreams.FirstOrDefault.ControllerStreamObj.UniqueID.Value
				ElseIf Me.ItemType = RenamingItemType.PedestrianCrossing Then
					Dim baseItem As TRANSYTDataModel.TRANSYTData.PedestrianCrossing = DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
					If baseItem.ControllerStreamObj Is Nothing Then Return String.Empty
					Return baseItem.ControllerStreamObj.UniqueID.Value
				ElseIf Me.ItemType = RenamingItemType.Link Then
					Dim baseItem As TRANSYTDataModel.TRANSYTData.Link = DirectCast(Me.Item, TRANSYTDataModel.TRANSYTData.Link)
					If baseItem.ControllerStreamObj IsNot Nothing Then Return baseItem.ControllerStreamObj.UniqueID.Value
				End If
			End If
			' Unsupported type pairs return the same empty string as a missing controller stream,
			' so the two cases can't be told apart from the result.
			Return String.Empty
		End Function


	End Class
End Namespace
