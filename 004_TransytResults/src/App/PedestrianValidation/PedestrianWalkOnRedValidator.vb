' Walks every pedestrian crossing in the network and sends each conflict of any crossing that
' allows walking on red to ValidateWalkOnRedConflict, sharing one issue collector and file.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace App.PedestrianValidation
	Partial Friend Class PedestrianWalkOnRedValidator
		''' <summary>
		''' Pedestrian semantics with walk on red.
		''' </summary>
		Public Shared Sub Validate(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt)
			Dim pedestrianCrossings = fileTransYT.TransytData.Network.PedestrianCrossings.PedestrianCrossings
			For Each pedestrianCrossing As PedestrianCrossing In pedestrianCrossings
				' Crossings without walk on red are skipped, so their conflicts raise nothing
				' here.
				If pedestrianCrossing.AllowWalkOnRed.Value Then
					For Each conflictsConflict As ConflictsConflict In pedestrianCrossing.Conflicts.Conflicts
						ValidateWalkOnRedConflict(validator, fileTransYT, conflictsConflict)
					Next
				End If
			Next
		End Sub
	End Class
End Namespace
