Imports Framework.GenericClasses.Geometry

Namespace FrameworkGui.Controls.StageSequenceDiagram
''' <summary>
''' The outline of one end of a link, traffic stream or connector in the stage sequence diagram.
''' It holds four points in network coordinates, in order along the outline, and the corners of
''' the drawing area they are mapped into.
''' </summary>
Public Class SegmentBounds
    Public ReadOnly FirstPoint As Vector3D
    Public ReadOnly SecondPoint As Vector3D
    Public ReadOnly ThirdPoint As Vector3D
    Public ReadOnly FourthPoint As Vector3D
    Public ReadOnly TopLeft As Vector3D
    Public ReadOnly BottomRight As Vector3D

    Public Sub New(ByVal firstPointIn As Vector3D, ByVal secondPointIn As Vector3D, ByVal thirdPointIn As Vector3D, ByVal fourthPointIn As Vector3D, ByVal topLeftIn As Vector3D, ByVal bottomRightIn As Vector3D)
        FirstPoint = firstPointIn
        SecondPoint = secondPointIn
        ThirdPoint = thirdPointIn
        FourthPoint = fourthPointIn
        TopLeft = topLeftIn
        BottomRight = bottomRightIn
    End Sub
End Class
End Namespace
