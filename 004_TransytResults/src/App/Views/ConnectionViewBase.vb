' Draws a connector between two diagram positions as a filled band with a direction arrow at its
' midpoint, and keeps a hit-test quad along it for picking. Subclasses supply the two ends through
' GetStartPosition and GetEndPosition, the attached node that picks the arrow shape, and the
' actions for data removal and the context menu. UpdateCollisionBounds caches both ends. Draw
' compares the current ends against those caches and rebuilds the quad when they differ. A right
' mouse release on a hit-selected connector opens the subclass's menu, and a visitor call removes
' the connection from its data.
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Framework.GenericClasses.Geometry
Imports Framework.GenericClasses
Imports App.Netcon
Imports BendContracts
Imports DiagramNodes
Imports DiagramRendering
Imports TransytDiagram
Imports Rendering
Imports ArrowStyling
Imports App.Utilities
Namespace App.Views
Friend MustInherit Class ConnectionViewBase
    Inherits DiagramElement
    Implements IItemVisitor


#Region "Netcon Data"

    ''' <summary>
    ''' Typed copy of the view data given to the constructor. NetconData and NetconDataTransyt both
    ''' return it, and ClearReferences sets it to Nothing.
    ''' </summary>
    Private _netconData As TransytNetconView
    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property
    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return Me._netconData
        End Get
    End Property

#End Region

#Region "Attached Link or Traffic Stream"

    Public MustOverride ReadOnly Property AttachedLinkOrTrafficStream As DiagramNode

