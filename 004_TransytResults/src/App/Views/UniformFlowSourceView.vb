' Draws a uniform flow source attached to a link: a small disc set off to one side, a line back to
' the link with an arrowhead on the link, and two labels with the hourly flow and the source name.
' ComputeLayout turns the source's stored position, a fraction of the link's whole line, into a
' segment, base point and directions. It caches these in fields that Draw and
' UpdateCollisionBounds read. A left-button drag projects the pointer onto that segment, writes a
' new fraction back to the source and rebuilds the link. GetDescription builds a text summary,
' replaced by validation issues in the error overlay mode.
Imports App.Utilities
Imports ArrowStyling
Imports DiagramRendering

Namespace App.Views
Public Class UniformFlowSourceView
    Inherits DiagramElement

#Region "Parent Object (Link)"

    Private _parentLink As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink
    Public Overrides ReadOnly Property Parent As DiagramRendering.DiagramElement
        Get
            Return _parentLink
        End Get
    End Property
    Public ReadOnly Property ParentLink As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink
        Get
            Return Me._parentLink
        End Get
    End Property

#End Region

#Region "Netcon Data"

    Private _netconData As TransytNetconView
    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return Me._netconData
        End Get
    End Property
    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return _netconData
        End Get
    End Property

#End Region

#Region "Diagram Object"

    Public ReadOnly Property UniformFlowSource As TransytDiagram.LinkSourceNode
        Get
            Return Me._diagramObject
        End Get
    End Property

