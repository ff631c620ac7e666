' Runs validation over a data file. Validate makes a fresh collector, calls the ValidateInternal
' hook (empty here, for subclasses to fill), then runs the demand set checks. It returns the
' issues in the order they were added. FindRelatedNode is used by IssueSet to choose the node an
' issue is keyed on.
Namespace ValidationResults
	''' <summary>
	''' Set of rules determining which parts of the data model should be validated.
	''' </summary>
	Friend Class DataFileValidator

		Public Function Validate(ByVal dataFileIn As Framework.DataFileNS.DataFile, _
		 ByVal unselectAllIn As Boolean, ByVal lastItemIn As Object) As System.Collections.Generic.ICollection(Of Framework.FileValidation.FileValidatorIssue)

			Dim fileValidatorIssues As New ValidationIssueCollector()

			Me.ValidateInternal(fileValidatorIssues, dataFileIn, unselectAllIn, lastItemIn)
			Me.ValidateDemandSets(fileValidatorIssues, dataFileIn)

			Return fileValidatorIssues.Issues
		End Function

		Protected Overridable Sub ValidateInternal(ByVal collector As ValidationIssueCollector, ByVal dataFile As Framework.DataFileNS.DataFile, ByVal unselectAll As Boolean, ByVal lastItem As Object)

		End Sub

		Public Overridable Function FindRelatedNode(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal dataItem As Core.IModelObject) As Core.IModelObject
			' With an empty list of handled kinds, the lookup gives no special handling to any
			' item kind. It may return Nothing, which IssueSet replaces with the issue's own node.
			Dim handledNodes As New System.Collections.Generic.List(Of App.FileLoading.DataItemKind) 'do not handle any nodes

			Return App.FileLoading.DataFileUtilities.UtilItemFinding.FindRequiredItem(dataFile, dataItem, handledNodes, False, False)
		End Function

		''' <summary>
		''' Only composite demand sets are checked. For example, a composite A listing B and C,
		''' where B is not found and C is itself composite, gives two errors on A. A composite
		''' listing nothing gives one error, and no further checks are made for it.
		''' </summary>
		Protected Overridable Sub ValidateDemandSets(ByVal collector As ValidationIssueCollector, ByVal dataFile As Framework.DataFileNS.DataFile)
			For Each demandSet As Framework.FrameworkData.IFrameworkDemandSet In dataFile.Data.DemandSets.DemandSet
				If demandSet.Composite.Value Then
					Dim demandSetNameArray As System.Collections.Generic.List(Of String) = demandSet.DemandSets.ValueCsv
					If demandSetNameArray.Count = 0 Then
						' Every issue here is an Error2 with an empty screen, attached to the
						' composite set rather than the referenced one.
						collector.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Demand Set Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Demand Set: {0} is composite yet does not reference any other demand sets."), demandSet.ID.Value), "", demandSet)
						Continue For
					End If

					For Each demandSetName As String In demandSetNameArray
						Dim component As Framework.FrameworkData.IFrameworkDemandSet = dataFile.DemandSetManager.FindDemandSet(demandSetName, True)
						If component Is Nothing Then
							collector.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Demand Set Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Demand Set: {0} references missing demand set: {1}"), demandSet.ID.Value, demandSetName), "", demandSet)

						ElseIf component.Composite.Value Then
							collector.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Demand Set Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Demand Set: {0} references composite demand set: {1}, only non-composite demand sets can be referenced."), demandSet.ID.Value, demandSetName), "", demandSet)
						End If
					Next
				End If
			Next
		End Sub
	End Class
End Namespace
