Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults
Imports Localisation

Namespace App.PedestrianValidation
	Partial Friend Class PedestrianWalkOnRedValidator
		''' <summary>
		''' The walk-on-red model takes its opposing traffic from a traffic stream or a shared link,
		''' so a conflict controlled any other way is an error, as is one whose controlling item is
		''' missing.
		''' </summary>
		Private Shared Sub ValidateWalkOnRedConflict(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, conflict As ConflictsConflict)
			Dim crossing As PedestrianCrossing = conflict.Parent.Parent
			Select Case conflict.ControllingType.Value
				Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
					If fileTransYT.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingTrafficStream.Value)) Is Nothing Then
						validator.AddIssue(fileTransYT, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Conflicts"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Conflict {1} controlling Traffic Stream {2} is missing."), crossing.UniqueID.Value, conflict.Description.Value, conflict.ControllingTrafficStream.Value), String.Empty, conflict)
					End If
				Case TransytResults.ControllingTypeNode.ControllingKind.LinkShare
					If fileTransYT.TransytData.Network.FindLink(conflict.ControllingLink.Value) Is Nothing Then
						validator.AddIssue(fileTransYT, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Conflicts"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Conflict {1} controlling Link {2} is missing."), crossing.UniqueID.Value, conflict.Description.Value, conflict.ControllingLink.Value), String.Empty, conflict)
					End If
				Case Else
					validator.AddIssue(fileTransYT, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Conflicts"), String.Format(Translator.Translate("Pedestrian Crossing {0} allows walk on red, so Conflict {1} must be controlled by a Traffic Stream or a Link Share."), crossing.UniqueID.Value, conflict.Description.Value), String.Empty, conflict)
			End Select
		End Sub
	End Class
End Namespace
