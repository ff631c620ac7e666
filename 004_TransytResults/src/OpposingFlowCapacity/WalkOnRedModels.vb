' Holds two fixed-coefficient formulas used by the opposing-flow capacity code. LogisticModel
' turns junction and flow measurements into a probability by way of a logit.
' SaturationFlowCalculator gives a flow that rises linearly with upstream occupancy up to a cap.
' Neither keeps any state between calls.
Imports Cpdm.Units
Imports FrameworkModelUnits.Flow
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Angle
Imports System.Math
Imports TRANSYTDataModel
Imports DelayMetrics
Imports Core
Imports NetworkModel
Imports MeasureModel


Namespace OpposingFlowCapacity
    Friend Class LogisticModel

        ''' <summary>
        ''' Builds a linear score from a constant plus terms for each input. A second group of terms
        ''' is each multiplied by expPart in seconds, then mapped through the logistic function. The
        ''' result lies between 0 and 1, and a score of 0 gives 0.5.
        ''' </summary>
        Public Shared Function ComputeLogitProbability(ByVal expPart As Duration, ByVal linkLength As UnitDistance, ByVal crossSectionalArea As AverageDelayPerVeh, ByVal nlaneS As Integer, ByVal upstreamFlow As VehicleFlowRate, ByVal rampoffType As SignalState, ByVal pedPreTimeHoCGS As Double, ByVal upChange As Duration, ByVal upFlowDirType As LinkKind, ByVal upFlowLanesType As StoplineKind, ByVal DSJFlowDir As Double, ByVal DSJFlowLanes As Double) As Double
            Dim dist As Double = expPart.second
            Dim [const] As Double = -4.366
            Dim LanesMid As Double = -0.179
            Dim DistanceL As Double = -0.2278
            Dim AreaL As Double = 0.10283
            Dim LanesS As Double = 1.109
            Dim LanesL As Double = 0.885
            Dim LinksecL As Double = -0.01056
            Dim rampoffL As Double = 1.561
            Dim PedWaitL As Double = -31.6
            Dim DistofInfL As Double = -0.02964
            Dim FlowUpLinkLength As Double = -0.011114
            Dim FLOWUPDirect As Double = 0.023
            Dim fLOWUPREC As Double = -0.0189
            Dim FLOWUPPEDHR As Double = 0.001534
            Dim FLOWUPLANES As Double = -0.1672
            Dim FLOWUPLANES_MID As Double = -0.1063
            Dim FLOWUPLANES_LT As Double = -0.2868
            Dim FLOWUPLANES_NONE As Double = 0.0275
            Dim AltFlowRIght As Double = -0.1056
            Dim flowDiown_01 As Double = 0.651
            Dim flowDiown_00 As Double = 0.422
            Dim AltFlowlettfirst As Double = 0.41
            Dim pedWidth As Double = 0.00581
            Dim pedNoFlow As Double = 0.00633

            ' Categorical inputs become 0 or 1 indicators. nlaneS of 2 and 3 set separate
            ' indicators, and any other lane count sets neither.
            Dim lanesS1 As Double = 0
            Dim lanesL1 As Double = 0
            If nlaneS = 2 Then lanesS1 = 1
            If nlaneS = 3 Then lanesL1 = 1
            Dim rampoffType1 As Double = 0
            If rampoffType = SignalState.OutOfJunction Then rampoffType1 = 1

            Dim FLOWUPDirect1 As Double = 0
            Dim FLOWUPREC1 As Double = 0
            If upFlowDirType = LinkKind.LookRight Then FLOWUPDirect1 = 1
            If upFlowDirType = LinkKind.LookBoth Then FLOWUPREC1 = 1

            Dim FLOWUPLANES1 As Double = 0
            Dim FLOWUPLANES_NONE1 As Double = 0

            If upFlowLanesType = StoplineKind.PavementToIsland Then FLOWUPLANES1 = 1
            If upFlowLanesType = StoplineKind.IslandToPavement Then FLOWUPLANES_NONE1 = 1

            ' The upstream flow per hour is divided by 4 before use. This score excludes expPart.
            ' The next line holds every term scaled by expPart, so expPart 0 leaves only this
            ' part.
            Dim gsNoFlow As Double = [const] + lanesS1 * LanesS + lanesL1 * LanesL + rampoffType1 * rampoffL + linkLength.metre * DistanceL + crossSectionalArea.second * AreaL + upstreamFlow.hour / 4 * LinksecL + pedPreTimeHoCGS * PedWaitL + upChange.second * DistofInfL
            Dim gsInCreasing As Double = dist * lanesS1 * FLOWUPDirect + dist * lanesL1 * fLOWUPREC + dist * FLOWUPDirect1 * FLOWUPLANES_MID + dist * FLOWUPREC1 * FLOWUPLANES_LT + dist * rampoffType1 * FLOWUPLANES + dist * FLOWUPLANES1 * FLOWUPLANES_NONE + dist * FLOWUPLANES_NONE1 * AltFlowRIght + dist * LanesMid + dist * linkLength.metre * pedNoFlow + dist * crossSectionalArea.second * FlowUpLinkLength + dist * (upstreamFlow.hour / 4) * FLOWUPPEDHR + dist * pedPreTimeHoCGS * AltFlowlettfirst + dist * upChange.second * pedWidth + dist * DSJFlowDir * flowDiown_01 + dist * DSJFlowLanes * flowDiown_00
            Dim gs As Double = gsNoFlow + gsInCreasing
            Return Exp(gs) / (1 + Exp(gs))
        End Function

    End Class
    Friend Class SaturationFlowCalculator


        ''' <summary>
        ''' Returns the smaller of 11552 + 140 × occupancy and pedPreTimeHoCMS × 4920, both per
        ''' hour. For example, occupancy 10 gives 12952, and with pedPreTimeHoCMS 3 the cap is
        ''' 14760, so 12952 is returned. A tie returns the cap.
        ''' </summary>
        Public Shared Function ComputeSaturationFlow(ByVal UpstreamTotalFlow As Occupancy, ByVal pedPreTimeHoCMS As Double) As UnitFlowPCU
            Dim maximumFlow As Double = pedPreTimeHoCMS * (60 * 82)
            If (11552 + 140 * UpstreamTotalFlow.value) < maximumFlow Then
                Return New UnitFlowPCU(11552, Kind.Hours) + New UnitFlowPCU(140 * UpstreamTotalFlow.value, Kind.Hours)
            Else
                Return New UnitFlowPCU(maximumFlow, Kind.Hours)
            End If
        End Function


    End Class
End Namespace
