' Holds a three-component Double vector with the usual arithmetic, angle helpers and conversions
' to System.Drawing points. NaN is treated in three ways: the x, y and z setters store 0 instead,
' and the two-component, PointF and copy constructors throw. The three-component constructor
' stores values unchecked, and every operator result as well as Normalized, Cross, Min and Max
' goes through it.
Option Explicit On
Imports System.Drawing

Namespace Framework.GenericClasses.Geometry
Public Class Vector3D
    Public Property x As Double
        Get
            Return _x
        End Get
        Set
            ' NaN is stored as 0 here; y and z follow the same rule.
            If Double.IsNaN(value) Then
                _x = 0
            Else
                _x = value
            End If

        End Set
    End Property
    Public Property y As Double
        Get
            Return _y
        End Get
        Set
            If Double.IsNaN(value) Then
                _y = 0
            Else
                _y = value
            End If
        End Set
    End Property
    Public Property z As Double
        Get
            Return _z
        End Get
        Set
            If Double.IsNaN(value) Then
                _z = 0
            Else
                _z = value
            End If

        End Set
    End Property

    Dim _x As Double
    Dim _y As Double
    Dim _z As Double

    Sub New()
        _x = 0.0
        _y = 0.0
        _z = 0.0
    End Sub
    Sub New(ByVal xIn As Double, ByVal yIn As Double, ByVal zIn As Double)
        _x = xIn
        _y = yIn
        _z = zIn
    End Sub
    Sub New(ByVal xIn As Double, ByVal yIn As Double)
        If Double.IsNaN(xIn) Or Double.IsNaN(yIn) Then
            Throw New Exception("Bad Vector")
        End If
        _x = xIn
        _y = yIn
        _z = 0
    End Sub
    Sub New(ByVal p As PointF)
        If Double.IsNaN(p.X) Or Double.IsNaN(p.Y) Then
            Throw New Exception("Bad Vector")
        End If
        _x = p.X
        _y = p.Y
        _z = 0
    End Sub
    Sub New(ByVal v As Vector3D)

        If Double.IsNaN(v._x) Or Double.IsNaN(v._y) Or Double.IsNaN(v._z) Then
            Throw New Exception("Bad Vector")
        End If
        _x = v._x
        _y = v._y
        _z = v._z
    End Sub

    ''' <summary>
    ''' Four Singles with a trailing 0, each component narrowed from Double.
    ''' </summary>
    Public ReadOnly Property getVec As Single()
        Get
            Return New Single() {x, y, z, 0}
        End Get
    End Property

    Public ReadOnly Property getPoint() As PointF
        Get

            ' Returns the origin for NaN components instead of a point built from them.
            If Double.IsNaN(x) Or Double.IsNaN(y) Then
                Return New PointF(0, 0)
            Else

                Return New PointF(x, y)
            End If
        End Get
    End Property
    Public ReadOnly Property getIPoint() As Point
        Get
            If Double.IsNaN(x) Or Double.IsNaN(y) Then
                Return New Point(0, 0)
            Else

                ' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4, and values outside
                ' the Integer range throw OverflowException.
                Return New Point(CInt(x), CInt(y))
            End If
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("[ {0} , {1} , {2} ]", x, y, z)
    End Function
    Public Function Normalized() As Vector3D
        Dim l As Double = Me.Length()
        ' A zero vector has no direction, so it comes back as zero instead of being divided by
        ' zero; (3, 4, 0) has length 5 and becomes (0.6, 0.8, 0).
        If l = 0 Then
            Return New Vector3D(0, 0, 0)
        Else
            Return New Vector3D(_x / l, _y / l, _z / l)
        End If
    End Function

    Public Function Length() As Double
        Return System.Math.Sqrt(_x * _x + _y * _y + _z * _z)

    End Function
    Public Function Dot(ByVal vb As Vector3D) As Double
        Return ((_x * vb._x) + (_y * vb._y) + (_z * vb._z))
    End Function

    ''' <summary>
    ''' Returns the unsigned angle in radians, 0 to pi, from the normalized dot product; if either
    ''' vector has zero length the division yields NaN, which the clamps leave in place, so the
    ''' result is NaN.
    ''' </summary>
    Public Function AngleTo(ByVal vb As Vector3D) As Double
        Dim cosdeg As Double = Me.Dot(vb)
        cosdeg /= (Me.Length() * vb.Length())
        ' Rounding can push the ratio just past 1 or -1, where Acos would return NaN.
        If cosdeg > 1.0 Then
            cosdeg = 1.0
        End If
        If cosdeg < -1.0 Then
            cosdeg = -1.0
        End If
        Return System.Math.Acos(cosdeg)
    End Function
    Public Function SignedAngleX(ByVal vb As Vector3D) As Double
        Dim r As Double = Me.AngleTo(vb)
        ' The sign depends only on this vector's x, whatever vb is.
        If (x > 0) Then
            r = -r

        End If
        Return r
    End Function

    ''' <summary>
    ''' Signs the angle by the side of this vector V2 lies on in the XY plane, counterclockwise
    ''' positive. Example: this (1, 0, 0) and V2 (0, -1, 0) give pi/2 from AngleTo, v1Tag (0, 1, 0),
    ''' a dot of -1, and so -pi/2. z affects only the magnitude.
    ''' </summary>
    Public Function SignedAngle(ByVal V2 As Vector3D) As Double
        Dim a As Double = AngleTo(V2)
        Dim v1Tag As New Vector3D()

        ' v1Tag is this vector turned 90 degrees counterclockwise about z.
        v1Tag._x = _y * -1
        v1Tag._y = _x
        v1Tag._z = 0
        If v1Tag.Dot(V2) < 0.0 Then
            a = -a

        End If
        Return a
    End Function

    Public Shared Function RadiansToDegrees(ByVal ang_in As Double) As Double
        Return ang_in * 180 / System.Math.PI
    End Function

    Public Shared Function DegreesToRadians(ByVal ang_in As Double) As Double
        Return ang_in * System.Math.PI / 180
    End Function

    ''' <summary>
    ''' Right-handed cross product; (1, 0, 0) cross (0, 1, 0) gives (0, 0, 1).
    ''' </summary>
    Public Function Cross(ByVal vb As Vector3D) As Vector3D
        Dim nx As Double, ny As Double, nz As Double

        nx = _y * vb._z - _z * vb._y
        ny = _z * vb._x - _x * vb._z
        nz = _x * vb._y - _y * vb._x
        Return New Vector3D(nx, ny, nz)

    End Function

    Public Shared Operator +(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Vector3D
        Return New Vector3D(vec1._x + vec2._x, vec1._y + vec2._y, vec1._z + vec2._z)
    End Operator
    Public Shared Operator -(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Vector3D
        Return New Vector3D(vec1._x - vec2._x, vec1._y - vec2._y, vec1._z - vec2._z)
    End Operator


    ''' <summary>
    ''' Multiplies component by component; this is neither the dot nor the cross product.
    ''' </summary>
    Public Shared Operator *(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Vector3D
        Return New Vector3D(vec1._x * vec2._x, vec1._y * vec2._y, vec1._z * vec2._z)
    End Operator

    Public Shared Operator *(ByVal vecIn As Vector3D, ByVal i As Integer) As Vector3D
        Return New Vector3D(vecIn._x * i, vecIn._y * i, vecIn._z * i)
    End Operator

    Public Shared Operator *(ByVal vecIn As Vector3D, ByVal i As Double) As Vector3D
        Return New Vector3D(vecIn._x * i, vecIn._y * i, vecIn._z * i)
    End Operator

    ''' <summary>
    ''' Component-wise division; a zero divisor gives infinity or NaN in that component rather than
    ''' an exception, because these are Doubles.
    ''' </summary>
    Public Shared Operator /(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Vector3D
        Return New Vector3D(vec1._x / vec2._x, vec1._y / vec2._y, vec1._z / vec2._z)
    End Operator

    Public Shared Operator /(ByVal vecIn As Vector3D, ByVal i As Integer) As Vector3D
        Return New Vector3D(vecIn._x / i, vecIn._y / i, vecIn._z / i)
    End Operator

    Public Shared Operator /(ByVal vecIn As Vector3D, ByVal i As Double) As Vector3D
        Return New Vector3D(vecIn._x / i, vecIn._y / i, vecIn._z / i)
    End Operator

    ''' <summary>
    ''' Exact comparison of all three components with no tolerance, so 0.1 + 0.2 does not equal 0.3.
    ''' </summary>
    Public Shared Operator =(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Boolean
        If (vec1._x = vec2._x And _
            vec1._y = vec2._y And _
            vec1._z = vec2._z) Then
            Return True
        Else
            Return False
        End If

    End Operator

    Public Shared Operator <>(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Boolean
        Return Not (vec1 = vec2)
    End Operator

    ''' <summary>
    ''' Component-wise minimum, as for a bounding box corner: Min((1, 5, 2), (3, 0, 2)) gives (1, 0,
    ''' 2); Max gives the opposite corner.
    ''' </summary>
    Public Shared Function Min(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Vector3D
        Return New Vector3D(System.Math.Min(vec1.x, vec2.x), _
                            System.Math.Min(vec1.y, vec2.y), _
                            System.Math.Min(vec1.z, vec2.z))
    End Function

    Public Shared Function Max(ByVal vec1 As Vector3D, ByVal vec2 As Vector3D) As Vector3D
        Return New Vector3D(System.Math.Max(vec1.x, vec2.x), _
                            System.Math.Max(vec1.y, vec2.y), _
                            System.Math.Max(vec1.z, vec2.z))
    End Function

End Class

End Namespace
