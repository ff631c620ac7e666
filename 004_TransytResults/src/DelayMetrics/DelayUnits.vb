' Defines delay quantities that each hold one value in seconds and convert to minutes or hours on
' read, plus rate types built on them. A delay rate keeps a total-delay object whose seconds equal
' the delay accrued per one second of elapsed time. Its hour, min and second views rebuild the
' delay accrued over one hour, minute or second. Vehicle and PCU amounts are tied by a factor:
' pair types derive the PCU side as vehicle times factor, or work the factor out as PCU over
' vehicle, using 1 when vehicle delay is zero.
Imports Cpdm.Units
Imports MeasureModel

Namespace DelayMetrics
Public Structure AverageDelayPerPcu
    ''' <summary>
    ''' Private variable for delay time in seconds.
    ''' </summary>
    Private mvarDelay As Double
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
    Public Overrides Function ToString() As String
        ' Only the display is rounded to three decimals; the stored value keeps full precision.
        Return (String.Format("{0} Average Delay Per PCU in Seconds", Math.Round(second, 3)))
    End Function

End Structure
Public Structure PcuDelayRate
    ''' <summary>
    ''' The seconds of this object hold the delay accrued per one second, so 123 PCU-hours per hour
    ''' is kept as 123 seconds.
    ''' </summary>
    Private mcounts As PcuTotalDelay
    Public ReadOnly Property hour() As PcuTotalDelay
        Get
            ' mcounts.hour * 3600 gives back the stored per-second value, which is then read as
            ' hours, i.e. the delay accrued over one hour: a stored 123 gives 123 hours, or 442800
            ' seconds.
            hour = New PcuTotalDelay(mcounts.hour * 3600, Kind.Hours)
        End Get
    End Property
    Public ReadOnly Property min() As PcuTotalDelay
        Get
            ' Same idea per minute: a stored 123 is read as 123 minutes, i.e. 7380 seconds, or
            ' 2.05 hours.
            min = New PcuTotalDelay(mcounts.minute * 60, Kind.Minutes)
        End Get
    End Property
    Public ReadOnly Property second() As PcuTotalDelay
        Get
            ' The per-second value read directly as seconds, which is the delay accrued over one
            ' second.
            second = New PcuTotalDelay(mcounts.second, Kind.Seconds)
        End Get
    End Property

    <DebuggerStepThrough()>
    Public Sub New(ByVal valueIn As PcuTotalDelay, ByVal unitsIn As Kind)
        If unitsIn = Kind.Hours Then
            mcounts = New PcuTotalDelay(valueIn.hour / 3600, Kind.Hours)
            Exit Sub
        End If
        If unitsIn = Kind.Minutes Then
            ' 123 minutes: .minute/60 is 2.05, which is rebuilt in minutes as 123 seconds.
            mcounts = New PcuTotalDelay(valueIn.minute / 60, Kind.Minutes)
            unitsIn = Kind.Seconds
            Exit Sub
        End If
        If unitsIn = Kind.Seconds Then
            ' 123 seconds: .minute is 2.05, which is rebuilt in minutes as 123 seconds, so this
            ' branch also stores the input seconds.
            mcounts = New PcuTotalDelay(valueIn.minute, Kind.Minutes)
            Exit Sub
        End If
    End Sub
    <DebuggerStepThrough()>
    Public Sub New(ByVal totalDelayIn As PcuTotalDelay, ByVal timeLengthIn As Duration)
        mcounts = New PcuTotalDelay(totalDelayIn.second / timeLengthIn.second, Kind.Seconds)
    End Sub
    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Rate of Delay PCU seconds per seconds ?", Math.Round(second.second, 3)))
    End Function
    ''' <summary>
    ''' Builds the same rate of 123 from hour, minute and second inputs and checks that they agree.
    ''' It then checks every view against the conversions traced above, within 0.001. The first
    ''' mismatch throws, and the message box appears only when all checks pass.
    ''' </summary>
    Public Shared Sub RunSelfTests()
        Dim first = New PcuDelayRate(New PcuTotalDelay(123, Kind.Hours), Kind.Hours)
        Dim second = New PcuDelayRate(New PcuTotalDelay(123, Kind.Minutes), Kind.Minutes)
        Dim third = New PcuDelayRate(New PcuTotalDelay(123, Kind.Seconds), Kind.Seconds)


        If Math.Abs(first.hour.hour - second.hour.hour) > 0.001 Then Throw New Exception("Create With Mins Fails")
        If Math.Abs(first.hour.hour - third.hour.hour) > 0.001 Then Throw New Exception("Create With Seconds Fails")

        If Math.Abs(first.hour.hour - 123) > 0.001 Then Throw New Exception("PCU Hour per Hour Fails")
        If Math.Abs(first.hour.minute - 7380) > 0.001 Then Throw New Exception("PCU Min per Hour Fails")
        If Math.Abs(first.hour.second - 442800) > 0.001 Then Throw New Exception("PCU Second per Hour Fails")

        If Math.Abs(first.min.second - 7380) > 0.001 Then Throw New Exception("PCU Second per Min Fails")
        If Math.Abs(first.min.minute - 123) > 0.001 Then Throw New Exception("PCU Min per Min Fails")
        If Math.Abs(first.min.hour - 2.05) > 0.001 Then Throw New Exception("PCU Hour per Min Fails")

        If Math.Abs(first.second.second - 123) > 0.001 Then Throw New Exception("PCU Second per Second Fails")
        If Math.Abs(first.second.minute - 2.05) > 0.001 Then Throw New Exception("PCU Min Per Second Fails")
        If Math.Abs(first.second.hour - 0.034167) > 0.001 Then Throw New Exception("PCU Hour per Second Fails")
        MsgBox("Unit Tests Successfull")
        Exit Sub
    End Sub
    <DebuggerStepThrough()>
    Public Shared Operator +(l As PcuDelayRate, r As PcuDelayRate) As PcuDelayRate
        ' Adds the two per-second totals and feeds the sum back through the Seconds branch, so
        ' rates of 2 and 3 give 5.
        Return New PcuDelayRate(l.second + r.second, Kind.Seconds)
    End Operator
