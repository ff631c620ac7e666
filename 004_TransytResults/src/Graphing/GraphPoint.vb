' Base type for a plotted point: it keeps up to two data positions and the matching screen
' positions computed from an origin, scale and offset. It also holds display labels, a validity
' flag and a colour. Screen positions exist only after ComputeScreen1 or ComputeScreen2 has run.
' Points sort by their first x value, so a series can order them along the x axis.
Imports Framework.GenericClasses.Geometry
Imports App.Utilities

Namespace Graphing
Public MustInherit Class GraphPoint
    Implements IComparable(Of GraphPoint)

    Protected _point1 As Vector3D
    Public ReadOnly Property Point1 As Vector3D
        Get
            Return Me._point1
        End Get
    End Property

    Protected _point2 As Vector3D
    Public ReadOnly Property Point2 As Vector3D
        Get
            Return Me._point2
        End Get
    End Property

    ''' <summary>
    ''' The coordinate accessors dereference the stored vector directly, so reading X2 or Y2 on a
    ''' point without Point2, or reading a screen coordinate before it is computed, throws.
    ''' </summary>
    Public ReadOnly Property X1 As Double
        Get
            Return Me._point1.x
        End Get
    End Property

    Public ReadOnly Property Y1 As Double
        Get
            Return Me._point1.y
        End Get
    End Property

    Protected _displayXLabel As String

    ''' <summary>
    ''' String indicating the X-axis
    ''' </summary>
    Public ReadOnly Property DisplayX As String
        Get
            Return Me._displayXLabel
        End Get
    End Property

    Protected _displayYLabel As String

    Public ReadOnly Property DisplayY As String
        Get
            ' Invalid points display an asterisk in place of their y label.
            If Me.ValidPoint = False Then
                Return "*"
            Else
                Return Me._displayYLabel
            End If
        End Get
    End Property

    Protected _screen1 As Vector3D
    Public ReadOnly Property Screen1 As Vector3D
        Get
            Return Me._screen1
        End Get
    End Property

    Protected _screen2 As Vector3D
    Public ReadOnly Property Screen2 As Vector3D
        Get
            Return Me._screen2
        End Get
    End Property

    Public ReadOnly Property X1Screen As Double
        Get
            Return Me._screen1.x
        End Get
    End Property

    Public ReadOnly Property Y1Screen As Double
        Get
            Return Me._screen1.y
        End Get
    End Property

    Public ReadOnly Property X2 As Double
        Get
            Return Me._point2.x
        End Get
    End Property

    Public ReadOnly Property Y2 As Double
        Get
            Return Me._point2.y
        End Get
    End Property

    Public ReadOnly Property X2Screen As Double
        Get
            Return Me._screen2.x
        End Get
    End Property

    Public ReadOnly Property Y2Screen As Double
        Get
            Return Me._screen2.y
        End Get
    End Property

    Protected _isValid As Boolean

    Public ReadOnly Property ValidPoint As Boolean
        Get
            Return Me._isValid
        End Get
    End Property

    Protected _pointColour As Colour
    Public Property Colour As Colour
        Get
            Return _pointColour
        End Get
        Set(value As Colour)
            _pointColour = value
        End Set
    End Property

    ''' <summary>
    ''' Screen y grows downward, so the data y is subtracted. Example: origin (50, 400), zero
    ''' offset, scale (10, 20) and point (3, 5) give screen (80, 300).
    ''' </summary>
    Public Sub ComputeScreen1(origin As Vector3D, scale As Vector3D, offset As Vector3D)
        Me._screen1 = New Vector3D()
        Me._screen1.x = origin.x + offset.x + (Me._point1.x * scale.x)
        Me._screen1.y = origin.y - offset.y - (Me._point1.y * scale.y)
    End Sub

    Public Sub ComputeScreen2(ByVal origin As Vector3D, ByVal scale As Vector3D, ByVal offset As Vector3D)
        Me._screen2 = New Vector3D()
        ' Without a second point the screen vector is still replaced, but its coordinates are left
        ' as constructed.
        If Me._point2 IsNot Nothing Then
            Me._screen2.x = origin.x + offset.x + (Me._point2.x * scale.x)
            Me._screen2.y = origin.y - offset.y - (Me._point2.y * scale.y)
        End If
    End Sub

    ''' <summary>
    ''' Lets subclasses set the protected fields themselves, as DataPoint does.
    ''' </summary>
    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Orders by X1 only, so points with equal X1 compare as equal whatever their y; List.Sort uses
    ''' this when a series sorts its items.
    ''' </summary>
    Private Function CompareTo(ByVal other As GraphPoint) As Integer Implements System.IComparable(Of GraphPoint).CompareTo
        If other.X1 < X1 Then
            Return 1
        ElseIf other.X1 > X1 Then
            Return -1
        Else
            Return 0
        End If
    End Function
End Class
End Namespace
