' Implements a top-down map camera that pans in the x-y plane and zooms by changing height, driven
' by arrow and page keys, mouse drags and the DragOver delta. Construction resets the view and
' registers a pan mode and a zoom mode with NetconModes, and Dispose removes the same two modes
' again. Each zoom path clamps the height to at least 5. FitToBounds centres the camera over a box
' and scales its height by how much of that box the current view shows.
Imports Framework.GenericClasses.Geometry
Imports DiagramRendering
Imports App.Modes
Imports App.Geometry
Imports ArrowStyling
Imports FrameworkNetcon

Namespace Flythrough
Friend Class FlythroughCamera
    Inherits CameraControllerBase

    Private netconDataValue As NetconDataBase = Nothing

#Region "Properties"

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return netconDataValue
        End Get
    End Property

    Public Overrides Property Position As Vector3D

    Public Overrides Property LookAt As Vector3D

#End Region

#Region "Construction / Dispose"

    Private panMode As ButtonMode
    Private zoomMode As ButtonMode

    Public Sub New(netconDataIn As NetconDataBase)
        MyBase.New(netconDataIn)
        ' The field is set before the modes are built because NetconData, which reads it, supplies
        ' the owner form's pan and zoom buttons.
        netconDataValue = netconDataIn
        panMode = New ButtonMode("CAMERA_PAN", New List(Of String) From {NetconData.OwnerForm.cmdPan.Name}, Level.Segment, Cursors.Hand)
        zoomMode = New ButtonMode("CAMERA_ZOOM", New List(Of String) From {NetconData.OwnerForm.cmdZoom.Name}, Level.Segment, ButtonMode.CursorFromImage(FrameworkNetcon.Resources.pic_Zoom))

        ' ResetView replaces the base default up vector with +y and looks along -z from height 1
        ' over the origin, a height from which the view can be fitted.
        Is3D = False
        ResetView()
        netconDataIn.NetconModes.RegisterMode(panMode)
        netconDataIn.NetconModes.RegisterMode(zoomMode)

    End Sub

    Public Overrides Sub ResetView()
        upVector = New Vector3D( _
           0,
           1,
           0)
        LookAt = New Vector3D( _
                   0,
                   0,
                   -1)
        Position = New Vector3D( _
                  0,
                  0,
                  1)
    End Sub

    Public Overrides Sub Dispose()
        NetconData.NetconModes.RemoveMode(panMode)
        NetconData.NetconModes.RemoveMode(zoomMode)
        MyBase.Dispose()
    End Sub

