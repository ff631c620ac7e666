' Provides straight-line models that compute a flow as an intercept minus a slope times an input
' flow, floored at zero. LinearModel holds the two coefficients and does that calculation.
' FixedLinearModel takes both coefficients as given, and Randomize draws them at random. The
' signalized and unsignalized models derive both coefficients once, in their constructors, from
' geometry and flags. The signalized intercept is per hour and the unsignalized one per minute.
Imports ConfigFlags
Imports Cpdm.Units
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow

Namespace Capacity.Models
Friend MustInherit Class LinearModel
    ''' <summary>
    ''' Starts at -1 until a subclass constructor or Randomize overwrites it. With that default,
    ''' AdjustFlow would add the input flow to the intercept instead of subtracting it.
    ''' </summary>
    Protected _slopeValue As Double = -1.0
    Protected _interceptValue As UnitFlowPCU = New UnitFlowPCU()

    Public ReadOnly Property Slope() As Double
        Get
            Return _slopeValue
        End Get
    End Property
    Public ReadOnly Property Intercept() As UnitFlowPCU
        Get
            Return _interceptValue
        End Get
    End Property

    ''' <summary>
    ''' With an intercept of 1200 PCU per hour and a slope of 0.5, a flow of 600 gives 900. A flow
    ''' of 3000 gives -300, which is returned as zero.
    ''' </summary>
    Public Function AdjustFlow(flow As UnitFlowPCU) As UnitFlowPCU
        Dim toAdd As UnitFlowPCU = UnitFlowPCU.Subtract(Intercept, UnitFlowPCU.Multiply(flow, Slope))
        toAdd = UnitFlowPCU.Max(UnitFlowPCU.Zero, toAdd)
        Return toAdd
    End Function

    ''' <summary>
    ''' Overwrites both coefficients from the shared random source, replacing whatever a subclass
    ''' constructor derived.
    ''' </summary>
    Public Sub Randomize()
        ' The / operator makes the integer draw a Double, so the slope comes out in hundredths
        ' starting at 0.10. The intercept is a whole number per hour starting at 300.
        _slopeValue = StartupOptions.SharedRandom.Next(10, 90) / 100
        _interceptValue = New UnitFlowPCU(StartupOptions.SharedRandom.Next(300, 1500), Kind.Hours)
    End Sub
End Class