#End Region

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink, ByVal uniformFlowSourceIn As TransytDiagram.LinkSourceNode)

        MyBase.New(netconDataIn, uniformFlowSourceIn)

        Me._parentLink = parentIn
        Me._netconData = netconDataIn

        ' Link this view to its data
        CollisionObject.AddShape(Me._boundingCircle)

    End Sub

    Protected Overrides Sub ClearReferences()
        Me._parentLink = Nothing
        Me._netconData = Nothing
        Me._segment = Nothing
    End Sub

    ''' <summary>
    ''' This is the segment chosen by the last ComputeLayout. OnDrag does nothing while it is
    ''' Nothing, and ClearReferences resets it.
    ''' </summary>
    Private _segment As DiagramNodes.Segment
    ''' <summary>
    ''' Distance of the disc centre from the link along the segment's perpendicular, and the disc
    ''' radius, which is also the hit-circle radius.
    ''' </summary>
    Private _arrowLength As Double = 5
    Private _circleRadius As Double = 0.4
    ''' <summary>
    ''' These are layout results cached by ComputeLayout. They start at the origin and keep their
    ''' last values when no segment is found at the source's position.
    ''' </summary>
    Dim _direction As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    Dim _perpendicular As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    Dim _basePosition As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    Dim _circleCentre As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)

    Dim _arrowHeadLeft As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    Dim _arrowHeadRight As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    Dim _boundingCircle As New BoundingCircle

    Public Overrides Sub OnDrag(previousPick As PickInput, currentPick As PickInput)
        If Me.HitSelected And currentPick.Button = MouseButtons.Left Then
            If Me._segment IsNot Nothing Then
                Dim bendStartPosition = Me._segment.StartBend.Position.Value
                Dim bendEndPosition = Me._segment.EndBend.Position.Value
                Dim intersectPositionRelative = App.Geometry.PolylineGeometry.ProjectPointOntoLine(currentPick.IntersectPoint, bendStartPosition, bendEndPosition) - bendStartPosition

                ' The proportion is taken on whichever of x or y changes more along the segment,
                ' so a vertical segment never divides by its zero x extent. Example: segment (0,0)
                ' to (0,10) with the pointer projected to (0,4) uses y, giving 4 / 10 = 0.4.
                Dim proportionOfLineLength As Double = 0
                Dim vectorAlongLine = bendEndPosition - bendStartPosition
                If (vectorAlongLine.x * vectorAlongLine.x < vectorAlongLine.y * vectorAlongLine.y) Then
                    proportionOfLineLength = intersectPositionRelative.y / (vectorAlongLine.y)
                Else
                    proportionOfLineLength = intersectPositionRelative.x / vectorAlongLine.x
                End If
                ' Converts to a fraction of the whole line: distance into the segment plus the
                ' start bend's distance along the line, divided by the line's graphical length.
                ' Continuing the example, a segment starting 20 along a 50-long line gives (20 +
                ' 4) / 50 = 0.48, then clamped to 0 to 1.
                Dim positionAlongLine As Double = proportionOfLineLength * vectorAlongLine.Length()
                ' Don't bother checking for nearby bends
                Dim newProportion As Double = (Me._segment.StartBend.PositionAlongLine + positionAlongLine) / Me._segment.ParentLine.GraphicalLength
                If (newProportion > 1) Then newProportion = 1
                If (newProportion < 0) Then newProportion = 0
                Me.UniformFlowSource.Position = newProportion
                Me.ParentLink.link.Rebuild()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the centre cached by the last ComputeLayout, so the hit circle follows the drawn disc
    ''' only after layout has run.
    ''' </summary>
    Protected Overrides Sub UpdateCollisionBounds()
        Me._boundingCircle.sphereCenter = _circleCentre
        Me._boundingCircle.Radius = Me._circleRadius
        Me.CollisionObject.RecalculateBounds()
    End Sub

    Private _labelSide As Integer
    Private _labelAngle As Double
    Protected Overrides Sub ComputeLayout()
        ' Position is a fraction of the whole line. GetSegmentAt finds the segment containing it,
        ' and GetPositionAt in ExtendBoth mode gives the point on that segment.
        Me._segment = Me.ParentLink.link.line.GetSegmentAt(Me.UniformFlowSource.Position)
        If (Me._segment IsNot Nothing) Then
            Me._basePosition = Me._segment.GetPositionAt(Me.UniformFlowSource.Position, DiagramNodes.PositionMode.ExtendBoth).Position
            Me._direction = Me._segment.VectorDirection
            Me._perpendicular = Me._segment.VectorPerpendicular
            ' Example: base at the origin, direction (1,0,0) and perpendicular (0,1,0) give disc
            ' centre (0,5,0) and arrowhead points (0.5,1.5,0) and (-0.5,1.5,0). The drawn V has
            ' its point on the link and opens toward the disc.
            Me._circleCentre = _basePosition + Me._perpendicular * Me._arrowLength
            Dim sideScale As Double = 1.5
            Dim alongScale As Double = 0.5
            Me._arrowHeadLeft = Me._basePosition + (Me._perpendicular * sideScale + Me._direction * alongScale)
            Me._arrowHeadRight = Me._basePosition + (Me._perpendicular * sideScale - Me._direction * alongScale)

            ' SignedAngleX measures the direction against the y axis in radians; Draw converts it
            ' to degrees.
            Me._labelAngle = Me._direction.SignedAngleX(New Framework.GenericClasses.Geometry.Vector3D(0, 1, 0))
            ' When Camera.IsFacing is true for the direction, the label is turned half a turn and
            ' moved to the other side.
            If Me.NetconData.Camera.IsFacing(Me._direction) Then
                _labelSide = -1
                _labelAngle += Math.PI
            Else
                _labelSide = 1
            End If

        End If
    End Sub

    Protected Overrides Sub Draw()
        Dim foreColour As Colour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        If Me.HasState(1) Then
            foreColour = foreColour.BlendWithWhite()
        End If
        ' This check comes after the HasState(1) blend, so when both hold, red wins.
        If Me.HasState(0) Then
            foreColour = New Colour(255, 0, 0)
        End If

        foreColour.ApplyGlColorWithAlpha(1.0)

        BendArrowRenderer.DrawDiscWithOutline(Me._circleCentre, Me._circleRadius, 10)
        ' Three lines all start at the base point: one to the disc centre and one to each
        ' arrowhead point.
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)

        OpenGL.GL.GLVertex3d(_basePosition.x, _basePosition.y, _basePosition.z)
        OpenGL.GL.GLVertex3d(_circleCentre.x, _circleCentre.y, _circleCentre.z)
        OpenGL.GL.GLVertex3d(_basePosition.x, _basePosition.y, _basePosition.z)
        OpenGL.GL.GLVertex3d(_arrowHeadLeft.x, _arrowHeadLeft.y, _arrowHeadLeft.z)
        OpenGL.GL.GLVertex3d(_basePosition.x, _basePosition.y, _basePosition.z)
        OpenGL.GL.GLVertex3d(_arrowHeadRight.x, _arrowHeadRight.y, _arrowHeadRight.z)

        OpenGL.GL.GLEnd()

        ' Label frame: origin at the disc centre, rotated to the label angle less 90 degrees,
        ' scaled by 3 in x and y, then shifted 0.3 toward the label side. The inner push and pop
        ' keep that shift, so the flow sits 0.3 out and the name 1.2 out.
        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(_circleCentre.x, _circleCentre.y, _circleCentre.z)
        OpenGL.GL.GLRotated(_labelAngle * 180 / Math.PI - 90, 0, 0, 1)
        OpenGL.GL.GLScalef(3, 3, 1)
        OpenGL.GL.GLTranslated(0, 0.3 * _labelSide, 0)
        OpenGL.GL.GLPushMatrix()
        ' This is the hourly total PCU flow for the current time segment, rounded to a whole
        ' number. Math.Round rounds halves to even by default, so 12.5 prints as 12.
        Dim startOrCap = Math.Round(Me.UniformFlowSource.xDataNodeItemSource.getFlowsObj(Me.DiagramObject.DiagramData.DataFile.TimeSegmentManager.CurrentTimeSegment).TotalFlowPCU.Value.hour, 0)
        Me.NetconData.OpenGLView.FontNormal.Print(CStr(startOrCap) & "", 0, -_labelSide)
        OpenGL.GL.GLPopMatrix()
        OpenGL.GL.GLTranslated(0, 0.9 * _labelSide, 0)
        ' Concatenating with "" turns a Nothing name into an empty string before printing.
        Me.NetconData.OpenGLView.FontNormal.Print(CStr(Me.UniformFlowSource.Name & ""), 0, -_labelSide)
        OpenGL.GL.GLPopMatrix()
    End Sub

    Protected Overrides Sub Update()
        'Nothing to do
    End Sub

    ''' <summary>
    ''' The text is a title, a blank line, the name, then TotalFlow for the current time segment,
    ''' with no newline after the flow.
    ''' </summary>
    Public Overrides Function GetDescription(Optional item As DiagramRendering.DiagramElement = Nothing) As String
        Dim description As String = ""

        description &= Localisation.Translator.Translate("Uniform Flow Source") + vbNewLine
        description &= vbNewLine

        description &= String.Format(Localisation.Translator.Translate("Name: {0}"), Me.UniformFlowSource.Name) + vbNewLine

        description += String.Format(Localisation.Translator.Translate("Flow: {0}"), Me.UniformFlowSource.xDataNodeItemSource.getFlowsObj(Me.DiagramObject.DiagramData.DataFile.TimeSegmentManager.CurrentTimeSegment).TotalFlow.Value)

        ' In the error overlay mode, any non-empty validation text replaces the whole description
        ' rather than being appended to it.
        If Me.NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = TransytResults.OverlayBoxOption.OverlayBoxType.ErrorOverlay Then
            Dim issues As String = Validation.Reporting.ValidationIssueFormatter.FormatIssues(Me.NetconData.DataFile.Validator.GetIssuesForNode(Me.UniformFlowSource.XDataNodeItem))
            If issues <> "" Then
                description = issues
            End If
        End If

        Return description
    End Function

End Class
End Namespace
