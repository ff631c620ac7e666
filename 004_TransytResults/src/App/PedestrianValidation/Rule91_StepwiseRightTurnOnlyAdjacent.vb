' Runs three independent give-way checks over every link in the network and every traffic stream
' of every arm, each adding Error2 issues to the shared collector rather than stopping at the
' first problem. Stepwise right-turn checking flags give-way objects using RR67 that
' GetMutuallyOpposedStreams reports as mutually opposed; the unrestricted check flags RR67 users
' without restricted flow; the visibility check flags restrictions that name a link or traffic
' stream not found in the network. Links and traffic streams are handled by overloads with the
' same logic, links identified by UniqueID and traffic streams by DisplayID. Visibility checking
' throws on an unrecognised restriction type, which ends that validation pass.
Imports TRANSYTDataModel.TRANSYTData

Imports TRANSYT.DataFileNS
Imports System.Collections.Generic

Namespace App.PedestrianValidation

Partial Friend Class StepwiseRightTurnValidator

	''' <summary>
	''' Links are checked first, then each arm's traffic streams; both loops report through the same
	''' collector, so the issue order follows that sequence.
	''' </summary>
	Public Shared Sub ValidateStepwiseRightTurns(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt)

		For Each link As Link In dataFileTransyt.TransytData.Network.Links.Links

			' Non-short-circuit And reads GiveWayData.UseRR67 even for links that are not
			' give-way; only give-way links using RR67 are passed on.
			If link.IsGiveWay.Value = True And link.GiveWayData.UseRR67.Value = True Then
				' A new empty list is passed for every call, so no list is shared between the
				' objects checked.
				If GetMutuallyOpposedStreams(dataFileTransyt, New List(Of Core.IModelObject)(), link) = True Then

					dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Give-Way")), String.Format(Localisation.Translator.Translate("Link {0}: Is using the stepwise opposed right turn model and so is not allowed to be included in Mutual Opposition."), link.UniqueID.Value), "", link)

				End If
			End If

		Next

		For Each arm As Arm In dataFileTransyt.TransytData.Network.Arms.Arms
			For Each trafficStream As TrafficStream In arm.TrafficStreams.TrafficStreams
				If trafficStream.IsGiveWay.Value = True And trafficStream.GiveWayData.UseRR67.Value = True Then
					If GetMutuallyOpposedStreams(dataFileTransyt, New List(Of Core.IModelObject)(), trafficStream) = True Then

						Dim tr = trafficStream.DisplayID

						dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Traffic Stream Give-Way")), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Is using the stepwise opposed right turn model and so is not allowed to be included in Mutual Opposition."), tr.ToString), "", trafficStream)

					End If
				End If
			Next
		Next

	End Sub

End Class


Friend Class UnrestrictedGiveWayValidator

	''' <summary>
	''' The overload of DoRuleRR2 is chosen by the static type of the loop variable, Link or
	''' TrafficStream.
	''' </summary>
	Public Shared Sub ValidateUnrestrictedGiveWay(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt)

		For Each link As Link In dataFileTransyt.TransytData.Network.Links.Links

			DoRuleRR2(dataIssues, dataFileTransyt, link)

		Next

		For Each arm As Arm In dataFileTransyt.TransytData.Network.Arms.Arms
			For Each trafficStream As TrafficStream In arm.TrafficStreams.TrafficStreams

				DoRuleRR2(dataIssues, dataFileTransyt, trafficStream)

			Next

		Next

	End Sub


	''' <summary>
	''' An issue is raised only when all three hold: give-way, HasRestrictedFlow False and UseRR67
	''' True; e.g. a give-way link with restricted flow passes whatever UseRR67 holds.
	''' </summary>
	Private Shared Sub DoRuleRR2(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt, ByVal link As Link)

		If link.IsGiveWay.Value = True Then
			If link.HasRestrictedFlow.Value = False Then
				If link.GiveWayData.UseRR67.Value = True Then

					dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data")), String.Format(Localisation.Translator.Translate("Link {0} is using the stepwise opposed offside-turn model, but is unrestricted"), link.UniqueID.Value), "", link)

				End If

			End If

		End If

	End Sub

	'for Traffic Streams Code
	Private Shared Sub DoRuleRR2(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt, ByVal trafficStream As TrafficStream)

		' Same three nested conditions as the Link overload; only the message and the DisplayID
		' identifier differ.
		If trafficStream.IsGiveWay.Value = True Then
			If trafficStream.HasRestrictedFlow.Value = False Then
				If trafficStream.GiveWayData.UseRR67.Value = True Then

					dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data")), String.Format(Localisation.Translator.Translate("Traffic Stream {0} is using the stepwise opposed offside-turn model, but is unrestricted"), trafficStream.DisplayID.ToString), "", trafficStream)

				End If

			End If

		End If

	End Sub

