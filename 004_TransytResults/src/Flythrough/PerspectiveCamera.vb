Imports Framework.GenericClasses.Geometry
Imports DiagramRendering

Namespace Flythrough
Friend Class PerspectiveCamera
    Inherits CameraControllerBase

    Private netconDataValue As NetconDataBase = Nothing

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return netconDataValue
        End Get
    End Property

    Public Overrides Property Position As Vector3D

    Public Overrides Property LookAt As Vector3D

    Public Sub New(netconDataIn As NetconDataBase)
        MyBase.New(netconDataIn)
        netconDataValue = netconDataIn
        ResetView()
    End Sub

    Public Overrides Sub ResetView()
        upVector = New Vector3D(0, 0, 1)
        LookAt = New Vector3D(0, 1, -1)
        Position = New Vector3D(0, -100, 100)
    End Sub

    Public Overrides Sub FitToBounds(corner1 As Vector3D, corner2 As Vector3D, factor As Double)
    End Sub

    ''' <summary>
    ''' The controls the "3D Controls" help window lists: the middle button moves the camera over the
    ''' ground, or with Shift held turns the view about the camera; the wheel zooms along the view.
    ''' </summary>
    Public Overrides Sub OnMove(previousInput As ArrowStyling.PickInput, currentInput As ArrowStyling.PickInput)
        If currentInput.Button = MouseButtons.Middle Then
            Dim dx As Double = currentInput.ScreenPosition.x - previousInput.ScreenPosition.x
            Dim dy As Double = currentInput.ScreenPosition.y - previousInput.ScreenPosition.y
            If System.Windows.Forms.Control.ModifierKeys = Keys.Shift Then
                Dim angle As Double = -dx / 200.0
                LookAt = New Vector3D(LookAt.x * Math.Cos(angle) - LookAt.y * Math.Sin(angle), LookAt.x * Math.Sin(angle) + LookAt.y * Math.Cos(angle), LookAt.z + dy / 200.0)
            Else
                Position = Position + (previousInput.IntersectPoint - currentInput.IntersectPoint)
            End If
        End If
    End Sub

    Public Overrides Sub OnDragOver(previousInput As ArrowStyling.PickInput, currentInput As ArrowStyling.PickInput)
        Position = Position + LookAt.Normalized() * (currentInput.Delta / 12.0)
    End Sub

    ''' <summary>
    ''' The arrow keys move the camera over the ground, along and across the view; Page Up and Page
    ''' Down raise and lower it.
    ''' </summary>
    Public Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
        Dim ahead As New Vector3D(LookAt.x, LookAt.y, 0)
        If ahead.Length() > 0 Then ahead = ahead.Normalized()
        Dim across As Vector3D = ahead.Cross(upVector)
        Select Case e.KeyCode
            Case Keys.Up : Position = Position + ahead
            Case Keys.Down : Position = Position - ahead
            Case Keys.Right : Position = Position + across
            Case Keys.Left : Position = Position - across
            Case Keys.PageUp : Position = Position + upVector
            Case Keys.PageDown : Position = Position - upVector
        End Select
    End Sub
End Class
End Namespace