End Structure
''' <summary>
''' Holds a vehicle rate, a PCU rate and the factor between them. Every constructor ends in the
''' first one, so the PCU rate is always rebuilt as vehicle rate times factor.
''' </summary>
Friend Structure VehiclePcuPair
    Private ReadOnly mVeh As VehicleDelayRate
    Private ReadOnly mPcu As PcuDelayRate
    Private ReadOnly mPcuFactor As Double
    Public ReadOnly Property veh As VehicleDelayRate
        Get
            Return mVeh
        End Get
    End Property
    Public ReadOnly Property pcu As PcuDelayRate
        Get
            Return mPcu
        End Get
    End Property
    Public ReadOnly Property PcuFactor As Double
        Get
            Return mPcuFactor
        End Get
    End Property
    <DebuggerStepThrough()>
    Public Sub New(ByVal valueIn As VehicleDelayRate, ByVal factor As Double)
        mVeh = valueIn
        mPcuFactor = factor
        ' The rates are multiplied in per-hour terms: a vehicle rate of 10 with factor 2 gives a
        ' PCU rate of 20.
        mPcu = New PcuDelayRate(New PcuTotalDelay(mVeh.hour.hour * mPcuFactor, Kind.Hours), Kind.Hours)
    End Sub
    <DebuggerStepThrough()>
    Public Sub New(ByVal valueIn As PcuDelayRate, ByVal factor As Double)
        ' Divides the PCU rate by factor to get the vehicle rate, so factor must be nonzero. The
        ' PCU rate is then recomputed from that vehicle rate: 20 with factor 2 gives vehicle 10
        ' and PCU 20 again.
        Me.New(New VehicleDelayRate(New VehicleTotalDelay(valueIn.hour.hour / factor, Kind.Hours), Kind.Hours), factor)
    End Sub
    <DebuggerStepThrough()>
    Public Sub New(ByVal valuePcu As PcuDelayRate, ByVal valueVeh As VehicleDelayRate)
        ' The stored PCU rate is rebuilt from valueVeh and the computed factor rather than taken
        ' from valuePcu. With a zero vehicle rate the factor is 1 and the stored PCU rate becomes
        ' zero.
        Me.New(valueVeh, VehiclePcuPair.CalculateFactor(valuePcu, valueVeh))
    End Sub
    <DebuggerStepThrough()>
    Private Shared Function CalculateFactor(ByVal pcuRateIn As PcuDelayRate, ByVal vehRateIn As VehicleDelayRate) As Double
        ' A zero vehicle rate yields 1, which avoids dividing by zero. Otherwise a PCU rate of 30
        ' over a vehicle rate of 10 gives 3.
        If vehRateIn.hour.hour = 0 Then Return 1
        Return pcuRateIn.hour.hour / vehRateIn.hour.hour
    End Function
