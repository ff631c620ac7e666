' Holds an axis minimum, maximum and tick interval. The constructor throws System.Exception for a
' minimum above the maximum or an interval that is not positive, while the property setters assign
' any value unchecked.
Namespace Graphing
Friend Class AxisRange
    Private _min As Double
    Private _max As Double
    Private _interval As Double
    Public Property Min As Double
        Get
            Return _min
        End Get
        Set(ByVal value As Double)
            _min = value
        End Set
    End Property
    Public Property Max As Double
        Get
            Return _max
        End Get
        Set(ByVal value As Double)
            _max = value
        End Set
    End Property
    Public Property Interval As Double
        Get
            Return _interval
        End Get
        Set(ByVal value As Double)
            _interval = value
        End Set
    End Property

    Sub New(minIn As Double, maxIn As Double, intervalIn As Double)
        ' Equal minimum and maximum pass this check, giving a zero-width range.
        If minIn > maxIn Then
            Throw (New System.Exception("The minimum must be less than the maximum"))
        End If

        ' An interval of exactly 0 is rejected here along with negative ones.
        If intervalIn <= 0 Then
            Throw (New System.Exception("The increment must be greater than or equal to zero"))
        End If
        _min = minIn
        _max = maxIn
        _interval = intervalIn
        Exit Sub
    End Sub
End Class
End Namespace