#End Region

    Public Overrides Sub FitToBounds(corner1 As Vector3D, corner2 As Vector3D, factor As Double)
        ' Pick rays through screen corners (0,0) and (GLWidth,GLHeight) are projected by
        ' ProjectToZPlane to find what the view shows now, before Position moves.
        Dim glWidth As Integer = NetconData.OpenGLView.OpenGLSurface.GLWidth
        Dim glHeight As Integer = NetconData.OpenGLView.OpenGLSurface.GLHeight
        Dim screenCorner1 As Vector3D = IntersectionTests.ProjectToZPlane(IntersectionTests.GetPickRay(New Vector3D(0, 0, 0)))
        Dim screenCorner2 As Vector3D = IntersectionTests.ProjectToZPlane(IntersectionTests.GetPickRay(New Vector3D(glWidth, glHeight, 0)))
        Dim viewCentre As Vector3D = (screenCorner2 - screenCorner1) / 2 + screenCorner1
        Dim boundsCentre As Vector3D = (corner2 - corner1) / 2 + corner1
        boundsCentre.z = 0
        viewCentre.z = 0
        ' Shifts the camera in x and y by the gap between box centre and view centre, leaving
        ' height untouched at this step.
        Position = Position + (boundsCentre - viewCentre)
        Dim boundsMin As New Vector3D(Math.Min(corner1.x, corner2.x), Math.Min(corner1.y, corner2.y), 0)
        Dim boundsMax As New Vector3D(Math.Max(corner1.x, corner2.x), Math.Max(corner1.y, corner2.y), 0)
        Dim viewMin As New Vector3D(Math.Min(screenCorner1.x, screenCorner2.x), Math.Min(screenCorner1.y, screenCorner2.y), 0)
        Dim viewMax As New Vector3D(Math.Max(screenCorner1.x, screenCorner2.x), Math.Max(screenCorner1.y, screenCorner2.y), 0)
        ' Per-axis ratio of box size to visible size; the larger one sets the height. For example,
        ' a 100×50 box in a 200×200 view gives 0.5 and 0.25, so height 100 becomes 100 × 0.5 × 1.2
        ' × factor = 60 with factor 1.
        Dim ratio As Vector3D = (boundsMax - boundsMin) / (viewMax - viewMin)
        Dim num As Double = Math.Max(ratio.x, ratio.y)
        Position.z = Position.z * num * 1.2 * factor
        If Position.z < 5 Then
            Position.z = 5
        End If
    End Sub

    Public Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
        ' Arrow keys step one unit along the up vector or sideways along up × LookAt, and only
        ' while KeyboardEnabled; Home, PageUp and PageDown work regardless.
        If Me.KeyboardEnabled Then
            If e.KeyCode = Keys.Up Then
                Me.Position = Me.Position + Me.upVector
            End If
            If e.KeyCode = Keys.Down Then
                Me.Position = Me.Position - Me.upVector
            End If
            If e.KeyCode = Keys.Left Then
                Me.Position = Me.Position + Me.upVector.Cross(Me.LookAt)
            End If
            If e.KeyCode = Keys.Right Then
                Me.Position = Me.Position - Me.upVector.Cross(Me.LookAt)
            End If
        End If
        If e.KeyCode = Keys.Home Then
            Me.FitToViewBounds()
        End If
        If e.KeyCode = Keys.PageUp Then
            ' PageUp lowers the camera by one unit and PageDown raises it by one; both clamp at
            ' height 5.
            Me.Position = Me.Position + New Vector3D(0.0, 0.0, 1.0) * -1
            If Me.Position.z < 5.0 Then
                Me.Position.z = 5.0
            End If
        End If
        If e.KeyCode = Keys.PageDown Then
            Me.Position = Me.Position + New Vector3D(0.0, 0.0, 1.0) * 1
            If Me.Position.z < 5.0 Then
                Me.Position.z = 5.0
            End If
        End If
    End Sub

    Public Overrides Sub OnDragStart(previousInput As PickInput, currentInput As PickInput)
        ' Starting a drag with the right button leaves the pan or zoom mode and returns to the
        ' default mode.
        If currentInput.Button = System.Windows.Forms.MouseButtons.Right Then
            If NetconData.NetconModes.CurrentMode.EnumName = Me.panMode.EnumName Then
                NetconData.NetconModes.ApplyDefaultMode()
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = Me.zoomMode.EnumName Then
                NetconData.NetconModes.ApplyDefaultMode()
            End If
        End If
    End Sub

    Public Overrides Sub OnMove(previousInput As PickInput, currentInput As PickInput)
        ' Pan moves the camera by the previous minus the current pick point, so the scene point
        ' under the cursor follows it.
        If currentInput.Button = System.Windows.Forms.MouseButtons.Left And NetconData.NetconModes.CurrentMode.EnumName = panMode.EnumName Then
            Me.Position = Me.Position + (previousInput.IntersectPoint - currentInput.IntersectPoint)
        End If
        If currentInput.Button = System.Windows.Forms.MouseButtons.Left And NetconData.NetconModes.CurrentMode.EnumName = zoomMode.EnumName Then
            ' Zoom changes height by the screen y movement, one unit per pixel.
            Me.Position = Me.Position + New Vector3D(0.0, 0.0, 1.0) * (currentInput.ScreenPosition.y - previousInput.ScreenPosition.y)
            If Me.Position.z < 5.0 Then
                Me.Position.z = 5.0
            End If
        End If
        ' The middle button pans in any mode.
        If currentInput.Button = MouseButtons.Middle Then
            Me.Position = Me.Position + (previousInput.IntersectPoint - currentInput.IntersectPoint)
        End If
    End Sub

    Public Overrides Sub OnDragOver(previousInput As PickInput, currentInput As PickInput)
        ' The step scales with height, so zoom is proportional: at height 300 a delta of 120
        ' lowers it by 120 × 300 / 1500 = 24, to 276.
        Me.Position = Me.Position + New Vector3D(0.0, 0.0, 1.0) * (-currentInput.Delta * (Me.Position.z / 1500.0))
        If Me.Position.z < 5.0 Then
            Me.Position.z = 5.0
        End If
    End Sub

End Class
End Namespace