End Structure

''' <summary>
''' Vehicle counterpart of PcuDelayRate, with the same per-second storage and views. Because
''' VehicleTotalDelay is a structure, an unhandled Kind leaves mcounts at zero.
''' </summary>
Friend Structure VehicleDelayRate
    Private mcounts As VehicleTotalDelay
    Public ReadOnly Property hour() As VehicleTotalDelay
        Get
            hour = New VehicleTotalDelay(mcounts.hour * 3600, Kind.Hours)
        End Get
    End Property
    Public ReadOnly Property min() As VehicleTotalDelay
        Get
            min = New VehicleTotalDelay(mcounts.minute * 60, Kind.Minutes)
        End Get
    End Property
    Public ReadOnly Property second() As VehicleTotalDelay
        Get
            second = New VehicleTotalDelay(mcounts.second, Kind.Seconds)
        End Get
    End Property

    <DebuggerStepThrough()>
    Public Sub New(ByVal valueIn As VehicleTotalDelay, ByVal unitsIn As Kind)
        If unitsIn = Kind.Hours Then
            mcounts = New VehicleTotalDelay(valueIn.hour / 3600, Kind.Hours)
            Exit Sub
        End If
        If unitsIn = Kind.Minutes Then
            mcounts = New VehicleTotalDelay(valueIn.minute / 60, Kind.Minutes)
            unitsIn = Kind.Seconds
            Exit Sub
        End If
        If unitsIn = Kind.Seconds Then
            ' Seconds input: .minute rebuilt in minutes restores the input seconds, as in the PCU
            ' type.
            mcounts = New VehicleTotalDelay(valueIn.minute, Kind.Minutes)
        End If
    End Sub
    <DebuggerStepThrough()>
    Public Sub New(ByVal totalDelayIn As VehicleTotalDelay, ByVal timeLengthIn As Duration)
        ' Same division as the PCU version: the total's seconds over the length's seconds.
        mcounts = New VehicleTotalDelay(totalDelayIn.second / timeLengthIn.second, Kind.Seconds)
    End Sub
    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Rate of Delay PCU seconds per seconds ?", Math.Round(second.second, 3)))
    End Function

    ''' <summary>
    ''' Runs the same checks as PcuDelayRate.RunSelfTests, applied to vehicle rates.
    ''' </summary>
    Public Shared Sub RunSelfTests()
        Dim first = New VehicleDelayRate(New VehicleTotalDelay(123, Kind.Hours), Kind.Hours)
        Dim second = New VehicleDelayRate(New VehicleTotalDelay(123, Kind.Minutes), Kind.Minutes)
        Dim third = New VehicleDelayRate(New VehicleTotalDelay(123, Kind.Seconds), Kind.Seconds)


        If Math.Abs(first.hour.hour - second.hour.hour) > 0.001 Then Throw New Exception("Create With Mins Fails")
        If Math.Abs(first.hour.hour - third.hour.hour) > 0.001 Then Throw New Exception("Create With Seconds Fails")

        If Math.Abs(first.hour.hour - 123) > 0.001 Then Throw New Exception("PCU Hour per Hour Fails")
        If Math.Abs(first.hour.minute - 7380) > 0.001 Then Throw New Exception("PCU Min per Hour Fails")
        If Math.Abs(first.hour.second - 442800) > 0.001 Then Throw New Exception("PCU Second per Hour Fails")

        If Math.Abs(first.min.second - 7380) > 0.001 Then Throw New Exception("PCU Second per Min Fails")
        If Math.Abs(first.min.minute - 123) > 0.001 Then Throw New Exception("PCU Min per Min Fails")
        If Math.Abs(first.min.hour - 2.05) > 0.001 Then Throw New Exception("PCU Hour per Min Fails")

        If Math.Abs(first.second.second - 123) > 0.001 Then Throw New Exception("PCU Second per Second Fails")
        If Math.Abs(first.second.minute - 2.05) > 0.001 Then Throw New Exception("PCU Min Per Second Fails")
        If Math.Abs(first.second.hour - 0.034167) > 0.001 Then Throw New Exception("PCU Hour per Second Fails")
        MsgBox("Unit Tests Successfull")

        Exit Sub
    End Sub
    <DebuggerStepThrough()>
    Public Shared Operator +(l As VehicleDelayRate, r As VehicleDelayRate) As VehicleDelayRate
        ' Sums the per-second totals and rebuilds the result through the Seconds branch.
        Return New VehicleDelayRate(l.second + r.second, Kind.Seconds)
    End Operator

End Structure
''' <summary>
''' Total PCU delay in seconds. It is a reference type, but mvarDelay is set only in constructors
''' and every operator returns a new instance.
''' </summary>
Public Class PcuTotalDelay
    ''' <summary>
    ''' Private variable for delay time in seconds.
    ''' </summary>
    Private mvarDelay As Double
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
        ' Same hour, minute and second cascade as AverageDelayPerPcu: 1.5 hours becomes 90 minutes
        ' and then 5400 seconds.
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
    Public Shared Operator +(l As PcuTotalDelay, r As PcuTotalDelay) As PcuTotalDelay
        Return New PcuTotalDelay(l.mvarDelay + r.mvarDelay)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As PcuTotalDelay, r As PcuTotalDelay) As PcuTotalDelay
        Return New PcuTotalDelay(l.mvarDelay - r.mvarDelay)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As PcuTotalDelay, r As Occupancy) As AverageDelayPerVeh
        ' Dividing hours by the occupancy's value and rebuilding in hours equals dividing seconds
        ' by that value. So 7200 seconds over a value of 4 gives an average of 1800 seconds.
        Return New AverageDelayPerVeh(l.hour / r.value, Kind.Hours)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As PcuTotalDelay, r As Double) As PcuTotalDelay
        ' Scales the stored seconds directly; 600 divided by 2 gives 300.
        Return New PcuTotalDelay(l.mvarDelay / r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As PcuTotalDelay, r As Double) As PcuTotalDelay
        Return New PcuTotalDelay(l.mvarDelay * r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Total Delay for PCU in Seconds", Math.Round(second, 3)))
    End Function
End Class
''' <summary>
''' Holds a vehicle total delay, the matching PCU total delay and the factor linking them, where PCU
''' equals vehicle times factor.
''' </summary>
Public Structure VehiclePcuDelay
    Private mCounts As VehicleTotalDelay
    Private mDelay As PcuTotalDelay
    Private mFactor As Double
    Public ReadOnly Property veh() As VehicleTotalDelay
        Get
            Return mCounts
        End Get
    End Property
    Public ReadOnly Property pcu() As PcuTotalDelay
        Get
            Return mDelay
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Factor used for PCU.
    ''' </summary>
    Public ReadOnly Property PcuFactor() As Double
        Get
            PcuFactor = mFactor
        End Get
    End Property

    <DebuggerStepThrough()>
    Public Sub New(ByVal valueIn As VehicleTotalDelay, ByVal factor As Double)
        mCounts = valueIn
        mFactor = factor
        ' The multiplication passes through hours: 100 seconds with factor 1.5 gives 150 seconds.
        mDelay = New PcuTotalDelay(mCounts.hour * mFactor, Kind.Hours)
    End Sub

    <DebuggerStepThrough()>
    Public Sub New(ByVal valueIn As PcuTotalDelay, ByVal factor As Double)
        ' Vehicle delay is the PCU delay over factor, passed through minutes, so 150 seconds with
        ' factor 1.5 gives 100 seconds. valueIn itself is kept as the PCU side, and factor must be
        ' nonzero.
        mCounts = New VehicleTotalDelay(valueIn.minute / factor, Kind.Minutes)
        mFactor = factor
        mDelay = valueIn
    End Sub

    <DebuggerStepThrough()>
    Public Sub New(ByVal valuePcuIn As PcuTotalDelay, ByVal valueVehIn As VehicleTotalDelay)
        mCounts = valueVehIn
        mDelay = valuePcuIn
        ' The factor is worked out from the two totals instead of being supplied by the caller.
        mFactor = CalculateFactor(valuePcuIn, valueVehIn)
    End Sub
    <DebuggerStepThrough()>
    Private Function CalculateFactor(ByVal pcuDelayIn As PcuTotalDelay, ByVal totalDelayIn As VehicleTotalDelay) As Double
        ' Zero vehicle delay gives 1; otherwise the factor is PCU over vehicle, e.g. 150 over 100
        ' gives 1.5.
        If totalDelayIn.hour = 0 Then Return 1
        Return pcuDelayIn.hour / totalDelayIn.hour
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As VehiclePcuDelay, r As VehiclePcuDelay) As VehiclePcuDelay
        Dim result As VehiclePcuDelay
        ' Summing both totals recomputes the factor as the ratio of the sums, which weights each
        ' side by its delay. Vehicle 100 and 300 with PCU 200 and 300 give totals of 400 and 500,
        ' and a factor of 1.25.
        Dim sum = New VehiclePcuDelay(l.pcu + r.pcu, l.veh + r.veh)
        ' If either sum is exactly zero, the result is zero delay with the plain average of the
        ' two factors, e.g. 2 and 4 give 3. Or evaluates both tests.
        If sum.veh.hour = 0 Or sum.pcu.hour = 0 Then
            result = New VehiclePcuDelay(VehicleTotalDelay.Zero, (l.PcuFactor + r.PcuFactor) / 2)
        Else
            result = sum
        End If
        Return result
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As VehiclePcuDelay, r As VehiclePcuDelay) As VehiclePcuDelay
        Dim result As VehiclePcuDelay
        Dim difference = New VehiclePcuDelay(l.pcu - r.pcu, l.veh - r.veh)
        If difference.veh.hour = 0 Or difference.pcu.hour = 0 Then
            ' A difference that is exactly zero on either side yields zero delay with the left
            ' operand's factor.
            result = New VehiclePcuDelay(VehicleTotalDelay.Zero, l.PcuFactor)
        Else
            result = difference
        End If
        Return result
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As VehiclePcuDelay, r As Double) As VehiclePcuDelay
        ' Both totals are scaled and the factor is worked out again from their ratio. It stays the
        ' same unless the vehicle total becomes zero, in which case it becomes 1.
        Return New VehiclePcuDelay(l.mDelay / r, l.mCounts / r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As VehiclePcuDelay, r As Double) As VehiclePcuDelay
        Return New VehiclePcuDelay(l.mDelay * r, l.mCounts * r)
    End Operator
    Public Shared Function Unit() As VehiclePcuDelay
        ' Zero PCU delay with factor 1, which makes the vehicle delay zero as well.
        Return New VehiclePcuDelay(New PcuTotalDelay(0, Kind.Hours), 1.0)
    End Function

End Structure
End Namespace
