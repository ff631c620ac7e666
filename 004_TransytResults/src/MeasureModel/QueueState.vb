Imports Cpdm.Units
Imports FrameworkModelUnits.Flow

Namespace MeasureModel
''' <summary>
''' A queue counted in vehicles together with its PCU equivalent and the factor linking them. The
''' PCU count is always worked out as the vehicle count times the factor.
''' </summary>
Public Structure QueueState
    Private mVeh As Fraction
    Private mPcu As Occupancy
    Private mPcuFactor As Double

    ''' <summary>
    ''' No vehicles, with factor 1.
    ''' </summary>
    Public Shared ReadOnly Zero As QueueState = New QueueState(Fraction.Zero, 1.0)

    Public ReadOnly Property veh As Fraction
        Get
            Return mVeh
        End Get
    End Property
    Public ReadOnly Property pcu As Occupancy
        Get
            Return mPcu
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) PCU per vehicle.
    ''' </summary>
    Public ReadOnly Property PcuFactor As Double
        Get
            Return mPcuFactor
        End Get
    End Property

    ''' <summary>
    ''' 4 vehicles with factor 1.5 give 6 PCU.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal vehIn As Fraction, ByVal factor As Double)
        mVeh = vehIn
        mPcuFactor = factor
        mPcu = New Occupancy(mVeh.value * mPcuFactor)
    End Sub
    ''' <summary>
    ''' Backs out the vehicles as the PCU divided by factor: 6 PCU with factor 1.5 give 4 vehicles.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal pcuIn As Occupancy, ByVal factor As Double)
        Me.New(New Fraction(pcuIn.value / factor), factor)
    End Sub

    ''' <summary>
    ''' Keeps both counts as given and works out the factor from their ratio. The operators use it
    ''' so that sums and differences keep the PCU and vehicle counts exact.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal pcuIn As Occupancy, ByVal vehIn As Fraction)
        mVeh = vehIn
        mPcu = pcuIn
        ' A zero vehicle count has no defined ratio, so the factor falls back to 1.
        If vehIn.value = 0 Then
            mPcuFactor = 1
        Else
            mPcuFactor = pcuIn.value / vehIn.value
        End If
    End Sub

    Public Shared Function Add(l As QueueState, r As QueueState) As QueueState
        Return New QueueState(l.mPcu + r.mPcu, l.mVeh + r.mVeh)
    End Function
    Public Shared Function Subtract(l As QueueState, r As QueueState) As QueueState
        Return New QueueState(l.mPcu - r.mPcu, l.mVeh - r.mVeh)
    End Function
    Public Shared Function Divide(l As QueueState, r As Double) As QueueState
        Return New QueueState(Occupancy.Divide(l.mPcu, r), l.mVeh * (1 / r))
    End Function
    ''' <summary>
    ''' The flow that moves this queue in timeIn: 5 vehicles (7.5 PCU) in 10 s is 1800 vehicles/hr
    ''' (2700 PCU/hr).
    ''' </summary>
    Public Shared Function ToFlow(l As QueueState, timeIn As Duration) As FlowRate
        Return New FlowRate(New UnitFlowPCU(l.mPcu.value / timeIn.hour, Kind.Hours), New VehicleFlowRate(l.mVeh.value / timeIn.hour, Kind.Hours))
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As QueueState, r As QueueState) As QueueState
        Return Add(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As QueueState, r As QueueState) As QueueState
        Return Subtract(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As QueueState, r As Double) As QueueState
        Return New QueueState(l.mPcu * r, l.mVeh * r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As QueueState, r As Double) As QueueState
        Return Divide(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As QueueState, r As Duration) As FlowRate
        Return ToFlow(l, r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Vehicles, {1} PCU", Math.Round(mVeh.value, 3), Math.Round(mPcu.value, 3)))
    End Function

End Structure
End Namespace
