' Defines a ray as a start point plus a direction, built either from two points or from a point
' and a direction. It also defines a vertex type that extends Vector3D with two pairs of texture
' coordinates. Each pair is held in a Vector3D whose z stays 0, and vertex arithmetic combines
' position and both pairs component by component.
#Region "Imports"
Imports System
Imports System.Windows.Forms
Imports Framework.GenericClasses.Geometry
#End Region

Namespace App.Graphics
#Region "Object 3D Library"


#Region "Ray"


''' <summary>
''' Origin and Direction are read-only fields, so they are set once in the constructor and never
''' change afterwards.
''' </summary>
Public Class Ray
    Public Enum RayType
        FromEndpoints
        FromDirection
    End Enum
    Public ReadOnly Origin As Vector3D
    Public ReadOnly Direction As Vector3D

    Sub New(ByVal startIn As Vector3D, ByVal pointBIn As Vector3D, ByVal type As Ray.RayType)
        Select Case type
            Case Ray.RayType.FromDirection
                Origin = startIn
                Direction = pointBIn
            ' With endpoints the direction points from startIn towards pointBIn, computed as their
            ' difference.
            Case Ray.RayType.FromEndpoints
                Origin = startIn
                Direction = pointBIn - startIn
            ' Reached only for a value outside the two enum members, which a Visual Basic enum
            ' variable can hold because it accepts any integer.
            Case Else
                Throw New Exception("Unknown Ray Creation Type")
        End Select
        Direction.Normalized()
    End Sub

End Class
#End Region

#Region "TexturedVector"
Class TexturedVector
    Inherits Vector3D
    Private _UV As New Vector3D()
    Private _ST As New Vector3D()
    ''' <summary>
    ''' Only the position is set; both texture pairs keep their zero defaults.
    ''' </summary>
    Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        MyBase.New(x, y, z)
    End Sub
    Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal u As Double, ByVal v As Double, ByVal s As Double, ByVal t As Double)
        MyBase.New(x, y, z)
        _UV = New Vector3D(u, v)
        _ST = New Vector3D(s, t)
    End Sub
    Public Property U() As Double
        Get
            Return _UV.x
        End Get
        Set(ByVal Value As Double)
            _UV.x = Value
        End Set
    End Property
    Public Property V() As Double
        Get
            Return _UV.y
        End Get
        Set(ByVal Value As Double)
            _UV.y = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored instance itself, so changing the returned vector changes this
    ''' vertex.
    ''' </summary>
    Public Property UV() As Vector3D
        Get
            Return _UV
        End Get
        Set(ByVal Value As Vector3D)
            _UV = Value
        End Set
    End Property
    Public Property S() As Double
        Get
            Return _ST.x
        End Get
        Set(ByVal Value As Double)
            _ST.x = Value
        End Set
    End Property
    Public Property T() As Double
        Get
            Return _ST.y
        End Get
        Set(ByVal Value As Double)
            _ST.y = Value
        End Set
    End Property
    Public Property ST() As Vector3D
        Get
            Return _ST
        End Get
        Set(ByVal Value As Vector3D)
            _ST = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds position and all four texture coordinates component by component into a new vertex; the
    ''' operands are not modified.
    ''' </summary>
    Public Shared Operator +(ByVal vertex1 As TexturedVector, ByVal vertex2 As TexturedVector) As TexturedVector
        Return New TexturedVector(vertex1.x + vertex2.x, vertex1.y + vertex2.y, vertex1.z + vertex2.z, vertex1.U + vertex2.U, vertex1.V + vertex2.V, vertex1.S + vertex2.S, vertex1.T + vertex2.T)
    End Operator
    Public Shared Operator -(ByVal vertex1 As TexturedVector, ByVal vertex2 As TexturedVector) As TexturedVector
        Return New TexturedVector(vertex1.x - vertex2.x, vertex1.y - vertex2.y, vertex1.z - vertex2.z, vertex1.U - vertex2.U, vertex1.V - vertex2.V, vertex1.S - vertex2.S, vertex1.T - vertex2.T)
    End Operator
    ''' <summary>
    ''' Shows only the texture coordinates, not the position.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("U:{0},V:{1},S:{2},T{3}", _UV.x, _UV.y, _ST.x, _ST.y)
    End Function

End Class


#End Region

#End Region

End Namespace
