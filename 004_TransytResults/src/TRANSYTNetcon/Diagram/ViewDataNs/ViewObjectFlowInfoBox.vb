' Base for a box of flow arrows anchored at a local location. The constructor makes one arrow view
' per model arrow. A subclass's Draw calls LayoutArrows with a base frame, which sets the shared
' sizes, places _arrowFrame off to one side of the base, stacks the visible arrows by angle and
' renders each one. Arrows read _arrowFrame and the size fields while drawing, so these public
' fields are state shared with ViewObjectFlowInfoArrow. ClearReferences disposes every arrow
' before dropping the list.
Imports DiagramRendering
Imports Framework.GenericClasses.Geometry

Namespace TRANSYTNetcon.Diagram.ViewDataNs
    Public MustInherit Class ViewObjectFlowInfoBox
        Inherits DiagramElement
#Region "Fields"
        Protected _netconData As App.Views.TransytNetconView = Nothing
        Protected _parentLocation As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLocalLocation = Nothing
        Protected _diagramObject As DiagramModel.FlowInfoBox = Nothing
#End Region
#Region "ViewObjects"
        Protected _arrows As New List(Of ViewObjectFlowInfoArrow)
#End Region
        ''' <summary>
        ''' Nothing until the first LayoutArrows call. Arrows read its position, direction and
        ''' perpendicular in their Draw.
        ''' </summary>
        Public _arrowFrame As DiagramNodes.LineFrame = Nothing

        Public BoxWidth As Double
        Public BoxDepth As Double
        Public ArrowLength As Double
        Public ArrowHeadSize As Double
        Public ArrowWidth As Double
        Public BoxMargin As Double
        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return _parentLocation
            End Get

        End Property
        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property
#Region "Manage Framework Class Instances Protected Overrides Sub"
        Protected Overrides Sub UpdateCollisionBounds()

        End Sub

#End Region
#Region "Manage Framework Class Instances Protected Overrides Sub"
        Public Sub New(netconDataIn As App.Views.TransytNetconView, parentIn As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLocalLocation, ByVal diagramObjectIn As DiagramModel.FlowInfoBox)
            MyBase.New(netconDataIn, diagramObjectIn)
            _netconData = netconDataIn
            _parentLocation = parentIn
            _diagramObject = diagramObjectIn

            For Each flowInfoArrow As DiagramModel.FlowInfoArrow In _diagramObject.FlowInfoArrows
                _arrows.Add(New ViewObjectFlowInfoArrow(_netconData, Me, flowInfoArrow))
            Next

            UpdateCollisionBounds()

        End Sub
        Protected Overrides Sub ClearReferences()
            For Each flowInfoArrow As ViewObjectFlowInfoArrow In _arrows
                flowInfoArrow.Dispose()
            Next
            _netconData = Nothing
            _parentLocation = Nothing
            _diagramObject = Nothing
            _arrows = Nothing

        End Sub

        Protected Overrides Sub Draw()
            MyBase.Draw()
        End Sub
        Protected Sub LayoutArrows(updateLayout As Boolean, baseFrame As DiagramNodes.LineFrame)
            Dim listVOFlowInfoArrows As List(Of ViewObjectFlowInfoArrow) = _arrows
            Dim flowArrowSpace As Double = 2.9

            Dim directionVector As Vector3D = baseFrame.PerpendicularVector


            ' Fixed sizes, written on every call and read by each arrow's Draw.
            ArrowLength = flowArrowSpace
            ArrowHeadSize = 1.45
            ArrowWidth = flowArrowSpace
            BoxWidth = 11.6

            Dim oneArrowOffset As Double = ArrowLength + ArrowWidth
            Dim arrowCount As Integer = 0
            For Each flowInfoArrow As ViewObjectFlowInfoArrow In listVOFlowInfoArrows
                If flowInfoArrow.FlowInfoArrow.Visible = True Then arrowCount += 1
            Next
            ' The frame sits one slot past the last visible arrow. Example: 3 visible arrows give
            ' 5.8 × 4 = 23.2.
            Dim thisArrowOffset As Double = oneArrowOffset * (arrowCount + 1)

            Dim vectorBoxCentreOffset As Vector3D = Nothing
            ' LocationSize widens the gap from the location. With LocationSize 4, zoomScale is 9,
            ' and the frame moves 32.2 along the negative perpendicular and 2 back along the base
            ' direction.
            Dim zoomScale As Double = 5.0 + _netconData.DiagramDataTransyt.GraphicsOptionsFileTransyt.LocationSize.Value

            vectorBoxCentreOffset = directionVector * (-thisArrowOffset - zoomScale)
            vectorBoxCentreOffset = vectorBoxCentreOffset + baseFrame.DirectionVector * -0.5 * _netconData.DiagramDataTransyt.GraphicsOptionsFileTransyt.LocationSize.Value

            _arrowFrame = New DiagramNodes.LineFrame(baseFrame.Position + vectorBoxCentreOffset, baseFrame.DirectionVector, directionVector)


            Dim cumulativeOffset As Double = 0
            ' Keyed by signed angle from the base direction. Two arrows at the same angle make Add
            ' throw ArgumentException.
            Dim flowInfoArrowDict As New Dictionary(Of Double, ViewObjectFlowInfoArrow)
            For Each flowInfoArrow As ViewObjectFlowInfoArrow In listVOFlowInfoArrows
                Dim relativeAngle As Double = flowInfoArrow.FlowInfoArrow.Direction.SignedAngle(baseFrame.DirectionVector)
                flowInfoArrowDict.Add(relativeAngle, flowInfoArrow)
            Next

            ' Arrows are taken in ascending angle order. Visible arrows get offsets 5.8, 11.6,
            ' 17.4 and so on, and hidden ones get 0. Continuing the example, the third arrow ends
            ' 14.8 from the base, which is oneArrowOffset plus zoomScale.
            For Each flowInfoArrow As ViewObjectFlowInfoArrow In flowInfoArrowDict.OrderBy(Function(d) d.Key).Select(Function(kp) kp.Value)
                If flowInfoArrow.FlowInfoArrow.Visible = True Then
                    cumulativeOffset += oneArrowOffset
                    flowInfoArrow.VerticalOffset = cumulativeOffset
                Else
                    flowInfoArrow.VerticalOffset = 0
                End If
                ' Rendering happens here, so laying out also draws. Render skips hidden arrows.
                flowInfoArrow.Render()
            Next

        End Sub


#End Region


    End Class
End Namespace
