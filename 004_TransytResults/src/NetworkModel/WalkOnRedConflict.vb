' Describes one vehicle conflict of a walk-on-red pedestrian movement: the vehicle clearance time,
' a description, the conflicting stopline with its saturation flow, and its traffic direction.
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units


Namespace NetworkModel
    Public Class WalkOnRedConflict
        Public ReadOnly _clearanceTime As New Duration
        Public ReadOnly _conflictDescription As String = ""
        Public ReadOnly _stopline As CtmLink
        Public ReadOnly _conflictFlow As New UnitFlowPCU
        Public ReadOnly _trafficDirection As SignalState

        ''' <summary>
        ''' Sets all five fields once from the arguments; the stopline is held by reference, not
        ''' copied.
        ''' </summary>
        Public Sub New(ByVal WalkOnRedVehicleClearanceTimeIn As Duration, ByVal WalkOnRedConflictDescriptionIn As String, ByVal WalkOnRedStoplineIn As CtmLink, ByVal ConflictingVehicleSaturationFlowIn As UnitFlowPCU, ByVal ConflictingTrafficDirectionIn As SignalState)
            Me._clearanceTime = WalkOnRedVehicleClearanceTimeIn
            Me._conflictDescription = WalkOnRedConflictDescriptionIn
            Me._stopline = WalkOnRedStoplineIn
            Me._conflictFlow = ConflictingVehicleSaturationFlowIn
            Me._trafficDirection = ConflictingTrafficDirectionIn
        End Sub

    End Class
End Namespace
