' Turns junction widths and visibilities into linear capacity equations for ten capacity cases,
' and stores them in a lookup keyed by TextAlignment. Each equation has an intercept in PCU per
' hour plus one slope weight per movement. MovementCoefficients does all the arithmetic in its
' constructor. Widths and visibilities become multiplicative factors, each factor scales a base
' intercept and a fixed set of slope weights, darkness then trims the intercepts, and the results
' are packed into MovementCoefficient objects. Both indexers are plain dictionary lookups, so
' asking for a key that was never stored throws KeyNotFoundException.
Imports Cpdm.Units
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow

Namespace Capacity.Junctions
''' <summary>
''' Holds the finished set of coefficients. Nothing is recomputed after the constructor, so a change
''' of geometry or darkness needs a new instance.
''' </summary>
Friend Class MovementCoefficients
    Private _coefficients As Dictionary(Of TextAlignment, MovementCoefficient)
    ''' <summary>
    ''' Only the ten capacity keys are stored here. Plain movement keys such as AC exist only inside
    ''' slope maps, and asking for one of them here throws.
    ''' </summary>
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
        ' Each factor is a product of terms of the form 1 + k*(x - x0), and a term equals 1 when
        ' its input sits at its reference value. With WAD at 3.65 m and VAD at 120 m, adFactor is
        ' exactly 1.0. Widening WAD to 4.65 m alone gives 1.094.
        Dim adFactor As Double = (1.0 + 0.094 * (WAD.metre - 3.65)) * (1.0 + 0.0009 * (VAD.metre - 120.0))  'AD 
        ' The BA and DC factors carry a third term on a neighbouring visibility, referenced at 150
        ' m: bcVisibility here and daVisibility in dcFactor. The plain BC and DA factors lack that
        ' term.
        Dim baFactor As Double = (1.0 + 0.094 * (WBAAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (baVisibility - 120.0)) * (1.0 + 0.0006 * (bcVisibility - 150.0))  'BA 
        Dim cbFactor As Double = (1.0 + 0.094 * (WCB.metre - 3.65)) * (1.0 + 0.0009 * (VCB.metre - 120.0))  'CB
        Dim dcFactor As Double = (1.0 + 0.094 * (WDCAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (dcVisibility - 120.0)) * (1.0 + 0.0006 * (daVisibility - 150.0))  'DC
        Dim bcFactor As Double = (1.0 + 0.094 * (WBCAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (baVisibility - 120.0)) 'BC
        Dim daFactor As Double = (1.0 + 0.094 * (WDAAdjusted.metre - 3.65)) * (1.0 + 0.0009 * (dcVisibility - 120.0))  'DA
        ' Every slope below is scaled by this value, which falls by 0.0345 per metre of BW. A BW
        ' of 2 m gives 0.931, and a BW near 29 m brings it to zero.
        Dim widthFactor As Double = 1.0 - 0.0345 * BW.metre
        ' The reserve terms add 14 per metre of BWCR or DWCR to the 627 base. The B-side term
        ' feeds the BA, BC-adjusted and BA-alt intercepts, and the D-side term feeds the DC,
        ' DA-adjusted and DC-alt intercepts.
        Dim bReserveTerm As Double = 14.0 * BWCR.metre
        Dim dReserveTerm As Double = 14.0 * DWCR.metre
        ' This multiplies in the same 150 m visibility term that baFactor carries.
        ' daAdjustedFactor likewise picks up the term that dcFactor carries.
        Dim bcAdjustedFactor As Double = bcFactor * (1.0 + 0.0006 * (bcVisibility - 150.0))
        ' The alt factors are plain copies, so BAAlt shares the BA intercept and DCAlt shares the
        ' DC intercept. On the keys both maps hold, the weights are the same too, so these pairs
        ' differ only in which keys their slope maps contain.
        Dim baAltFactor As Double = baFactor
        Dim daAdjustedFactor As Double = daFactor * (1.0 + 0.0006 * (daVisibility - 150.0))
        Dim dcAltFactor As Double = dcFactor
        ' Each slope is minus its factor times widthFactor times a fixed weight, so it is negative
        ' while both of those are positive. With both at 1.0, bcSlope1 is -0.364 and bcSlope2 is
        ' -0.144.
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
        ' Darkness cuts all ten intercepts by 5 percent and leaves every slope unchanged. For
        ' example, an intercept of 745 becomes 707.75.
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
        ' A new map is built here, and every capacity entry below gets its own new slope
        ' dictionary.
        _coefficients = New Dictionary(Of TextAlignment, MovementCoefficient)
        Dim bcSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        bcSlopes(TextAlignment.AC) = bcSlope1
        bcSlopes(TextAlignment.AB) = bcSlope2
        ' Intercepts are wrapped in Kind.Hours, so every intercept in this map is a per-hour flow.
        _coefficients(TextAlignment.BCCapacity) = New MovementCoefficient(New UnitFlowPCU(bcIntercept, Kind.Hours), bcSlopes)
        Dim daSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        daSlopes(TextAlignment.CA) = daSlope1
        daSlopes(TextAlignment.CD) = daSlope2
        _coefficients(TextAlignment.DACapacity) = New MovementCoefficient(New UnitFlowPCU(daIntercept, Kind.Hours), daSlopes)
        ' The BA and DC maps hold eight slopes each and mirror one another. Swapping A with C and
        ' B with D turns each BA key into a DC key with the same weight; for example, BA's CB
        ' weight of 0.52 matches DC's AD.
        Dim baSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        baSlopes(TextAlignment.AC) = baSlope1
        baSlopes(TextAlignment.AD) = baSlope3
        baSlopes(TextAlignment.DA) = baSlope6
        baSlopes(TextAlignment.DB) = baSlope7
        baSlopes(TextAlignment.AB) = baSlope2
        baSlopes(TextAlignment.CA) = baSlope4
        baSlopes(TextAlignment.CB) = baSlope5
        baSlopes(TextAlignment.DC) = baSlope8
        _coefficients(TextAlignment.BACapacity) = New MovementCoefficient(New UnitFlowPCU(baIntercept, Kind.Hours), baSlopes)
        Dim dcSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        dcSlopes(TextAlignment.CA) = dcSlope1
        dcSlopes(TextAlignment.CB) = dcSlope3
        dcSlopes(TextAlignment.BC) = dcSlope6
        dcSlopes(TextAlignment.BD) = dcSlope7
        dcSlopes(TextAlignment.CD) = dcSlope2
        dcSlopes(TextAlignment.AC) = dcSlope4
        dcSlopes(TextAlignment.AD) = dcSlope5
        dcSlopes(TextAlignment.BA) = dcSlope8
        _coefficients(TextAlignment.DCCapacity) = New MovementCoefficient(New UnitFlowPCU(dcIntercept, Kind.Hours), dcSlopes)
        Dim cbSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        cbSlopes(TextAlignment.AB) = cbSlope1
        cbSlopes(TextAlignment.AC) = cbSlope2
        cbSlopes(TextAlignment.AD) = cbSlope3
        _coefficients(TextAlignment.CBCapacity) = New MovementCoefficient(New UnitFlowPCU(cbIntercept, Kind.Hours), cbSlopes)
        Dim adSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        adSlopes(TextAlignment.CD) = adSlope1
        adSlopes(TextAlignment.CA) = adSlope2
        adSlopes(TextAlignment.CB) = adSlope3
        _coefficients(TextAlignment.ADCapacity) = New MovementCoefficient(New UnitFlowPCU(adIntercept, Kind.Hours), adSlopes)
        ' The adjusted and alt maps hold six slopes, keyed only by movements that start at A or C.
        ' The plain BA and DC maps also hold keys that start at B or D.
        Dim bcAdjSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        bcAdjSlopes(TextAlignment.AC) = bcAdjSlope1
        bcAdjSlopes(TextAlignment.AD) = bcAdjSlope2
        bcAdjSlopes(TextAlignment.AB) = bcAdjSlope3
        bcAdjSlopes(TextAlignment.CB) = bcAdjSlope4
        bcAdjSlopes(TextAlignment.CA) = bcAdjSlope5
        bcAdjSlopes(TextAlignment.CD) = bcAdjSlope6
        _coefficients(TextAlignment.BCAdjustedCapacity) = New MovementCoefficient(New UnitFlowPCU(bcAdjIntercept, Kind.Hours), bcAdjSlopes)
        Dim baAltSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        baAltSlopes(TextAlignment.AC) = baAltSlope1
        baAltSlopes(TextAlignment.AD) = baAltSlope2
        baAltSlopes(TextAlignment.AB) = baAltSlope3
        baAltSlopes(TextAlignment.CB) = baAltSlope4
        baAltSlopes(TextAlignment.CA) = baAltSlope5
        baAltSlopes(TextAlignment.CD) = baAltSlope6
        _coefficients(TextAlignment.BAAltCapacity) = New MovementCoefficient(New UnitFlowPCU(baAltIntercept, Kind.Hours), baAltSlopes)
        Dim daAdjSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        ' This map and the next assign different coefficients per key than the B-side maps:
        ' AC and AB get 0.229, AD gets 0.52, CA and CB get 0.364, and CD gets 0.144.
        daAdjSlopes(TextAlignment.AC) = daAdjSlope5
        daAdjSlopes(TextAlignment.AD) = daAdjSlope4
        daAdjSlopes(TextAlignment.AB) = daAdjSlope6
        daAdjSlopes(TextAlignment.CB) = daAdjSlope2
        daAdjSlopes(TextAlignment.CA) = daAdjSlope1
        daAdjSlopes(TextAlignment.CD) = daAdjSlope3
        _coefficients(TextAlignment.DAAdjustedCapacity) = New MovementCoefficient(New UnitFlowPCU(daAdjIntercept, Kind.Hours), daAdjSlopes)
        Dim dcAltSlopes As Dictionary(Of TextAlignment, Double) = New Dictionary(Of TextAlignment, Double)
        dcAltSlopes(TextAlignment.AC) = dcAltSlope5
        dcAltSlopes(TextAlignment.AD) = dcAltSlope4
        dcAltSlopes(TextAlignment.AB) = dcAltSlope6
        dcAltSlopes(TextAlignment.CB) = dcAltSlope2
        dcAltSlopes(TextAlignment.CA) = dcAltSlope1
        dcAltSlopes(TextAlignment.CD) = dcAltSlope3
        _coefficients(TextAlignment.DCAltCapacity) = New MovementCoefficient(New UnitFlowPCU(dcAltIntercept, Kind.Hours), dcAltSlopes)
    End Sub
End Class

''' <summary>
''' Pairs a per-hour intercept with slope weights keyed by movement. It keeps a reference to the
''' dictionary it is given, so later changes to that dictionary show through the indexer.
''' </summary>
Friend Class MovementCoefficient
    Private _intercept As UnitFlowPCU
    Private _slopes As Dictionary(Of TextAlignment, Double)
    Public ReadOnly Property intercept() As UnitFlowPCU
        Get
            Return _intercept
        End Get
    End Property
    ''' <summary>
    ''' A movement absent from this case's map throws rather than returning zero.
    ''' </summary>
    Default Public ReadOnly Property slopes(movement As TextAlignment) As Double
        Get
            Return _slopes(movement)
        End Get
    End Property
    Public Sub New(interceptIn As UnitFlowPCU,
                   slopesIn As Dictionary(Of TextAlignment, Double))
        _intercept = interceptIn
        _slopes = slopesIn
    End Sub
End Class
End Namespace
