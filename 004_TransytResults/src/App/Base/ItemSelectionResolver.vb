' Picks the model item a results view should show after the data file's selection changes, while
' honouring a padlock control that can pin the view. Callers pass the current element, the padlock
' and the item kinds they accept. The element is refreshed and dropped if it is no longer alive,
' and the padlock is forced open when there is no element. The lock state then decides whether the
' element is kept, swapped for the equivalent of the new selection, or found again from the
' selection. The padlock's state is changed as a side effect, so callers should read it back after
' the call.
Imports Framework.DataFileNS
Imports Framework.DataFileNS.Data
Imports Framework.DataFileNS.Data.Essential.SignalisedJunction
Imports ActiveDataNavigation
Imports App.FileLoading
Imports Core
Imports PadlockControls

Namespace App.Base

Friend Class ItemSelectionResolver
	''' <summary>
	''' Delegates to ResolveSelectionCore, so both entry points share its rules, including returning
	''' Nothing for a Nothing data file.
	''' </summary>
	Public Function ResolveSelection(ByVal dataFile As DataFile, ByVal activeElement As ActiveElement, ByVal lockControl As PadlockControlBase, ByVal itemKinds As List(Of DataItemKind)) As ActiveElement
		Return ResolveSelectionCore(dataFile, activeElement, lockControl, itemKinds)
	End Function

	''' <summary>
	''' Handles both padlock kinds in one flow. A closed PadlockControl or the OnInstance state
	''' keeps the current element. OnType maps the new selection onto the equivalent of the current
	''' element. Any other state finds the item again with FindItem and opens the lock. Whenever no
	''' item results, the element becomes Nothing and the lock is opened.
	''' </summary>
	Public Function ResolveSelectionWithLock(ByVal dataFile As DataFile, ByVal activeElement As ActiveElement, ByVal lockControl As PadlockControlBase, ByVal itemKinds As List(Of DataItemKind)) As ActiveElement
		Dim padlockControl As PadlockControl = Nothing
		Dim padlockMultiStateControl As PadlockMultiStateControl = Nothing
		If TypeOf lockControl Is PadlockControl Then
			padlockControl = CType(lockControl, PadlockControl)
		ElseIf TypeOf lockControl Is PadlockMultiStateControl Then
			padlockMultiStateControl = CType(lockControl, PadlockMultiStateControl)
		End If
		' Refreshing first lets a deleted item be detected; a dead element is then treated the
		' same as having none.
		If (Not activeElement Is Nothing) Then
			activeElement.Refresh()
			If Not activeElement.Alive Then
				activeElement = Nothing
			End If
		End If
		' With nothing shown there is nothing to hold, so neither control may stay locked.
		If activeElement Is Nothing Then
			If (Not padlockMultiStateControl Is Nothing) Then
				padlockMultiStateControl.State = PadlockMultiStateControl.LockState.Unlocked
			End If
			If (Not padlockControl Is Nothing) Then
				padlockControl.Locked = False
			End If
		End If
		Dim locked As Boolean = padlockControl IsNot Nothing AndAlso padlockControl.Locked
		Dim followMode As Boolean = padlockMultiStateControl IsNot Nothing AndAlso padlockMultiStateControl.State = PadlockMultiStateControl.LockState.OnInstance
		' Acts only when something is selected; with an empty selection the current element is
		' returned unchanged, even when unlocked.
		If Not locked And Not followMode AndAlso dataFile.SelectedItems.FirstElement IsNot Nothing Then
			Dim modelObject As IModelObject = Nothing
			' OnType is reached here only with a live element, because a missing element has
			' already reset the state to Unlocked.
			If (Not padlockMultiStateControl Is Nothing) AndAlso padlockMultiStateControl.State = PadlockMultiStateControl.LockState.OnType Then
				modelObject = dataFile.SelectedItems.FirstElement.DataNode
				If (Not padlockMultiStateControl Is Nothing) AndAlso padlockMultiStateControl.State = PadlockMultiStateControl.LockState.OnType Then
					If Not activeElement Is Nothing Then
						modelObject = DataFileUtilities.UtilItemFinding.FindEquivalentItem(activeElement.DataNode, modelObject)
					End If
					' If FindEquivalentItem gives no element, the lock drops to Unlocked and the item is
					' chosen as in the unlocked case.
					If modelObject Is Nothing Then
						If Not padlockControl Is Nothing Then
							padlockControl.Locked = False
						End If
						If padlockMultiStateControl IsNot Nothing Then
							padlockMultiStateControl.State = PadlockMultiStateControl.LockState.Unlocked
						End If
						modelObject = DataFileUtilities.UtilItemFinding.FindItem(dataFile, activeElement, itemKinds, False)
					End If
				Else
					If (Not padlockControl Is Nothing) Then
						padlockControl.Locked = False
					End If
					If (Not padlockMultiStateControl Is Nothing) Then
						padlockMultiStateControl.State = PadlockMultiStateControl.LockState.Unlocked
					End If
				End If
			Else
				' In the unlocked case the item comes from FindItem, and both controls are reset
				' to unlocked.
				modelObject = DataFileUtilities.UtilItemFinding.FindItem(dataFile, activeElement, itemKinds, False)
				If (Not padlockControl Is Nothing) Then
					padlockControl.Locked = False
				End If
				If (Not padlockMultiStateControl Is Nothing) Then
					padlockMultiStateControl.State = PadlockMultiStateControl.LockState.Unlocked
				End If
			End If
			' A failed lookup clears the view and opens the lock rather than leaving a pin with
			' nothing pinned.
			If modelObject IsNot Nothing Then
				activeElement = New ActiveElement(dataFile, modelObject, True)
			Else
				activeElement = Nothing
				If Not padlockControl Is Nothing Then
					padlockControl.Locked = False
				End If
				If (Not padlockMultiStateControl Is Nothing) Then
					padlockMultiStateControl.State = PadlockMultiStateControl.LockState.Unlocked
				End If
			End If
		End If
		Return activeElement
	End Function

	Public Function ResolveSelectionCore(ByVal dataFile As DataFile, ByVal activeElement As ActiveElement, ByVal lockControl As PadlockControlBase, ByVal itemKinds As List(Of DataItemKind)) As ActiveElement
		If dataFile Is Nothing Then
			Return Nothing
		End If
		' A dead element is discarded before the lock is examined, so the lock resets below behave
		' as if nothing were shown.
		If (Not activeElement Is Nothing) Then
			activeElement.Refresh()
			If Not activeElement.Alive Then
				activeElement = Nothing
			End If
		End If
		' For a simple padlock, a closed lock keeps the current element untouched; an open one
		' follows the selection through FindItem.
		If TypeOf lockControl Is PadlockControl Then
			Dim padlockControl As PadlockControl = CType(lockControl, PadlockControl)
			If activeElement Is Nothing Then
				padlockControl.Locked = False
			End If
			If Not padlockControl.Locked AndAlso dataFile.SelectedItems.FirstElement IsNot Nothing Then
				Dim modelObject As IModelObject = DataFileUtilities.UtilItemFinding.FindItem(dataFile, activeElement, itemKinds, False)
				activeElement = CreateActiveElement(dataFile, modelObject)
			End If
		Else
			If TypeOf lockControl Is PadlockMultiStateControl Then
				Dim padlockMultiStateControl As PadlockMultiStateControl = CType(lockControl, PadlockMultiStateControl)
				If activeElement Is Nothing Then
					padlockMultiStateControl.State = PadlockMultiStateControl.LockState.Unlocked
				End If
				' With an empty selection the element and lock state are left as they are.
				If dataFile.SelectedItems.FirstElement IsNot Nothing Then
					Dim state As PadlockMultiStateControl.LockState = padlockMultiStateControl.State
					Select Case state
						Case PadlockMultiStateControl.LockState.Unlocked
							Dim modelObject As IModelObject = DataFileUtilities.UtilItemFinding.FindItem(dataFile, activeElement, itemKinds, False)
							activeElement = CreateActiveElement(dataFile, modelObject)
							Exit Select
						Case PadlockMultiStateControl.LockState.OnType
							' activeElement cannot be Nothing here, because a missing element
							' forced the state to Unlocked at the top of this branch.
							Dim modelObject As IModelObject = DataFileUtilities.UtilItemFinding.FindEquivalentItem(activeElement.DataNode, dataFile.SelectedItems.FirstElement.DataNode)
							' When no equivalent exists the pin is dropped: the state visibly
							' returns to Unlocked and the item is chosen as in the unlocked case.
							If modelObject Is Nothing Then
								padlockMultiStateControl.State = PadlockMultiStateControl.LockState.Unlocked
								modelObject = DataFileUtilities.UtilItemFinding.FindItem(dataFile, activeElement, itemKinds, False)
							End If
							activeElement = CreateActiveElement(dataFile, modelObject)
							Exit Select
						' OnInstance keeps the pinned element whatever the selection is.
						Case PadlockMultiStateControl.LockState.OnInstance
							Exit Select
					End Select
				End If
			Else
				' With no padlock, or a control of another type, the element follows the selection
				' whenever one exists.
				If dataFile.SelectedItems.FirstElement IsNot Nothing Then
					Dim modelObject As IModelObject = DataFileUtilities.UtilItemFinding.FindItem(dataFile, activeElement, itemKinds, False)
					If modelObject IsNot Nothing Then
						activeElement = New ActiveElement(dataFile, modelObject, True)
					Else
						activeElement = Nothing
					End If
				End If
			End If
		End If
		Return activeElement
	End Function

	''' <summary>
	''' Yields Nothing for no item, so callers clear the view instead of wrapping an empty element.
	''' </summary>
	Private Function CreateActiveElement(ByVal dataFile As DataFile, ByVal modelObject As IModelObject) As ActiveElement
		If modelObject Is Nothing Then
			Return Nothing
		End If
		Return New ActiveElement(dataFile, modelObject, True)
	End Function
End Class
End Namespace
