Imports Cpdm.Units
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow

Namespace Capacity.Junctions
''' <summary>
''' Holds a base capacity and opposing-flow slopes for each of ten movements. The indexer throws
''' KeyNotFoundException for any movement not keyed in the constructor.
''' </summary>
Friend Class MovementCoefficients
    Private _coefficients As Dictionary(Of TextAlignment, MovementCoefficient)
    Default Public ReadOnly Property Opposition(movement As TextAlignment) As MovementCoefficient
        Get
            Return _coefficients(movement)
        End Get
    End Property
    Public Sub New(BW As UnitDistance, BWCR As UnitDistance, WCB As UnitDistance, VCB As UnitDistance, VBC As UnitDistance, VBA As UnitDistance, WBCAdjusted As UnitDistance, WBAAdjusted As UnitDistance, DW As UnitDistance, DWCR As UnitDistance, WAD As UnitDistance, VAD As UnitDistance, VDA As UnitDistance, VDC As UnitDistance, WDAAdjusted As UnitDistance, WDCAdjusted As UnitDistance, darkness As Boolean)
        Dim baVisibility As Double = VBA.metre
        Dim bcVisibility As Double = VBC.metre
        Dim dcVisibility As Double = VDC.metre
        Dim daVisibility As Double = VDA.metre
        ' Each factor is (1 + 0.094·(width − 3.65)) · (1 + 0.0009·(visibility − 120)), which
        ' equals 1.0 at 3.65 m and 120 m. For example, a width of 4.65 m with 120 m visibility
        ' gives 1.094.
        Dim adFactor As Double = (1.0 + 0.094 * (WAD.metre - 3.65)) * (1.0 + 0.0009 * (VAD.metre - 120.0))  'AD 
        ' BA and DC carry a third term, centred on 150 m rather than 120 m, which uses the
        ' visibility of the companion movement.
        Dim baFactor As Double = (1.0 + 0.094 * (WBAAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (baVisibility - 120.0)) * (1.0 + 0.0006 * (bcVisibility - 150.0))  'BA 
        Dim cbFactor As Double = (1.0 + 0.094 * (WCB.metre - 3.65)) * (1.0 + 0.0009 * (VCB.metre - 120.0))  'CB
        Dim dcFactor As Double = (1.0 + 0.094 * (WDCAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (dcVisibility - 120.0)) * (1.0 + 0.0006 * (daVisibility - 150.0))  'DC
        Dim bcFactor As Double = (1.0 + 0.094 * (WBCAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (baVisibility - 120.0)) 'BC
        Dim daFactor As Double = (1.0 + 0.094 * (WDAAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (dcVisibility - 120.0))  'DA
        ' Every slope below is scaled by this factor. For example, BW of 10 m gives 1 − 0.345 =
        ' 0.655. Above about 28.99 m the factor goes negative and the slopes change sign.
        Dim widthFactor As Double = 1.0 - 0.0345 * BW.metre
        ' Adds 14 per metre to the 627 base intercept. For example, BWCR of 2 m gives 627 + 28 =
        ' 655 before the movement factor.
        Dim bReserveTerm As Double = 14.0 * BWCR.metre
        Dim dReserveTerm As Double = 14.0 * DWCR.metre
        ' The adjusted factors apply the 150 m visibility term once more on top of the base
        ' factor. The Alt factors are plain copies of the base factor.
        Dim bcAdjustedFactor As Double = bcFactor * (1.0 + 0.0006 * (bcVisibility - 150.0))
        Dim baAltFactor As Double = baFactor
        Dim daAdjustedFactor As Double = daFactor * (1.0 + 0.0006 * (daVisibility - 150.0))
        Dim dcAltFactor As Double = dcFactor
        ' Slopes are stored negated here. Callers therefore add slope × opposing flow to the
        ' intercept, and capacity falls as opposing flow rises.
        Dim bcIntercept As Double = bcFactor * 745.0
        Dim bcSlope1 As Double = -bcFactor * widthFactor * 0.364
        Dim bcSlope2 As Double = -bcFactor * widthFactor * 0.144
        Dim baIntercept As Double = baFactor * (627.0 + bReserveTerm)
        Dim baSlope1 As Double = -baFactor * widthFactor * 0.364
        Dim baSlope2 As Double = -baFactor * widthFactor * 0.144
        Dim baSlope3 As Double = -baFactor * widthFactor * 0.364
        Dim baSlope4 As Double = -baFactor * widthFactor * 0.229
        Dim baSlope5 As Double = -baFactor * widthFactor * 0.52
        Dim baSlope6 As Double = -baFactor * widthFactor * 0.364
        Dim baSlope7 As Double = -baFactor * widthFactor * 0.364
        Dim baSlope8 As Double = -baFactor * widthFactor * 0.182
        Dim cbIntercept As Double = cbFactor * 745.0
        Dim cbSlope1 As Double = -cbFactor * widthFactor * 0.364
        Dim cbSlope2 As Double = -cbFactor * widthFactor * 0.364
        Dim cbSlope3 As Double = -cbFactor * widthFactor * 0.52
        Dim bcAdjIntercept As Double = bcAdjustedFactor * (627.0 + bReserveTerm)
        Dim bcAdjSlope1 As Double = -0.364 * widthFactor * bcAdjustedFactor
        Dim bcAdjSlope2 As Double = -0.364 * widthFactor * bcAdjustedFactor
        Dim bcAdjSlope3 As Double = -0.144 * widthFactor * bcAdjustedFactor
        Dim bcAdjSlope4 As Double = -0.52 * widthFactor * bcAdjustedFactor
        Dim bcAdjSlope5 As Double = -0.229 * widthFactor * bcAdjustedFactor
        Dim bcAdjSlope6 As Double = -0.229 * widthFactor * bcAdjustedFactor
        Dim baAltIntercept As Double = baAltFactor * (627.0 + bReserveTerm)
        Dim baAltSlope1 As Double = -0.364 * widthFactor * baAltFactor
        Dim baAltSlope2 As Double = -0.364 * widthFactor * baAltFactor
        Dim baAltSlope3 As Double = -0.144 * widthFactor * baAltFactor
        Dim baAltSlope4 As Double = -0.52 * widthFactor * baAltFactor
        Dim baAltSlope5 As Double = -0.229 * widthFactor * baAltFactor
        Dim baAltSlope6 As Double = -0.229 * widthFactor * baAltFactor
        Dim daIntercept As Double = daFactor * 745.0
        Dim daSlope1 As Double = -daFactor * widthFactor * 0.364
        Dim daSlope2 As Double = -daFactor * widthFactor * 0.144
        Dim dcIntercept As Double = dcFactor * (627.0 + dReserveTerm)
        Dim dcSlope1 As Double = -dcFactor * widthFactor * 0.364
        Dim dcSlope2 As Double = -dcFactor * widthFactor * 0.144
        Dim dcSlope3 As Double = -dcFactor * widthFactor * 0.364
        Dim dcSlope4 As Double = -dcFactor * widthFactor * 0.229
        Dim dcSlope5 As Double = -dcFactor * widthFactor * 0.52
        Dim dcSlope6 As Double = -dcFactor * widthFactor * 0.364
        Dim dcSlope7 As Double = -dcFactor * widthFactor * 0.364
        Dim dcSlope8 As Double = -dcFactor * widthFactor * 0.182
        Dim adIntercept As Double = adFactor * 745.0
        Dim adSlope1 As Double = -adFactor * widthFactor * 0.364
        Dim adSlope2 As Double = -adFactor * widthFactor * 0.364
        Dim adSlope3 As Double = -adFactor * widthFactor * 0.52
        Dim daAdjIntercept As Double = daAdjustedFactor * (627.0 + dReserveTerm)
        Dim daAdjSlope1 As Double = -0.364 * widthFactor * daAdjustedFactor
        Dim daAdjSlope2 As Double = -0.364 * widthFactor * daAdjustedFactor
        Dim daAdjSlope3 As Double = -0.144 * widthFactor * daAdjustedFactor
        Dim daAdjSlope4 As Double = -0.52 * widthFactor * daAdjustedFactor
        Dim daAdjSlope5 As Double = -0.229 * widthFactor * daAdjustedFactor
        Dim daAdjSlope6 As Double = -0.229 * widthFactor * daAdjustedFactor
        Dim dcAltIntercept As Double = dcAltFactor * (627.0 + dReserveTerm)
        Dim dcAltSlope1 As Double = -0.364 * widthFactor * dcAltFactor
        Dim dcAltSlope2 As Double = -0.364 * widthFactor * dcAltFactor
        Dim dcAltSlope3 As Double = -0.144 * widthFactor * dcAltFactor
        Dim dcAltSlope4 As Double = -0.52 * widthFactor * dcAltFactor
        Dim dcAltSlope5 As Double = -0.229 * widthFactor * dcAltFactor
        Dim dcAltSlope6 As Double = -0.229 * widthFactor * dcAltFactor
        ' Darkness cuts all ten intercepts by 5% and leaves every slope unchanged.
        If darkness Then
            bcIntercept *= 0.95
            baIntercept *= 0.95
            baAltIntercept *= 0.95
            bcAdjIntercept *= 0.95
            dcAltIntercept *= 0.95
            cbIntercept *= 0.95
            daAdjIntercept *= 0.95
            dcIntercept *= 0.95
            adIntercept *= 0.95
            daIntercept *= 0.95
        End If
        ' The slope maps are filled through the indexer, so a repeated key silently overwrites the
        ' earlier value instead of throwing.
        _coefficients = New Dictionary(Of TextAlignment, MovementCoefficient)
        Dim bcSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        bcSlopes(TextAlignment.const_1) = bcSlope1
        bcSlopes(TextAlignment.const_0) = bcSlope2
        ' Intercepts are built as PCU per hour.
        _coefficients(TextAlignment.const_15) = New MovementCoefficient(New UnitFlowPCU(bcIntercept, Kind.Hours), bcSlopes)
        Dim daSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        daSlopes(TextAlignment.const_6) = daSlope1
        daSlopes(TextAlignment.const_8) = daSlope2
        _coefficients(TextAlignment.const_16) = New MovementCoefficient(New UnitFlowPCU(daIntercept, Kind.Hours), daSlopes)
        Dim baSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        baSlopes(TextAlignment.const_1) = baSlope1
        baSlopes(TextAlignment.const_2) = baSlope3
        baSlopes(TextAlignment.const_9) = baSlope6
        baSlopes(TextAlignment.const_10) = baSlope7
        baSlopes(TextAlignment.const_0) = baSlope2
        baSlopes(TextAlignment.const_6) = baSlope4
        baSlopes(TextAlignment.const_7) = baSlope5
        baSlopes(TextAlignment.const_11) = baSlope8
        _coefficients(TextAlignment.const_14) = New MovementCoefficient(New UnitFlowPCU(baIntercept, Kind.Hours), baSlopes)
        Dim dcSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        dcSlopes(TextAlignment.const_6) = dcSlope1
        dcSlopes(TextAlignment.const_7) = dcSlope3
        dcSlopes(TextAlignment.const_4) = dcSlope6
        dcSlopes(TextAlignment.const_5) = dcSlope7
        dcSlopes(TextAlignment.const_8) = dcSlope2
        dcSlopes(TextAlignment.const_1) = dcSlope4
        dcSlopes(TextAlignment.const_2) = dcSlope5
        dcSlopes(TextAlignment.const_3) = dcSlope8
        _coefficients(TextAlignment.const_17) = New MovementCoefficient(New UnitFlowPCU(dcIntercept, Kind.Hours), dcSlopes)
        Dim cbSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        cbSlopes(TextAlignment.const_0) = cbSlope1
        cbSlopes(TextAlignment.const_1) = cbSlope2
        cbSlopes(TextAlignment.const_2) = cbSlope3
        _coefficients(TextAlignment.const_12) = New MovementCoefficient(New UnitFlowPCU(cbIntercept, Kind.Hours), cbSlopes)
        Dim adSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        adSlopes(TextAlignment.const_8) = adSlope1
        adSlopes(TextAlignment.const_6) = adSlope2
        adSlopes(TextAlignment.const_7) = adSlope3
        _coefficients(TextAlignment.const_13) = New MovementCoefficient(New UnitFlowPCU(adIntercept, Kind.Hours), adSlopes)
        Dim bcAdjSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        bcAdjSlopes(TextAlignment.const_1) = bcAdjSlope1
        bcAdjSlopes(TextAlignment.const_2) = bcAdjSlope2
        bcAdjSlopes(TextAlignment.const_0) = bcAdjSlope3
        bcAdjSlopes(TextAlignment.const_7) = bcAdjSlope4
        bcAdjSlopes(TextAlignment.const_6) = bcAdjSlope5
        bcAdjSlopes(TextAlignment.const_8) = bcAdjSlope6
        _coefficients(TextAlignment.const_20) = New MovementCoefficient(New UnitFlowPCU(bcAdjIntercept, Kind.Hours), bcAdjSlopes)
        Dim baAltSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        baAltSlopes(TextAlignment.const_1) = baAltSlope1
        baAltSlopes(TextAlignment.const_2) = baAltSlope2
        baAltSlopes(TextAlignment.const_0) = baAltSlope3
        baAltSlopes(TextAlignment.const_7) = baAltSlope4
        baAltSlopes(TextAlignment.const_6) = baAltSlope5
        baAltSlopes(TextAlignment.const_8) = baAltSlope6
        _coefficients(TextAlignment.const_21) = New MovementCoefficient(New UnitFlowPCU(baAltIntercept, Kind.Hours), baAltSlopes)
        Dim daAdjSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        ' This map and the next assign different coefficients per key than the B-side maps:
        ' const_1 and const_0 get 0.229, const_2 gets 0.52, const_6 and const_7 get 0.364, and
        ' const_8 gets 0.144.
        daAdjSlopes(TextAlignment.const_1) = daAdjSlope5
        daAdjSlopes(TextAlignment.const_2) = daAdjSlope4
        daAdjSlopes(TextAlignment.const_0) = daAdjSlope6
        daAdjSlopes(TextAlignment.const_7) = daAdjSlope2
        daAdjSlopes(TextAlignment.const_6) = daAdjSlope1
        daAdjSlopes(TextAlignment.const_8) = daAdjSlope3
        _coefficients(TextAlignment.const_18) = New MovementCoefficient(New UnitFlowPCU(daAdjIntercept, Kind.Hours), daAdjSlopes)
        Dim dcAltSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        dcAltSlopes(TextAlignment.const_1) = dcAltSlope5
        dcAltSlopes(TextAlignment.const_2) = dcAltSlope4
        dcAltSlopes(TextAlignment.const_0) = dcAltSlope6
        dcAltSlopes(TextAlignment.const_7) = dcAltSlope2
        dcAltSlopes(TextAlignment.const_6) = dcAltSlope1
        dcAltSlopes(TextAlignment.const_8) = dcAltSlope3
        _coefficients(TextAlignment.const_19) = New MovementCoefficient(New UnitFlowPCU(dcAltIntercept, Kind.Hours), dcAltSlopes)
    End Sub
End Class

''' <summary>
''' One movement's intercept plus its slope per opposing movement. The slope indexer throws
''' KeyNotFoundException for an opposing movement that has no entry.
''' </summary>
Friend Class MovementCoefficient
    Private _intercept As UnitFlowPCU
    Private _slopes As Dictionary(Of TextAlignment, Double)
    Public ReadOnly Property intercept() As UnitFlowPCU
        Get
            Return _intercept
        End Get
    End Property
    Default Public ReadOnly Property slopes(movement As TextAlignment) As Double
        Get
            Return _slopes(movement)
        End Get
    End Property
    Public Sub New(interceptIn As UnitFlowPCU,
                   slopesIn As Dictionary(Of TextAlignment, Double))
        _intercept = interceptIn
        ' Keeps the caller's dictionary reference, so later changes to that dictionary show
        ' through this object.
        _slopes = slopesIn
    End Sub
End Class
End Namespace
