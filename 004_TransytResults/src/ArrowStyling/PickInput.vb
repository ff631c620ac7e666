' Captures one pointer event as a screen position, a mouse button and a wheel delta, then works
' out its world-space data. Each constructor sets the screen position with z = 0 and then calls
' UpdateWorldPosition. That method flips Y against the screen height, asks
' App.Geometry.IntersectionTests.GetPickRay for a ray from the flipped point, and projects that
' ray with ProjectToZPlane. The three values are computed in that order because each one feeds the
' next.
Namespace ArrowStyling
Public Class PickInput

#Region "Properties - Screen"
    Private _screenPosition As New Framework.GenericClasses.Geometry.Vector3D
    Public ReadOnly Property ScreenPosition() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _screenPosition
        End Get
    End Property
#End Region

#Region "Properties - World"
    Private _worldPosition As New Framework.GenericClasses.Geometry.Vector3D
    Public ReadOnly Property WorldPosition() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _worldPosition
        End Get
    End Property

    ''' <summary>
    ''' Placeholder ray made from two zero vectors; UpdateWorldPosition replaces it, and only the
    ''' parameterless constructor leaves it in place.
    ''' </summary>
    Private _ray As New App.Graphics.Ray(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0), New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0), App.Graphics.Ray.RayType.FromDirection)
    Public ReadOnly Property Ray() As App.Graphics.Ray
        Get
            Return _ray
        End Get
    End Property

    Private _intersectPoint As New Framework.GenericClasses.Geometry.Vector3D
    Public ReadOnly Property IntersectPoint() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _intersectPoint
        End Get
    End Property
#End Region

#Region "Properties - Esential info"
    Private _button As Windows.Forms.MouseButtons
    Public ReadOnly Property Button() As Windows.Forms.MouseButtons
        Get
            Return _button
        End Get
    End Property

    Private _delta As Integer = 0
    Public ReadOnly Property Delta As Integer
        Get
            Return _delta
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns a new vector and leaves the input untouched; for example, (10, 30, 0) with a height
    ''' of 600 becomes (10, 570, 0), so a top-down Y becomes a bottom-up one.
    ''' </summary>
    Public Function FlipY(ByVal position As Framework.GenericClasses.Geometry.Vector3D, ByVal screenHeight As Integer) As Framework.GenericClasses.Geometry.Vector3D
        Return New Framework.GenericClasses.Geometry.Vector3D(position.x, screenHeight - position.y, position.z)
    End Function

    ''' <summary>
    ''' Call this again with the current height whenever the screen height changes, since all three
    ''' derived values depend on it and on the stored screen position.
    ''' </summary>
    Public Sub UpdateWorldPosition(ByVal screenHeight As Integer)
        _worldPosition = FlipY(_screenPosition, screenHeight)
        _ray = App.Geometry.IntersectionTests.GetPickRay(_worldPosition)
        _intersectPoint = App.Geometry.IntersectionTests.ProjectToZPlane(_ray)
    End Sub

#Region "Constructors"
    ''' <summary>
    ''' Button and wheel delta are copied straight from the event.
    ''' </summary>
    Public Sub New(ByVal e As Windows.Forms.MouseEventArgs, ByVal screenHeightIn As Integer)
        _button = e.Button
        _delta = e.Delta
        _screenPosition = New Framework.GenericClasses.Geometry.Vector3D(e.X, e.Y, 0)
        UpdateWorldPosition(screenHeightIn)
    End Sub

    ''' <summary>
    ''' Used where there is no mouse event; it reports a left-button press with zero delta.
    ''' </summary>
    Public Sub New(ByVal positionIn As Drawing.Point, ByVal screenHeightIn As Integer) ' For screen or world display in form.location format
        _button = Windows.Forms.MouseButtons.Left
        _delta = 0
        _screenPosition = New Framework.GenericClasses.Geometry.Vector3D(positionIn.X, positionIn.Y, 0)
        UpdateWorldPosition(screenHeightIn)
    End Sub

    Public Sub New(ByVal positionIn As Drawing.Point, ByVal buttonIn As Windows.Forms.MouseButtons, ByVal screenHeightIn As Integer) ' For screen or world display in form.location format
        _button = buttonIn
        _delta = 0
        _screenPosition = New Framework.GenericClasses.Geometry.Vector3D(positionIn.X, positionIn.Y, 0)
        UpdateWorldPosition(screenHeightIn)
    End Sub

    ''' <summary>
    ''' Leaves Button at MouseButtons.None, Delta at 0 and the ray as its zero placeholder, and
    ''' works out no world values.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

End Class
End Namespace