''' <summary>
''' Takes both coefficients as given, so the intercept keeps whatever unit kind the caller chose.
''' </summary>
Friend Class FixedLinearModel
    Inherits LinearModel
    Sub New(slopeIn As Double, interceptIn As UnitFlowPCU)
        _slopeValue = slopeIn
        _interceptValue = interceptIn
    End Sub
End Class


Friend Class SignalizedCapacityModel
    Inherits LinearModel
    Public Enum LayoutKind
        Standard = 0
        Alternate = 1
        Mixed = 2
    End Enum

    Public Enum ControlKind
        None = 0
        Signalized = 1
        Other = 2
    End Enum

    Public Enum VariantKind
        Low = 0
        Medium = 1
        High = 2
    End Enum

    Public Enum ModelKind
        Basic = 0
        Extended = 1
    End Enum

    Private _model As ModelKind
    Private _approachLength As UnitDistance
    Private _exitLength As UnitDistance
    Private _layout As LayoutKind
    Private _controlType As ControlKind
    Private _london As Boolean = False
    Private _nextApproachLength As UnitDistance
    Private _gradient As Double = -1.0
    Private _segmentLength As UnitDistance
    Private _kci As Boolean = False
    Private _kerbDistance As UnitDistance
    Private _minorWidth As UnitDistance
    Private _capacityIntercept As Double = -1.0


    Public ReadOnly Property ExitLength() As UnitDistance
        Get
            Return _exitLength
        End Get
    End Property
    Public ReadOnly Property ApproachLength() As UnitDistance
        Get
            Return _approachLength
        End Get
    End Property
    Public ReadOnly Property Layout() As LayoutKind
        Get
            Return _layout
        End Get
    End Property
    Public ReadOnly Property ControlType() As ControlKind
        Get
            Return _controlType
        End Get
    End Property
    Public ReadOnly Property LONDON() As Boolean
        Get
            Return _london
        End Get
    End Property
    Public ReadOnly Property Gradient() As Double
        Get
            Return _gradient
        End Get
    End Property
    Public ReadOnly Property SegmentLength() As UnitDistance
        Get
            Return _segmentLength
        End Get
    End Property
    Public ReadOnly Property KCI() As Boolean
        Get
            Return _kci
        End Get
    End Property
    Public ReadOnly Property KerbDistance() As UnitDistance
        Get
            Return _kerbDistance
        End Get
    End Property
    Public ReadOnly Property MinorWidth() As UnitDistance
        Get
            Return _minorWidth
        End Get
    End Property

    ''' <summary>
    ''' Parameters map by position: vIn to ApproachLength, eIn to ExitLength, llIn to SegmentLength,
    ''' VmIn to MinorWidth, ANextIn to the next approach length and KIn to KerbDistance. Calculate
    ''' runs last, after every field it reads has been set.
    ''' </summary>
    Sub New(modelIn As ModelKind,
            vIn As UnitDistance,
            eIn As UnitDistance,
            DIn As LayoutKind,
            WIn As ControlKind,
            LONDONin As Boolean,
            llIn As UnitDistance,
            VmIn As UnitDistance,
            ANextIn As UnitDistance,
            KIn As UnitDistance,
            GIn As Double,
            KCIIn As Boolean)
        _model = modelIn
        _approachLength = vIn
        _exitLength = eIn
        _layout = DIn
        _controlType = WIn
        _london = LONDONin
        _segmentLength = llIn
        _minorWidth = VmIn
        _nextApproachLength = ANextIn
        _kerbDistance = KIn
        _gradient = GIn
        _kci = KCIIn

        Calculate()
    End Sub

    Private Sub CalculateCoefficients()
        Dim flareSharpness As Double
        ' A zero segment length would divide by zero, so flare sharpness becomes 0 and
        ' effectiveWidth equals ExitLength.
        If SegmentLength.metre = 0.0 Then
            flareSharpness = 0.0
        Else
            flareSharpness = 1.6 * (ExitLength.metre - MinorWidth.metre) / SegmentLength.metre
        End If
        ' Example: with MinorWidth 3 m, ExitLength 7 m and SegmentLength 16 m, flareSharpness is
        ' 1.6*4/16 = 0.4. effectiveWidth is then 3 + 4/1.8, about 5.22 m.
        Dim effectiveWidth As Double = MinorWidth.metre + (ExitLength.metre - MinorWidth.metre) / (1.0 + 2.0 * flareSharpness)
        ' This equals 1 when KerbDistance is 20 m and roughly doubles for each further 1.39 m.
        Dim kerbFactor As Double = Math.Exp(KerbDistance.metre / 2.0 - 10.0)
        Dim absGradient As Double = Math.Abs(Gradient)
        ' Extended uses the signed Gradient and Basic uses its absolute value. Any other ModelKind
        ' leaves _capacityIntercept and _slopeValue as they were.
        Select Case _model
            Case ModelKind.Extended
                _capacityIntercept = 705 + 520 * kerbFactor + -16.2 * Gradient + 192 * effectiveWidth + -22.7 * _nextApproachLength.metre + -60.9 * ApproachLength.metre
                _slopeValue = 0.476 + 0.304 * kerbFactor + -0.012 * Gradient + 0.038 * effectiveWidth
                ' The LONDON and KCI flags only lower the slope, and when both are set their
                ' reductions add up.
                If LONDON Then _slopeValue -= 0.016
                If KCI Then _slopeValue -= 0.111
            Case ModelKind.Basic
                _capacityIntercept = 562 + 615 * kerbFactor + 44.1 * absGradient + 211 * effectiveWidth - 21.3 * _nextApproachLength.metre - 77.6 * ApproachLength.metre
                _slopeValue = 0.354 + 0.577 * kerbFactor + 0.0501 * absGradient + 0.05 * effectiveWidth
                If LONDON Then _slopeValue -= 0.111
                If KCI Then _slopeValue -= 0.132

        End Select
    End Sub

    ''' <summary>
    ''' signalFlag is 1 only for signalized control. Each layout helper recomputes the base
    ''' coefficients first, so its offsets and scalings act on fresh values and never compound.
    ''' </summary>
    Private Sub ApplyStandardLayout(ByVal signalFlag As Integer)
        CalculateCoefficients()
        ' Example: under signals, a base intercept of 1000 becomes 1013 * 0.945, about 957.3. A
        ' slope of 0.5 becomes 0.507 * 0.945, about 0.479.
        _capacityIntercept = (_capacityIntercept + 13) * (1.0 - 0.055 * signalFlag)
        _slopeValue = (_slopeValue + 0.007) * (1.0 - 0.055 * signalFlag)

    End Sub
    Private Sub ApplyOtherLayout(signalFlag As Integer)
        CalculateCoefficients()
        ' Both Alternate and Mixed reach this helper, but only Mixed adds the further 2.3 percent
        ' cut.
        Dim mixedFlag As Integer = 0
        If Layout = LayoutKind.Mixed Then
            mixedFlag = 1
        End If
        ' With signals and a Mixed layout, a base intercept of 1000 becomes 1023 * 0.942 * 0.977,
        ' about 941.5.
        _capacityIntercept = (_capacityIntercept + 23) * (1.0 - 0.058 * signalFlag) * (1.0 - 0.023 * mixedFlag)
        _slopeValue = (_slopeValue + 0.012) * (1.0 - 0.058 * signalFlag) * (1.0 - 0.023 * mixedFlag)

    End Sub


    Private Sub Calculate()

        Dim signalFlag As Integer = 0
        If ControlType = ControlKind.Signalized Then signalFlag = 1
        ' ControlKind.Other still takes the layout path, with signalFlag 0. It gets the +13 or +23
        ' offsets without the signal scaling, and only None uses the bare coefficients.
        If ControlType <> ControlKind.None Then
            If Layout = LayoutKind.Standard Then
                ApplyStandardLayout(signalFlag)
            Else
                ApplyOtherLayout(signalFlag)
            End If
        Else
            CalculateCoefficients()
        End If
        ' The intercept is stored as a per-hour flow.
        _interceptValue = New UnitFlowPCU(_capacityIntercept, Kind.Hours)
    End Sub

