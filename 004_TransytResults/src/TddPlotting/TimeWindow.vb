' Holds a time span as mutable start and end values, with an optional pair of dispersion times
' alongside. GetDuration reads the current properties, so it follows any later changes. No
' ordering between the values is enforced.
Namespace TddPlotting
Class TimeWindow

    Private _startDispersionTime As Double
    Private _endDispersionTime As Double

    Private _StartTime As Double
    Private _EndTime As Double

    Public Property StartTime As Double
        Get
            Return Me._StartTime
        End Get
        Set(value As Double)
            Me._StartTime = value
        End Set
    End Property

    Public Property EndTime As Double
        Get
            Return Me._EndTime
        End Get
        Set(value As Double)
            Me._EndTime = value
        End Set
    End Property

    Public Property StartDispersionTime As Double
        Get
            Return _startDispersionTime
        End Get
        Set(value As Double)
            _startDispersionTime = value
        End Set
    End Property

    Public Property EndDispersionTime As Double
        Get
            Return _endDispersionTime
        End Get
        Set(value As Double)
            _endDispersionTime = value
        End Set
    End Property

    ''' <summary>
    ''' The dispersion times keep their default of 0 when this constructor is used.
    ''' </summary>
    Public Sub New(ByVal startTimeIn As Double, ByVal endTimeIn As Double)
        _StartTime = startTimeIn
        _EndTime = endTimeIn
    End Sub

    Public Sub New(ByVal startTimeIn As Double, _
                   ByVal endTimeIn As Double, _
                   ByVal startDispersionTimeIn As Double, _
                   ByVal endDispersionTimeIn As Double)
        ' Chains to the two-argument constructor so start and end are stored the same way in both
        ' constructors before the dispersion pair is set.
        MyClass.New(startTimeIn, endTimeIn)
        _startDispersionTime = startDispersionTimeIn
        _endDispersionTime = endDispersionTimeIn
    End Sub

    ''' <summary>
    ''' No ordering check, so an end before the start gives a negative duration. For example, start
    ''' 10 and end 70 give 60, and start 70 and end 10 give −60.
    ''' </summary>
    Public Function GetDuration() As Double
        Return EndTime - StartTime
    End Function

End Class
End Namespace
