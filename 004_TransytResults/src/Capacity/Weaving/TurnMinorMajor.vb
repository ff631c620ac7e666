' Turns lane widths, speed-type inputs and a separation width into linear capacity coefficients
' for three weaving movements, each made of an hourly PCU intercept and one slope per opposing
' movement. Callers index WeavingCoefficients by movement to get a WeavingCoefficient, then index
' that by an opposing movement to get its slope. Both constructors fill the dictionaries once and
' nothing changes them afterwards. The two constructors differ only in how the separation width
' scales the slopes.
Imports Cpdm.Units
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow

Namespace Capacity.Weaving
''' <summary>
''' Builds coefficients for three movements only: Extended, MultipleItems and All. Lookup of any other
''' movement throws KeyNotFoundException.
''' </summary>
Friend Class WeavingCoefficients
    ''' <summary>
    ''' Set only in a constructor. It holds exactly three entries after either constructor finishes.
    ''' </summary>
    Private _coefficients As Dictionary(Of WeavingMovement, WeavingCoefficient)
    ''' <summary>
    ''' Hands back the stored WeavingCoefficient object itself, so every lookup of the same movement
    ''' returns the same instance.
    ''' </summary>
    Default Public ReadOnly Property opposition(movement As WeavingMovement) As WeavingCoefficient
        Get
            Return _coefficients(movement)
        End Get
    End Property
    Public Sub New(W As UnitDistance,
                   WCR As UnitDistance,
                   WCB As UnitDistance,
                   VCB As UnitDistance,
                   WBC As UnitDistance,
                   WBA As UnitDistance,
                   VBC As UnitDistance,
                   VBA As UnitDistance)

        ' The speed factors below take the metre value of VBA and VBC as their speed figure.
        Dim BAspeed As Double = VBA.metre
        Dim BCspeed As Double = VBC.metre

        ' Each factor is 1.0 at a width of 3.65 and a speed of 120. For example, WBC of 4.65 with
        ' a speed of 120 gives 1.094. That makes bcIntercept 1.094 × 745 = 815.03. This BC factor
        ' takes its speed term from VBA, not VBC.
        Dim BCwidth As Double = (1.0 + 0.094 * (WBC.metre - 3.65)) * (1.0 + 0.0009 * (BAspeed - 120.0))
        Dim CBWidth As Double = (1.0 + 0.094 * (WCB.metre - 3.65)) * (1.0 + 0.0009 * (VCB.metre - 120.0))
        ' BA carries a third factor, which is 1.0 when VBC is 150. A VBC of 250 gives 1.06.
        Dim BAWidth As Double = (1.0 + 0.094 * (WBA.metre - 3.65)) * (1.0 + 0.0009 * (BAspeed - 120.0)) * (1.0 + 0.0006 * (BCspeed - 150.0))

        ' Same width scale as in the junction coefficients. For example, W of 10 m gives 0.655.
        Dim WSep As Double = 1.0 - 0.0345 * W.metre


        ' Only the intercept and the width factor set the BC intercept. The separation scale
        ' touches only the slopes.
        Dim bcIntercept As Double = BCwidth * 745.0
        ' Slopes are stored positive here, unlike MovementCoefficients, which stores them negated.
        Dim bcToAB As Double = BCwidth * WSep * 0.364
        Dim bcToBA As Double = BCwidth * WSep * 0.144

        ' For example, WCR of 2 m gives BAWidth × 655.
        Dim baIntercept As Double = BAWidth * (627.0 + 14.0 * WCR.metre)

        ' With BAWidth 1.0 and WSep 0.655, this gives 0.364 × 0.655 = 0.23842. Nothing clamps
        ' WSep, so a W above about 29 m makes it negative and flips the sign of every slope.
        Dim baToBC As Double = BAWidth * WSep * 0.364
        Dim baToCB As Double = BAWidth * WSep * 0.144
        Dim baToDA As Double = BAWidth * WSep * 0.229
        Dim baToAC As Double = BAWidth * WSep * 0.52

        Dim cbIntercept As Double = CBWidth * 745.0
        Dim cbToBC As Double = CBWidth * WSep * 0.364
        ' Both CB opposing keys receive the same slope.
        Dim cbToBCAlt As Double = cbToBC


        ' Uses Add, so a duplicate key throws ArgumentException instead of overwriting.
        _coefficients = New Dictionary(Of WeavingMovement, WeavingCoefficient)
        'BC
        Dim slopesBC As Dictionary(Of WeavingMovement, Double) = New Dictionary(Of WeavingMovement, Double)
        ' Keys are stored as they stand: the BC slope named toward AB goes under SingleItem, and
        ' the one toward BA goes under None.
        slopesBC.Add(WeavingMovement.SingleItem, bcToAB)
        slopesBC.Add(WeavingMovement.None, bcToBA)
        _coefficients.Add(WeavingMovement.Extended, New WeavingCoefficient(New UnitFlowPCU(bcIntercept, Kind.Hours), slopesBC))

        'BA
        Dim slopesBA As Dictionary(Of WeavingMovement, Double) = New Dictionary(Of WeavingMovement, Double)
        slopesBA.Add(WeavingMovement.SingleItem, baToBC)
        slopesBA.Add(WeavingMovement.None, baToCB)
        ' BA is the only movement with four opposing slopes. A lookup of Nodes or All on the other
        ' two coefficients throws KeyNotFoundException.
        slopesBA.Add(WeavingMovement.Nodes, baToDA)
        slopesBA.Add(WeavingMovement.All, baToAC)
        _coefficients.Add(WeavingMovement.MultipleItems, New WeavingCoefficient(New UnitFlowPCU(baIntercept, Kind.Hours), slopesBA))

        'CB
        Dim slopesCB As Dictionary(Of WeavingMovement, Double) = New Dictionary(Of WeavingMovement, Double)
        slopesCB.Add(WeavingMovement.None, cbToBC)
        slopesCB.Add(WeavingMovement.SingleItem, cbToBCAlt)
        _coefficients.Add(WeavingMovement.All, New WeavingCoefficient(New UnitFlowPCU(cbIntercept, Kind.Hours), slopesCB))
    End Sub
    ''' <summary>
    ''' Splits the width across sides: BC slopes use the left width, BA slopes the right, and CB
    ''' slopes the average. For example, WRight 2 m and Wleft 4 m give 0.931, 0.862 and 0.8965.
    ''' </summary>
    Public Sub New(WRight As UnitDistance,
                   Wleft As UnitDistance,
                   WCR As UnitDistance,
                   WCB As UnitDistance,
                   VCB As UnitDistance,
                   WBC As UnitDistance,
                   WBA As UnitDistance,
                   VBC As UnitDistance,
                   VBA As UnitDistance)

        ' The width and speed factors repeat the first constructor's formulas exactly. If WRight
        ' equals Wleft, every value matches the first constructor called with that width as W.
        Dim BAspeed As Double = VBA.metre
        Dim BCspeed As Double = VBC.metre

        Dim BCwidth As Double = (1.0 + 0.094 * (WBC.metre - 3.65)) * (1.0 + 0.0009 * (BAspeed - 120.0))
        Dim CBWidth As Double = (1.0 + 0.094 * (WCB.metre - 3.65)) * (1.0 + 0.0009 * (VCB.metre - 120.0))
        Dim BAWidth As Double = (1.0 + 0.094 * (WBA.metre - 3.65)) * (1.0 + 0.0009 * (BAspeed - 120.0)) * (1.0 + 0.0006 * (BCspeed - 150.0))

        Dim WSepRight As Double = 1.0 - 0.0345 * WRight.metre
        Dim WSepLeft As Double = 1.0 - 0.0345 * Wleft.metre
        ' The scale is linear in width, so this average equals the scale at the mean of the two
        ' widths.
        Dim WSep As Double = (WSepRight + WSepLeft) / 2

        Dim bcIntercept As Double = BCwidth * 745.0
        Dim bcToAB As Double = BCwidth * WSepLeft * 0.364
        Dim bcToBA As Double = BCwidth * WSepLeft * 0.144

        Dim baIntercept As Double = BAWidth * (627.0 + 14.0 * WCR.metre)
        Dim baToBC As Double = BAWidth * WSepRight * 0.364
        Dim baToCB As Double = BAWidth * WSepRight * 0.144
        Dim baToDA As Double = BAWidth * WSepRight * 0.229
        Dim baToAC As Double = BAWidth * WSepRight * 0.52

        Dim cbIntercept As Double = CBWidth * 745.0
        ' CB's intercept ignores both side widths. Only its slopes use the averaged scale.
        Dim cbToBC As Double = CBWidth * WSep * 0.364
        Dim cbToBCAlt As Double = cbToBC


        _coefficients = New Dictionary(Of WeavingMovement, WeavingCoefficient)
        'BC
        Dim slopesBC As Dictionary(Of WeavingMovement, Double) = New Dictionary(Of WeavingMovement, Double)
        slopesBC.Add(WeavingMovement.SingleItem, bcToAB)
        slopesBC.Add(WeavingMovement.None, bcToBA)

        _coefficients.Add(WeavingMovement.Extended, New WeavingCoefficient(New UnitFlowPCU(bcIntercept, Kind.Hours), slopesBC))

        'BA
        Dim slopesBA As Dictionary(Of WeavingMovement, Double) = New Dictionary(Of WeavingMovement, Double)
        slopesBA.Add(WeavingMovement.SingleItem, baToBC)
        slopesBA.Add(WeavingMovement.None, baToCB)
        slopesBA.Add(WeavingMovement.Nodes, baToDA)
        slopesBA.Add(WeavingMovement.All, baToAC)
        _coefficients.Add(WeavingMovement.MultipleItems, New WeavingCoefficient(New UnitFlowPCU(baIntercept, Kind.Hours), slopesBA))

        'CB
        Dim slopesCB As Dictionary(Of WeavingMovement, Double) = New Dictionary(Of WeavingMovement, Double)
        slopesCB.Add(WeavingMovement.None, cbToBC)
        slopesCB.Add(WeavingMovement.SingleItem, cbToBCAlt)
        _coefficients.Add(WeavingMovement.All, New WeavingCoefficient(New UnitFlowPCU(cbIntercept, Kind.Hours), slopesCB))
    End Sub

End Class
End Namespace
Namespace Capacity.Weaving
''' <summary>
''' One movement's intercept and its positive slope per opposing movement.
''' </summary>
Friend Class WeavingCoefficient
    ''' <summary>
    ''' Holds capacity in PCU per hour, as built with Kind.Hours by WeavingCoefficients.
    ''' </summary>
    Private _intercept As UnitFlowPCU
    ''' <summary>
    ''' Holds the caller's dictionary object itself, not a copy, so any later change the caller
    ''' makes would show here.
    ''' </summary>
    Private _slopes As Dictionary(Of WeavingMovement, Double)
    Public ReadOnly Property intercept() As UnitFlowPCU
        Get
            Return _intercept
        End Get
    End Property
    Default Public ReadOnly Property slopes(movement As WeavingMovement) As Double
        Get
            ' Throws KeyNotFoundException for an opposing movement that was never added. For
            ' example, asking the Extended coefficient for Nodes throws.
            Return _slopes(movement)
        End Get
    End Property
    ''' <summary>
    ''' Neither argument is checked. The constructor stores both exactly as given.
    ''' </summary>
    Public Sub New(interceptIn As UnitFlowPCU,
                   slopesIn As Dictionary(Of WeavingMovement, Double))
        _intercept = interceptIn
        _slopes = slopesIn
    End Sub
End Class
End Namespace
