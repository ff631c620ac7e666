' Immutable record of an axis's minimum, maximum and units label; all three are set once in the
' constructor and stored exactly as passed.
Namespace Graphing
Friend Class AxisLimits
    Private _min As Double
    Private _max As Double
    Private _units As String

    Public ReadOnly Property Min As Double
        Get
            Return _min
        End Get
    End Property
    Public ReadOnly Property Max As Double
        Get
            Return _max
        End Get
    End Property
    Public ReadOnly Property Units As String
        Get
            Return _units
        End Get
    End Property

    Sub New(minIn As Double, maxIn As Double, unitsIn As String)
        _min = minIn
        _max = maxIn
        _units = unitsIn
    End Sub

End Class
End Namespace
