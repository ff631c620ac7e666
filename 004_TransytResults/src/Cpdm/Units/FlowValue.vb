Imports Cpdm.Units

Namespace Cpdm.Units
''' <summary>
''' A flow per unit of time, held per hour. For an input flow, whether it counts PCU or vehicles is
''' set by the data file's traffic input flow type, not by this value.
''' </summary>
Public Structure FlowValue
    ''' <summary>
    ''' Private variable for the rate per hour.
    ''' </summary>
    Private mvarPerHour As Double

    Public Shared ReadOnly Zero As FlowValue = New FlowValue(0.0)

    ''' <summary>
    ''' (Read Only) Rate per hour.
    ''' </summary>
    Public ReadOnly Property hour() As Double
        Get
            hour = mvarPerHour
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Rate per second.
    ''' </summary>
    Public ReadOnly Property second() As Double
        Get
            second = mvarPerHour / 3600
        End Get
    End Property

    ''' <summary>
    ''' value is a number per one units of time: 0.5 per second and 30 per minute both become
    ''' 1800 per hour.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal value As Double, ByVal units As Kind)
        If (units = Kind.Seconds) Then
            value = value * 60
            units = Kind.Minutes
        End If
        If (units = Kind.Minutes) Then
            value = value * 60
            units = Kind.Hours
        End If
        mvarPerHour = value
    End Sub
    ''' <summary>
    ''' Takes a value already per hour. Zero uses it to skip conversion.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_h_in As Double)
        mvarPerHour = value_h_in
    End Sub

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} per Hour", Math.Round(hour, 3)))
    End Function

End Structure
End Namespace