End Class


Friend Class VisibilityRestrictionValidator

	Public Shared Sub ValidateVisibilityRestrictions(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt)

		For Each link As Link In dataFileTransyt.TransytData.Network.Links.Links

			DoRule(dataIssues, dataFileTransyt, link)

		Next

		For Each arm As Arm In dataFileTransyt.TransytData.Network.Arms.Arms
			For Each trafficStream As TrafficStream In arm.TrafficStreams.TrafficStreams

				DoRule(dataIssues, dataFileTransyt, trafficStream)

			Next

		Next

	End Sub


	Private Shared Sub DoRule(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt, ByVal link As Link)

		' Objects that are not give-way or have no visibility restriction are skipped without
		' reading the restriction fields.
		If link.IsGiveWay.Value = True Then ' If the link is giveway
			If link.GiveWayData.VisibilityRestricted.Value = True Then
				' Only the reference named by VisibilityRestrictedBy is validated; the other of
				' the two reference fields is ignored.
				Select Case link.GiveWayData.VisibilityRestrictedBy.Value

					Case TransytResults.VisibilityRestrictedByType.VisibilityRestriction.TrafficStream
						Dim visRestTrafficStream As String = link.GiveWayData.VisibilityRestrictedByTrafficStream.Value

						' The stored string is parsed into an ArmTrafficStreamId so
						' FindTrafficStream can look it up; the raw string is kept for the
						' message.
						Dim tStr As New App.TransytHelpers.ArmTrafficStreamId(visRestTrafficStream)

						If dataFileTransyt.TransytData.Network.FindTrafficStream(tStr) Is Nothing Then

							dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data")), String.Format(Localisation.Translator.Translate("Link {0}: Visibility Restricting Traffic Stream {1} is missing."), link.UniqueID.Value, visRestTrafficStream), "", link)

						End If

					Case TransytResults.VisibilityRestrictedByType.VisibilityRestriction.Link
						Dim visRestLink As String = link.GiveWayData.VisibilityRestrictedByLink.Value

						' Link IDs are looked up directly by string; a Nothing result means the
						' named link is absent from the network.
						If dataFileTransyt.TransytData.Network.FindLink(visRestLink) Is Nothing Then

							dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data")), String.Format(Localisation.Translator.Translate("Link {0}: Visibility Restricting Link {1} is missing."), link.UniqueID.Value, visRestLink), "", link)

						End If

					' Any other restriction type throws instead of adding an issue, so issues for
					' later links and traffic streams are not collected in this pass.
					Case Else
						Throw New NotImplementedException("Unknown Restriction Type!")
				End Select

			End If
		End If

	End Sub


	''' <summary>
	''' Mirrors the Link overload for a traffic stream's own give-way data; the messages name it by
	''' DisplayID.
	''' </summary>
	Private Shared Sub DoRule(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt, ByVal trafficStream As TrafficStream)

		If trafficStream.IsGiveWay.Value = True Then
			If trafficStream.GiveWayData.VisibilityRestricted.Value = True Then
				Select Case trafficStream.GiveWayData.VisibilityRestrictedBy.Value

					Case TransytResults.VisibilityRestrictedByType.VisibilityRestriction.TrafficStream
						Dim visRestTrafficStream As String = trafficStream.GiveWayData.VisibilityRestrictedByTrafficStream.Value

						Dim fStr As New App.TransytHelpers.ArmTrafficStreamId(visRestTrafficStream)

						If dataFileTransyt.TransytData.Network.FindTrafficStream(fStr) Is Nothing Then

							dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data")), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Visibility Restricting Traffic Stream {1} is missing."), trafficStream.DisplayID.ToString(), visRestTrafficStream), "", trafficStream)

						End If

					Case TransytResults.VisibilityRestrictedByType.VisibilityRestriction.Link
						Dim visRestLink As String = trafficStream.GiveWayData.VisibilityRestrictedByLink.Value

						If dataFileTransyt.TransytData.Network.FindLink(visRestLink) Is Nothing Then

							dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data")), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Visibility Restricting Link {1} is missing."), trafficStream.DisplayID.ToString(), visRestLink), "", trafficStream)

						End If

					' Throws as the Link overload does, halting the traffic-stream loop.
					Case Else
						Throw New NotImplementedException("Unknown Restriction Type!")
				End Select

			End If
		End If

	End Sub


End Class

End Namespace
