' Pairs a visibility restriction from the network model with the approach that imposes it; both
' are fixed at construction.
Namespace Cpdm.Stoplines
	Public Class StoplineVisibility
		Public ReadOnly Property VisibilityRestrictedByStopline As Approach
		Public ReadOnly Property InputData As NetworkModel.VisibilityRestriction
		Public Sub New(ByVal inputDataIn As NetworkModel.VisibilityRestriction, ByVal visibilityRestrictedByStoplineIn As Approach)
			InputData = inputDataIn
			VisibilityRestrictedByStopline = visibilityRestrictedByStoplineIn
		End Sub
	End Class
End Namespace
