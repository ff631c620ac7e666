' Base for renderers that draw a whole series onto a Graphics surface using the Origin, Scale and
' Offset set on the renderer beforehand. Subclasses implement Draw and can call DrawArrow to mark
' a bar position with a white arrow pointing up or down.
Imports Framework.GenericClasses.Geometry

Namespace Graphing
Friend MustInherit Class PointRenderer
    ' Methods
    Public MustOverride Sub Draw(ByVal graphics As System.Drawing.Graphics, ByVal series As GraphSeries, ByVal position As Vector3D, ByVal width As Double)

    ''' <summary>
    ''' The arrow is centred on a bar of the given width whose left edge is at position.x. For Down,
    ''' the tip is 11 pixels below the start, and the head's back corners sit 6 pixels above the tip
    ''' and width/3 to either side. The shaft runs from the start to 6 pixels below it, overlapping
    ''' the head by one pixel. Example: width 12 at (0, 0) gives tip (6, 11), corners (2, 5) and
    ''' (10, 5), and a shaft pen of CInt(3) = 3. Up mirrors this vertically.
    ''' </summary>
    Protected Sub DrawArrow(ByVal graphics As Graphics, ByVal position As Vector3D, ByVal width As Double, ByVal direction As ArrowDirection)
        Dim start As Vector3D = (position + New Vector3D(width / 2, 0))
        Dim topMiddle As Vector3D = Nothing
        Dim backLeft As Vector3D = Nothing
        Dim backRight As Vector3D = Nothing
        Dim shaftEnd As Vector3D = Nothing

        Select Case direction
            Case ArrowDirection.Down
                topMiddle = (start + New Vector3D(0, 11))
                backLeft = (New Vector3D(topMiddle) + New Vector3D(-(width / 3), -6))
                backRight = (New Vector3D(topMiddle) + New Vector3D((width / 3), -6))
                shaftEnd = (New Vector3D(topMiddle) + New Vector3D(0, -5))

            Case ArrowDirection.Up ' up arrow
                topMiddle = (start + New Vector3D(0, -11))
                backLeft = (New Vector3D(topMiddle) + New Vector3D((width / 3), 6))
                backRight = (New Vector3D(topMiddle) + New Vector3D(-(width / 3), 6))
                shaftEnd = (New Vector3D(topMiddle) + New Vector3D(0, 5))
            ' Left and Right exist in the enum but are rejected here.
            Case Else
                Throw New Exception("This option is not supported")
        End Select

        Dim points As New List(Of PointF)
        points.Add(backLeft.getPoint)
        points.Add(topMiddle.getPoint)
        points.Add(backRight.getPoint)
        Using brush As New SolidBrush(Color.White)
            graphics.FillPolygon(brush, points.ToArray)
        End Using
        ' CInt rounds half to even, so width 10 gives a pen of 2 rather than 3.
        Using pen As New Pen(Color.White, CInt(width / 4))
            graphics.DrawLine(pen, start.getPoint, shaftEnd.getPoint)
        End Using
    End Sub

    ' Properties
    Public Property Origin As Vector3D
        Get
            Return Me._origin
        End Get
        Set(ByVal value As Vector3D)
            Me._origin = value
        End Set
    End Property


    Public Property Scale As Vector3D
        Get
            Return Me._scale
        End Get
        Set(ByVal value As Vector3D)
            Me._scale = value
        End Set
    End Property

    Public Property Offset As Vector3D
        Get
            Return Me._offset
        End Get
        Set(ByVal value As Vector3D)
            Me._offset = value
        End Set
    End Property

    Public Property MaxScale As Vector3D
        Get
            Return Me._maxScale
        End Get
        Set(ByVal value As Vector3D)
            Me._maxScale = value
        End Set
    End Property


    Private _origin As Vector3D
    Private _scale As Vector3D
    ''' <summary>
    ''' Offset defaults to the zero vector, while Origin, Scale and MaxScale stay Nothing until
    ''' assigned.
    ''' </summary>
    Private _offset As Vector3D = New Vector3D(0, 0, 0)
    Private _maxScale As Vector3D

    ' Nested Types
    Protected Enum ArrowDirection
        Left = 1
        Right = 2
        Down = 3
        Up = 4
    End Enum
End Class
End Namespace
