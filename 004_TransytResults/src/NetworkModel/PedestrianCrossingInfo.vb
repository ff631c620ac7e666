' Holds the read-only settings of one pedestrian crossing, including its direction, style,
' geometry, gap-accepting penalty and walk-on-red conflicts, all fixed at construction. Most
' arguments are stored as given. The three pedestrian group fractions are turned into shares that,
' together with the adult remainder, add up to one.
Imports System.Collections.Generic
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports SignalControl
Namespace NetworkModel
    ''' <summary>
    ''' This class hold feilds from CtmLink that are pedestrian crossing only properties.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PedestrianCrossingInfo

        Public ReadOnly _trafficDirection As SignalState
        Public ReadOnly _lookDirection As LinkKind
        Public ReadOnly _crossingStyle As StoplineKind
        Public ReadOnly _laneCount As Integer
        Public ReadOnly _crossingWidth As UnitDistance
        Public ReadOnly _bunchingFactor As Double
        Public ReadOnly _under18Share As Double
        Public ReadOnly _adultShare As Double
        Public ReadOnly _over60Share As Double
        Public ReadOnly _impairedShare As Double
        Public ReadOnly _hasGapAcceptingPenalty As Boolean
        Public ReadOnly _gapAcceptingLimit As UnitFlowPCU
        Public ReadOnly _gapAcceptingPenalty As Double
        ''' <summary>
        ''' Holds the caller's list instance rather than a copy, so later changes to that list show
        ''' here.
        ''' </summary>
        Public ReadOnly _conflicts As IList(Of WalkOnRedConflict)

        Public Sub New(ByVal PedestrianTrafficDirectionIn As SignalState, ByVal PedestrianLookDirectionIn As LinkKind, ByVal PedestrianCrossingStyleIn As StoplineKind,
        ByVal NumberOfLanesIn As Integer, ByVal CrossingWidthIn As UnitDistance, ByVal VehicleBunchingScalingFactorIn As Double,
        ByVal PedestrianUnder18sIn As Double, ByVal PedestrianOver60In As Double, ByVal PedestrianImpairedIn As Double, ByVal hasGapAcceptingPenaltyIn As Boolean,
        ByVal GapAcceptingLimitIn As UnitFlowPCU, ByVal GapAcceptingPenaltyIn As Double, ByVal conflictsIn As List(Of WalkOnRedConflict))

            Me._trafficDirection = PedestrianTrafficDirectionIn
            Me._lookDirection = PedestrianLookDirectionIn
            Me._crossingStyle = PedestrianCrossingStyleIn

            Me._laneCount = NumberOfLanesIn
            Me._crossingWidth = CrossingWidthIn
            Me._bunchingFactor = VehicleBunchingScalingFactorIn
            ' Example: 0.2 + 0.3 + 0.1 = 0.6 keeps the divisor at 1 and gives adults 0.4. Example:
            ' 0.5 + 0.5 + 0.2 = 1.2 divides each share by 1.2, giving 0.417, 0.417 and 0.167.
            Dim pedTotal_ As Double = PedestrianUnder18sIn + PedestrianOver60In + PedestrianImpairedIn
            Dim denominator_ As Double = 1  ' if under 100% ped fraction to crossing fill in the rest with agile peds
            If pedTotal_ > 1 Then denominator_ = pedTotal_ ' if over 100% reduce ped fractions appropriately
            Me._under18Share = PedestrianUnder18sIn / denominator_
            ' Adults take whatever the other groups leave, which is zero once their total reaches
            ' or exceeds one.
            Me._adultShare = 1 - pedTotal_ / denominator_ ' agile
            Me._over60Share = PedestrianOver60In / denominator_
            Me._impairedShare = PedestrianImpairedIn / denominator_
            Me._hasGapAcceptingPenalty = hasGapAcceptingPenaltyIn
            Me._gapAcceptingLimit = GapAcceptingLimitIn
            Me._gapAcceptingPenalty = GapAcceptingPenaltyIn
            Me._conflicts = conflictsIn

        End Sub

    End Class
End Namespace
