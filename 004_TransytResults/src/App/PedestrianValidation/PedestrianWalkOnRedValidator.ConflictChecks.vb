Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults
Imports Localisation

Namespace App.PedestrianValidation
	Partial Friend Class PedestrianWalkOnRedValidator
		''' <summary>
		''' The walk-on-red model takes its opposing traffic from a traffic stream or a shared link
		''' (the only two controlling types a crossing conflict has); a conflict whose controlling item
		''' is missing is an error.
		''' </summary>
		Private Shared Sub ValidateWalkOnRedConflict(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, conflict As ConflictsConflict)
			Dim crossing As PedestrianCrossing = conflict.Parent.Parent
			Select Case conflict.ControllingType.Value
				Case TransytResults.ControllingTypeSetting.ControllingType.TrafficStream
					If fileTransYT.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingTrafficStream.Value)) Is Nothing Then
						validator.AddIssue(fileTransYT, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Conflicts"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Conflict {1} is missing its controlling Traffic Stream."), crossing.UniqueID.Value, conflict.Index.Value), String.Empty, conflict)
					End If
				Case TransytResults.ControllingTypeSetting.ControllingType.LinkShare
					If fileTransYT.TransytData.Network.FindLink(conflict.ControllingLink.Value) Is Nothing Then
						validator.AddIssue(fileTransYT, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Conflicts"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Conflict {1} is missing its controlling Link."), crossing.UniqueID.Value, conflict.Index.Value), String.Empty, conflict)
					End If
			End Select
		End Sub
	End Class
End Namespace
