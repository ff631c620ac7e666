' Graph point that carries a GraphGroup alongside one or two vectors.
Imports Framework.GenericClasses.Geometry

Namespace Graphing
Friend Class GroupedPoint
    Inherits GraphPoint

    Private _graphGroup As GraphGroup

    Public Property GraphGroup As GraphGroup
        Get
            Return Me._graphGroup
        End Get
        Set(ByVal value As GraphGroup)
            Me._graphGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Single-vector form: the second vector is left Nothing, which the check in the full
    ''' constructor skips.
    ''' </summary>
    Public Sub New(ByVal Vector1In As Vector3D, ByVal GroupIn As GraphGroup, Optional ByVal ValidPointIn As Boolean = True)
        Me.New(Vector1In, Nothing, GroupIn, ValidPointIn)
    End Sub

    Public Sub New(ByVal Vector1In As Vector3D, ByVal Vector2In As Vector3D, ByVal GroupIn As GraphGroup, Optional ByVal ValidPointIn As Boolean = True)
        Me._point1 = Vector1In
        Me._point2 = Vector2In
        Me._graphGroup = GroupIn
        Me._isValid = ValidPointIn
        ' Rejects a NaN or infinite X or Y in either vector with an ArgumentException, so callers
        ' must clean values first. The validity flag is stored separately and does not relax this
        ' check.
        If Me._point1 IsNot Nothing AndAlso (Double.IsNaN(Me._point1.x) Or Double.IsInfinity(Me._point1.x) Or Double.IsNaN(Me._point1.y) Or Double.IsInfinity(Me._point1.y)) Then
            Throw New ArgumentException("Point 1 is Invalid")
        End If
        If Me._point2 IsNot Nothing AndAlso (Double.IsNaN(Me._point2.x) Or Double.IsInfinity(Me._point2.x) Or Double.IsNaN(Me._point2.y) Or Double.IsInfinity(Me._point2.y)) Then
            Throw New ArgumentException("Point 2 is Invalid")
        End If
    End Sub

End Class
End Namespace
