Imports Cpdm.Units
Imports FrameworkModelUnits.Flow

Namespace Cpdm.Units
''' <summary>
''' A flow in PCU together with its vehicle flow and the factor linking them (PCU per vehicle). The
''' vehicle flow is always worked out as the PCU flow divided by the factor.
''' </summary>
Public Structure FlowRate
    Private mPcu As UnitFlowPCU
    Private mVeh As VehicleFlowRate
    Private mPcuFactor As Double

    ''' <summary>
    ''' No flow, with factor 1.
    ''' </summary>
    Public Shared ReadOnly Zero As FlowRate = New FlowRate(UnitFlowPCU.Zero, 1.0)

    Public ReadOnly Property pcu As UnitFlowPCU
        Get
            Return mPcu
        End Get
    End Property
    Public ReadOnly Property veh As VehicleFlowRate
        Get
            Return mVeh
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
    ''' 900 PCU/hr with factor 1.5 is 600 vehicles/hr.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal pcuIn As UnitFlowPCU, ByVal factor As Double)
        mPcu = pcuIn
        mPcuFactor = factor
        mVeh = New VehicleFlowRate(mPcu.hour / mPcuFactor, Kind.Hours)
    End Sub
    ''' <summary>
    ''' 600 vehicles/hr with factor 1.5 is 900 PCU/hr.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal vehIn As VehicleFlowRate, ByVal factor As Double)
        Me.New(New UnitFlowPCU(vehIn.hour * factor, Kind.Hours), factor)
    End Sub
    ''' <summary>
    ''' Keeps both flows as given and works out the factor from their ratio.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal pcuIn As UnitFlowPCU, ByVal vehIn As VehicleFlowRate)
        mPcu = pcuIn
        mVeh = vehIn
        mPcuFactor = CalculateFactor(pcuIn, vehIn)
    End Sub
    <DebuggerStepThrough()>
    Private Shared Function CalculateFactor(ByVal pcuIn As UnitFlowPCU, ByVal vehIn As VehicleFlowRate) As Double
        ' A zero vehicle flow has no defined ratio, so the factor falls back to 1.
        If vehIn.hour = 0 Then Return 1
        Return pcuIn.hour / vehIn.hour
    End Function

    Public Shared Function Add(l As FlowRate, r As FlowRate) As FlowRate
        Return New FlowRate(l.mPcu + r.mPcu, l.mVeh + r.mVeh)
    End Function
    Public Shared Function Subtract(l As FlowRate, r As FlowRate) As FlowRate
        Return New FlowRate(l.mPcu - r.mPcu, l.mVeh - r.mVeh)
    End Function
    Public Shared Function Divide(l As FlowRate, r As Double) As FlowRate
        Return New FlowRate(UnitFlowPCU.Divide(l.mPcu, r), l.mVeh * (1 / r))
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As FlowRate, r As FlowRate) As FlowRate
        Return Add(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As FlowRate, r As FlowRate) As FlowRate
        Return Subtract(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As FlowRate, r As Double) As FlowRate
        Return New FlowRate(l.mPcu * r, l.mVeh * r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As Double, r As FlowRate) As FlowRate
        Return r * l
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As FlowRate, r As Double) As FlowRate
        Return Divide(l, r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} PCU per Hour, {1} Vehicles per Hour", Math.Round(mPcu.hour, 3), Math.Round(mVeh.hour, 3)))
    End Function

End Structure
End Namespace
