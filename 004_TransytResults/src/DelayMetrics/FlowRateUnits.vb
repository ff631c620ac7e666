' Defines two delay quantities, an average delay per vehicle and a total vehicle delay, each
' storing one value in seconds and exposing it as hours, minutes or seconds. Public constructors
' turn hours or minutes into seconds through two chained multiplications by 60. A private
' seconds-only constructor serves the shared Zero values and the arithmetic operators, which work
' directly on seconds. Dividing a total delay by a Fraction yields an average delay.
Imports Cpdm.Units
Imports MeasureModel

Namespace DelayMetrics
Public Structure AverageDelayPerVeh
    ''' <summary>
    ''' Private variable for delay time in seconds.
    ''' </summary>
    Private mvarDelay As Double
    ''' <summary>
    ''' Built with the private seconds constructor; being a structure, each read of it gives the
    ''' caller its own copy.
    ''' </summary>
    Public Shared ReadOnly Zero As AverageDelayPerVeh = New AverageDelayPerVeh(0.0)

    ''' <summary>
    ''' (Read Only) Delay in hours.
    ''' </summary>
    Public ReadOnly Property hour() As Double
        Get
            hour = mvarDelay / 3600
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Delay in minutes.
    ''' </summary>
    Public ReadOnly Property minute() As Double
        Get
            minute = mvarDelay / 60
        End Get
    End Property

    Public ReadOnly Property second() As Double
        Get
            second = mvarDelay
        End Get
    End Property
    <DebuggerStepThrough()>
    Public Sub New(ByVal value As Double, ByVal units As Kind)
        ' 2 hours becomes 120 minutes and then 7200 seconds; a Seconds value, or any other Kind,
        ' is kept unchanged.
        If (units = Kind.Hours) Then
            value = value * 60
            units = Kind.Minutes
        End If
        If (units = Kind.Minutes) Then
            value = value * 60
            units = Kind.Seconds
        End If
        mvarDelay = value
    End Sub
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_s_in As Double)
        mvarDelay = value_s_in
    End Sub

    <DebuggerStepThrough()>
    Public Shared Operator +(l As AverageDelayPerVeh, r As AverageDelayPerVeh) As AverageDelayPerVeh
        ' The operators act on the stored seconds and return new values through the private
        ' constructor, so no unit conversion takes place.
        Return New AverageDelayPerVeh(l.mvarDelay + r.mvarDelay)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As AverageDelayPerVeh, r As AverageDelayPerVeh) As AverageDelayPerVeh
        Return New AverageDelayPerVeh(l.mvarDelay - r.mvarDelay)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As AverageDelayPerVeh, r As Double) As AverageDelayPerVeh
        Return New AverageDelayPerVeh(l.mvarDelay / r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As AverageDelayPerVeh, r As Double) As AverageDelayPerVeh
        Return New AverageDelayPerVeh(l.mvarDelay * r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Average Delay Per Veh in Seconds", Math.Round(second, 3)))
    End Function

End Structure
Public Structure VehicleTotalDelay
    ''' <summary>
    ''' Private variable for delay time in seconds.
    ''' </summary>
    Private mvarDelay As Double
    ''' <summary>
    ''' Zero total delay, used by VehiclePcuDelay when a sum or difference comes to zero.
    ''' </summary>
    Public Shared ReadOnly Zero As VehicleTotalDelay = New VehicleTotalDelay(0.0)

    ''' <summary>
    ''' (Read Only) Delay in hours.
    ''' </summary>
    Public ReadOnly Property hour() As Double
        Get
            hour = mvarDelay / 3600
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Delay in minutes.
    ''' </summary>
    Public ReadOnly Property minute() As Double
        Get
            minute = mvarDelay / 60
        End Get
    End Property

    Public ReadOnly Property second() As Double
        Get
            second = mvarDelay
        End Get
    End Property

    <DebuggerStepThrough()>
    Public Sub New(ByVal value As Double, ByVal units As Kind)
        ' Same cascade as AverageDelayPerVeh: 0.5 hours becomes 30 minutes and then 1800 seconds.
        If (units = Kind.Hours) Then
            value = value * 60
            units = Kind.Minutes
        End If
        If (units = Kind.Minutes) Then
            value = value * 60
            units = Kind.Seconds
        End If
        mvarDelay = value
    End Sub
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_s_in As Double)
        mvarDelay = value_s_in
    End Sub

    <DebuggerStepThrough()>
    Public Shared Operator +(l As VehicleTotalDelay, r As VehicleTotalDelay) As VehicleTotalDelay
        Return New VehicleTotalDelay(l.mvarDelay + r.mvarDelay)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As VehicleTotalDelay, r As VehicleTotalDelay) As VehicleTotalDelay
        Return New VehicleTotalDelay(l.mvarDelay - r.mvarDelay)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As VehicleTotalDelay, r As Fraction) As AverageDelayPerVeh
        ' Dividing hours by the fraction's value and rebuilding in hours equals dividing seconds
        ' by that value. So 3600 seconds over 0.5 gives an average of 7200 seconds.
        Return New AverageDelayPerVeh(l.hour / r.value, Kind.Hours)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As VehicleTotalDelay, r As Double) As VehicleTotalDelay
        Return New VehicleTotalDelay(l.mvarDelay / r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As VehicleTotalDelay, r As Double) As VehicleTotalDelay
        ' Scales the stored seconds directly; 100 multiplied by 1.5 gives 150.
        Return New VehicleTotalDelay(l.mvarDelay * r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Total Delay for Veh in Seconds", Math.Round(second, 3)))
    End Function
End Structure
End Namespace