#End Region

    Public Sub New(ByVal viewDataIn As TransytNetconView, _
                      ByVal diagramObject As DiagramNode)
        MyBase.New(viewDataIn, diagramObject)

        _netconData = viewDataIn

        ' Link this view to its data
        CollisionObject.AddShape(Me._boundingQuad)
        Me._valid = False

    End Sub

    Protected Overrides Sub ClearReferences()
        Me._netconData = Nothing
    End Sub

    ''' <summary>
    ''' Field initializers run after MyBase.New and before the rest of the constructor body, so this
    ''' quad already exists when the constructor registers it with CollisionObject.
    ''' </summary>
    Private _boundingQuad As New BoundingQuad


    Protected MustOverride Sub RemoveFromData()
    ''' <summary>
    ''' These are the ends seen at the last UpdateCollisionBounds. Draw compares against them to
    ''' decide whether the hit quad must be rebuilt.
    ''' </summary>
    Protected cachedStartPosition As Vector3D
    Protected cachedEndPosition As Vector3D
    ''' <summary>
    ''' Implemented in <see cref="LocalConnectionView.GetStartPosition"/>
    ''' </summary>
    Public MustOverride Function GetStartPosition() As Vector3D
    ''' <summary>
    ''' Implemented in <see cref="LocalConnectionView.GetEndPosition"/>
    ''' </summary>
    Public MustOverride Function GetEndPosition() As Vector3D
    Protected Overrides Sub UpdateCollisionBounds()
        Dim entryCentre As Vector3D = Me.GetStartPosition
        Me.cachedStartPosition = entryCentre
        Dim exitCentre As Vector3D = Me.GetEndPosition
        Me.cachedEndPosition = exitCentre

        ' The vector runs from the exit point to the entry point, so subtracting its unit vector
        ' from the entry moves toward the exit.
        Dim entryToExit As Vector3D = entryCentre - exitCentre
        Dim down As Vector3D = entryToExit.Cross(New Vector3D(0, 0, 1)).Normalized()
        Dim offset As Double = NetconDataTransyt.GraphicsOptionsTransyt.LineThickness

        ' Corners sit LineThickness either side of the line, pulled 6 units in from the entry end
        ' and 3 in from the exit end. Example: entry (0,0,0), exit (10,0,0) and thickness 1 give
        ' down (0,1,0) and corners (6,1), (6,-1), (7,-1), (7,1).
        _boundingQuad.Vertex0 = entryCentre + down * offset - entryToExit.Normalized() * 6
        _boundingQuad.Vertex1 = (entryCentre - down * offset) - entryToExit.Normalized() * 6
        _boundingQuad.Vertex2 = exitCentre - down * offset + entryToExit.Normalized() * 3
        _boundingQuad.Vertex3 = exitCentre + down * offset + entryToExit.Normalized() * 3
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub Draw()
        ' Nothing at all is drawn when the background option is BackgroundAndNumbersOnly.
        If (Me.NetconData.GraphicsOptions.OptShowBackground <> BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly) Then

            Dim startPos As Vector3D
            ' When IsEntry is False the ends are swapped, so band and arrow run from
            ' GetEndPosition toward GetStartPosition. Nothing and True keep the natural order.
            If Me.IsEntry Then
                startPos = Me.GetStartPosition()
            Else
                startPos = Me.GetEndPosition()
            End If
            ' The hit quad is rebuilt whenever a drawn end differs from the value cached at the
            ' last UpdateCollisionBounds.
            If (Not (startPos = Me.cachedStartPosition)) Then Me.UpdateCollisionBounds()

            Dim endPos As Vector3D
            If Me.IsEntry Then
                endPos = Me.GetEndPosition()
            Else
                endPos = Me.GetStartPosition()
            End If
            If (Not (endPos = Me.cachedEndPosition)) Then Me.UpdateCollisionBounds()

            ' The band is LocationConnectorWidth wide and centred on the line, with each corner
            ' half the width either side along the unit perpendicular.
            Dim bendWidth1 As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.LocationConnectorWidth.Value
            Dim connectorColour As Colour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.LocationConnectorColour.Value
            If (Me.HasState(1)) Then
                connectorColour = connectorColour.BlendWithWhite()
            End If
            connectorColour.ApplyGlColorWithAlpha(1)

            Dim down As Vector3D = (endPos - startPos).Cross(New Vector3D(0, 0, 1)).Normalized()
            Dim corner1 As Vector3D = endPos - (down * bendWidth1 / 2)
            Dim corner2 As Vector3D = startPos - (down * bendWidth1 / 2)
            Dim corner3 As Vector3D = startPos + (down * bendWidth1 / 2)
            Dim corner4 As Vector3D = endPos + (down * bendWidth1 / 2)
            GeometryRenderer.DrawQuad(corner1, corner2, corner3, corner4)
            GeometryRenderer.DrawLineLoop(corner1, corner2, corner3, corner4)

            ' IsEntry is Nothing unless a subclass overrides it. In that case a second pass flips
            ' both direction and perpendicular, drawing an opposed arrow on the same midpoint.
            Dim passCount As Integer = 1
            If Not Me.IsEntry.HasValue Then
                passCount = 2
            End If
            For num As Integer = 1 To passCount


                Dim bendWidth2 As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.LocationConnectorArrowSize.Value
                Dim along As Vector3D = (endPos - startPos).Normalized()

                If num = 2 Then
                    along = along * -1
                    down = down * -1
                End If

                Dim tipBase As Vector3D
                ' The pedestrian-crossing test runs before the wide-area type test, so it decides
                ' the shape when both could hold. Both of these shapes put the triangle's base
                ' half an arrow size past the midpoint.
                If (TypeOf Me.AttachedLinkOrTrafficStream Is TransytDiagram.PedestrianCrossingView) Then
                    bendWidth2 *= 0.75
                    ' this one is a sort of rounded shape
                    tipBase = ((endPos + startPos) / 2) + (along * bendWidth2 / 2)
                ElseIf TypeOf Me Is WideAreaConnectionView Then
                    bendWidth2 *= 1.5
                    tipBase = ((endPos + startPos) / 2) + (along * bendWidth2 / 2)
                Else
                    ' this one is a triangular point shape
                    tipBase = ((endPos + startPos) / 2) - (along * bendWidth2 * 3 / 2)
                End If


                ' Each pass draws a triangle whose tip lies three arrow sizes ahead of tipBase and
                ' whose wings sit one arrow size either side of the line.
                Dim wingA As Vector3D = tipBase + down * bendWidth2
                Dim wingB As Vector3D = tipBase - down * bendWidth2
                GeometryRenderer.DrawTriangle(tipBase + along * bendWidth2 * 3, wingB, wingA)
            Next

            ' When state 0 is set, a thick segment in the selection colour is drawn over the same
            ' two ends, after the band and arrows.
            If Me.HasState(0) Then
                BendArrowRenderer.DrawThickSegment(Me.SelectionColour, startPos, endPos, 2.0, Me.NetconData.Camera)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Nothing means no direction and gives the two-arrow drawing. LocalConnectionView overrides
    ''' this; WideAreaConnectionView keeps the default.
    ''' </summary>
    Protected Overridable ReadOnly Property IsEntry As Boolean?
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The visited item is ignored; any visit removes this connection from its data through the
    ''' subclass.
    ''' </summary>
    Public Sub Visit(ByVal item As DiagramElement) Implements IItemVisitor.Visit
        Me.RemoveFromData()
    End Sub

    Protected MustOverride Sub ShowContextMenu(ByVal pick As PickInput)

    Public Overrides Sub OnMouseUp(ByVal previousPick As PickInput, ByVal currentPick As PickInput)

        ' The menu opens only for a right-button release while the view is hit-selected.
        If currentPick.Button = MouseButtons.Right And Me.HitSelected Then
            Me.ShowContextMenu(currentPick)
        End If

    End Sub

End Class
End Namespace