End Class
''' <summary>
''' Derives the slope and a per-minute intercept in its constructor from flare geometry, Angle,
''' Radius, Distance and darkness. When GradeSeparated is set, Separation and
''' FlowCirculatingHistoric also enter.
''' </summary>
Friend Class UnsignalizedCapacityModel
    Inherits LinearModel
    Private _length As UnitDistance
    Private _radius As UnitDistance
    Private _distance As UnitDistance
    Private _angle As Double = -1.0
    Private _darkness As Boolean = False
    Private _gradeSeparated As Boolean = False
    Private _flowCirculatingHistoric As UnitFlowPCU
    Private _separation As UnitDistance
    Private _approachLength As UnitDistance
    Private _exitLength As UnitDistance

    Public ReadOnly Property ExitLength() As UnitDistance
        Get
            Return _exitLength
        End Get
    End Property

    Public ReadOnly Property ApproachLength() As UnitDistance
        Get
            Return _approachLength
        End Get
    End Property

    Public ReadOnly Property Length() As UnitDistance
        Get
            Return _length
        End Get
    End Property

    Public ReadOnly Property Radius() As UnitDistance
        Get
            Return _radius
        End Get
    End Property

    Public ReadOnly Property Distance() As UnitDistance
        Get
            Return _distance
        End Get
    End Property

    Public ReadOnly Property Angle() As Double
        Get
            Return _angle
        End Get
    End Property

    Public ReadOnly Property darkness() As Boolean
        Get
            Return _darkness
        End Get
    End Property

    Public ReadOnly Property GradeSeparated() As Boolean
        Get
            Return _gradeSeparated
        End Get
    End Property

    Public ReadOnly Property FlowCirculatingHistoric() As UnitFlowPCU
        Get
            Return _flowCirculatingHistoric
        End Get
    End Property

    Public ReadOnly Property Separation() As UnitDistance
        Get
            Return _separation
        End Get
    End Property

    Sub New(vIn As UnitDistance,
            eIn As UnitDistance,
            lIn As UnitDistance,
            rIn As UnitDistance,
            dIn As UnitDistance,
            phiIn As Double,
            darknessIn As Boolean,
            gradeSeparatedIn As Boolean,
            separationIn As UnitDistance,
            flowCircHistoricIn As UnitFlowPCU)
        _approachLength = vIn
        _exitLength = eIn
        _length = lIn
        _radius = rIn
        _distance = dIn
        _angle = phiIn
        _darkness = darknessIn
        _gradeSeparated = gradeSeparatedIn
        _separation = separationIn
        _flowCirculatingHistoric = flowCircHistoricIn

        Calculate()
    End Sub

    Private Sub Calculate()
        Dim flareSharpness As Double = 0
        ' Only a positive Length gives a flare term. Otherwise flareSharpness stays 0 and
        ' effectiveWidth equals ExitLength.
        If Length.metre > 0 Then
            flareSharpness = UnitDistance.Divide(UnitDistance.Multiply(1.6, UnitDistance.Subtract(ExitLength, ApproachLength)), Length)
        End If
        ' A logistic term between 1.0 and 1.5. Distance 60 m gives exactly 1.25, larger distances
        ' approach 1.0 and smaller ones approach 1.5.
        Dim distanceFactor As Double = 1.0 + (0.5 / (1.0 + Math.Exp((Distance.metre - 60.0) / 10.0)))
        Dim effectiveWidth As Double = (ApproachLength.metre + ((ExitLength.metre - ApproachLength.metre) / (1.0 + (2.0 * flareSharpness))))
        ' This equals 1.0 at Angle 30 and Radius 20 m. Radius is divided into 1, so it must be
        ' non-zero for a finite factor.
        Dim geometryFactor As Double = 1.0 - 0.00347 * (Angle - 30.0) - 0.978 * (1.0 / Radius.metre - 0.05)

        ' Example: effectiveWidth 4 m, geometryFactor 1.0 and distanceFactor 1.25 give 1212 per
        ' hour and a slope of 0.21*1.25*1.8 = 0.4725.
        Dim interceptPerHour As Double = 303.0 * effectiveWidth * geometryFactor
        Dim slope As Double = 0.21 * distanceFactor * geometryFactor * (1.0 + 0.2 * effectiveWidth)

        ' The grade-separated step adds constants and FlowCirculatingHistoric.minute terms, so the
        ' intercept is moved to a per-minute scale first. For example, 1212 per hour becomes 20.2.
        Dim interceptPerMinute As Double = (interceptPerHour / 60.0)
        If GradeSeparated Then
            slope *= (2.14 - 0.023 * Me.FlowCirculatingHistoric.minute)
            interceptPerMinute = interceptPerMinute * 1.004 - 0.036 * Separation.metre - 0.232 * Me.FlowCirculatingHistoric.minute + 14.35
        End If
        ' Darkness scales only the intercept, and it runs after the grade-separated step, so the 5
        ' percent cut also applies to that step's added constant.
        If darkness Then
            interceptPerMinute *= 0.95
        End If
        Me._slopeValue = slope
        ' Stored in Kind.Minutes, unlike the per-hour intercept of the signalized model.
        Me._interceptValue = New UnitFlowPCU(interceptPerMinute, Kind.Minutes)
    End Sub

End Class

End Namespace
