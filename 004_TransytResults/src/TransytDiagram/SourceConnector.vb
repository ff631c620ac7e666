' Holds the shared drawing logic for a connector that joins an upstream link or traffic stream to
' the item it feeds, as a primary and a secondary bend line framed by a Bézier curve. Subclasses
' supply the data node, the parent and ResolveSource, which fills the upstream fields. Before
' drawing, OnPreRaise recalculates both lines. On first use it lays bends along the curve if every
' stored bend sits at the origin. UpdateRouting then recomputes the curve ends from the current
' upstream and downstream geometry and shifts the bends by how far the curve moved.
' ResetBendsDense and ResetBendsSparse rewrite the stored bends at the origin, which triggers that
' fresh layout.
Namespace TransytDiagram
Public MustInherit Class SourceConnector
    Inherits DiagramNodes.DiagramNode
    ''' <summary>
    ''' At most one of these two is set by a subclass's ResolveSource. When both are Nothing the
    ''' connector is treated as having no upstream and is drawn as a straight stub.
    ''' </summary>
    Protected _upstreamLink As DiagramLink
    Protected _upstreamTrafficStream As TrafficstreamDiagramItem
    Public MustOverride ReadOnly Property xDataNodeItemSourceNetcon As TransytResults.ILinkGeometry
    Protected MustOverride Function GetUpstreamId() As String
    Protected MustOverride Function GetDownstreamId() As String
    Public MustOverride Sub ResolveSource()


    Public ReadOnly Property UpstreamLink As DiagramLink
        Get
            Return _upstreamLink
        End Get
    End Property
    Public ReadOnly Property UpstreamTrafficstream As TrafficstreamDiagramItem
        Get
            Return _upstreamTrafficStream
        End Get
    End Property

    ' Primary Line
    Protected _line As DiagramNodes.BendLine
    Public ReadOnly Property Line As DiagramNodes.BendLine
        Get
            Return _line
        End Get
    End Property

    ' Secondary Line
    Protected _secondaryLine As DiagramNodes.BendLine
    Public ReadOnly Property SecondaryLine As DiagramNodes.BendLine
        Get
            Return _secondaryLine
        End Get
    End Property

    Public Overridable ReadOnly Property Index As String
        Get
            Dim indexAttribute As Core.IAttributeValue = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(XDataNodeItem, "@Index")
            If indexAttribute IsNot Nothing Then
                Return CStr(CType(indexAttribute, DataTypes.IntValueField).Value)
            End If
            Dim idNode As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(XDataNodeItem, "ID")
            If idNode IsNot Nothing Then
                Return CType(idNode, Framework.DataModel.Types.MetaString).Value
            End If
            Throw New Exception
        End Get
    End Property

    ''' <summary>
    ''' True only when every bend of both lines was at (0,0,0) at construction, which is the state
    ''' ResetBends leaves. It makes the next OnPreRaise run LayoutBends once and then clears itself.
    ''' </summary>
    Private bDefaultConnectorRepresentation As Boolean = False
    ''' <summary>
    ''' Gates all layout and routing in OnPreRaise and UpdateRouting. Only the geometry-based
    ''' constructor sets it; the constructor taking explicit bend positions leaves it False.
    ''' </summary>
    Private bRawValuesSet As Boolean = False

    ''' <summary>
    ''' Holds the placeholder label "N/A" until a subclass's UpdateConnectorText replaces it. That
    ''' call may also set it to Nothing.
    ''' </summary>
    Protected _connectorText As New Rendering.FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)

    ''' <summary>
    ''' While True, the first MoveBends call only snaps the line ends and leaves inner bends where
    ''' they are; MoveBends then clears it.
    ''' </summary>
    Public _isInitialLayout As Boolean = False

    Public ReadOnly Property ConnectorText As Rendering.FlowLabelFactory.DisplayResult
        Get
            Return _connectorText
        End Get
    End Property

    Public ReadOnly Property IdDownstream As String
        Get
            Return GetDownstreamId()
        End Get
    End Property

    Public ReadOnly Property IdUpstream As String
        Get
            Return GetUpstreamId()
        End Get
    End Property

    Public ReadOnly Property parent1 As DiagramNodes.DiagramNode
        Get
            Return Parent
        End Get
    End Property

    Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal xconnectorIn As TransytResults.ILinkGeometry)

        MyBase.New()

        ' Both lines are built over the same stored bend collection; the final argument marks the
        ' second as the secondary line.
        _line = New DiagramNodes.BendLine(diagramDataIn, Me, xconnectorIn.Bends, Nothing, False)
        _secondaryLine = New DiagramNodes.BendLine(diagramDataIn, Me, xconnectorIn.Bends, Nothing, True)
        'SecondaryLine elements are dependent on Line elements.

        'RawValue position copied from xConnector
        bRawValuesSet = True
        _isInitialLayout = True

        ' Change the set up of the Bézier's to bracket the Line...
        vectorBezierStartPosition = New Positioning.PositionVector(xconnectorIn.BezierStrPos, Nothing)
        ' The four Bézier vectors are taken from the stored geometry, so routing starts from the
        ' last saved curve.
        vectorBezierStartProjection = New Positioning.PositionVector(xconnectorIn.BezierStrProjection, Nothing)
        vectorBezierEndPosition = New Positioning.PositionVector(xconnectorIn.BezierEndPos, Nothing)
        vectorBezierEndProjection = New Positioning.PositionVector(xconnectorIn.BezierEndProjection, Nothing)

        bDefaultConnectorRepresentation = True
        ' Any bend on either line with a non-zero coordinate means the stored layout is kept
        ' rather than replaced by LayoutBends.
        For Each diagramNodeLineBendOld As DiagramNodes.BendLineBend In _line.Bends
            If Not (diagramNodeLineBendOld.Position.RawValue.x = 0 And diagramNodeLineBendOld.Position.RawValue.y = 0 And diagramNodeLineBendOld.Position.RawValue.z = 0) Then
                bDefaultConnectorRepresentation = False
            End If
        Next

        For Each diagramNodeLineBendOld As DiagramNodes.BendLineBend In _secondaryLine.Bends
            If Not (diagramNodeLineBendOld.Position.RawValue.x = 0 And diagramNodeLineBendOld.Position.RawValue.y = 0 And diagramNodeLineBendOld.Position.RawValue.z = 0) Then
                bDefaultConnectorRepresentation = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the primary line from explicit positions. The ParamArray must hold at least one
    ''' vector, since bends(0) and bends.Last() fail on an empty array. Both start vectors reference
    ''' the first element and both end vectors reference the last.
    ''' </summary>
    Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal xsource As TransytResults.ILinkGeometry, ByVal ParamArray bends() As Positioning.PositionVector)

        MyBase.New()

        _line = New DiagramNodes.BendLine(diagramDataIn, Me, xsource.Bends, Nothing, bends)
        _secondaryLine = New DiagramNodes.BendLine(diagramDataIn, Me, xsource.Bends, Nothing, True)
        vectorBezierStartPosition = bends(0)
        vectorBezierStartProjection = bends(0)
        vectorBezierEndPosition = bends.Last()
        vectorBezierEndProjection = bends.Last()
    End Sub

    ''' <summary>
    ''' Disposes both bend lines and drops references to them and to the resolved upstream items;
    ''' the upstream items themselves are not disposed.
    ''' </summary>
    Protected Overrides Sub OnDisposing()

        ' Disposal of Diagram Nodes 
        ' Add disposal of reference nodes in the same order as they are listed in the Parent's ReferenceDiagramNodes

        If _line IsNot Nothing Then
            _line.Dispose()
        End If
        _line = Nothing

        If _secondaryLine IsNot Nothing Then
            _secondaryLine.Dispose()
        End If
        _secondaryLine = Nothing


        _upstreamLink = Nothing
        _upstreamTrafficStream = Nothing

    End Sub

    Protected Overrides Sub OnRebuilt()

    End Sub

    ''' <summary>
    ''' After both lines recalculate, each line is walked from its start bend along
    ''' EndSegment.EndBend, raising a rebuild on every bend and segment. The walk stops at the first
    ''' bend that has no end segment.
    ''' </summary>
    Protected Overrides Sub OnRecalculated()


        _line.Recalculate()
        _secondaryLine.Recalculate()

        ' Main line
        Dim startBend1 As DiagramNodes.BendLineBend = Me.Line.StartBend
        While startBend1 IsNot Nothing

            startBend1.RaiseRebuildEvent()

            If startBend1.EndSegment IsNot Nothing Then
                startBend1.EndSegment.RaiseRebuildEvent()
                startBend1 = startBend1.EndSegment.EndBend
            Else
                startBend1 = Nothing
            End If

        End While

        ' Secondary Line
        startBend1 = Me.SecondaryLine.StartBend
        While startBend1 IsNot Nothing

            startBend1.RaiseRebuildEvent()

            If startBend1.EndSegment IsNot Nothing Then
                startBend1.EndSegment.RaiseRebuildEvent()
                startBend1 = startBend1.EndSegment.EndBend
            Else
                startBend1 = Nothing
            End If

        End While

    End Sub

    Protected Overrides Sub OnPreRaise()

        ' With no upstream item the lines are first collapsed to a straight stub, so the
        ' recalculation below works on that shape.
        If (Me.UpstreamTrafficstream Is Nothing) AndAlso (Me.UpstreamLink Is Nothing) Then
            Me.ResetLines()
        End If

        Me.Line.Recalculate()
        Me.SecondaryLine.Recalculate()

        If bRawValuesSet Then

            ' This runs only once per connector: after the bends are laid out the flag is cleared,
            ' and later raises only re-route.
            If bDefaultConnectorRepresentation Then
                LayoutBends()
                bDefaultConnectorRepresentation = False
            End If

            UpdateRouting()
        End If

    End Sub

#Region "Bezier"

    Private vectorBezierStartPosition As Positioning.PositionVector
    Public ReadOnly Property BezierStartPosition As Positioning.PositionVector
        Get
            Return vectorBezierStartPosition
        End Get
    End Property

    Private vectorBezierStartProjection As Positioning.PositionVector
    Public ReadOnly Property BezierStartProjection As Positioning.PositionVector
        Get
            Return vectorBezierStartProjection
        End Get
    End Property
    Private vectorBezierEndPosition As Positioning.PositionVector
    Public ReadOnly Property BezierEndPosition As Positioning.PositionVector
        Get
            Return vectorBezierEndPosition
        End Get
    End Property

    Private vectorBezierEndProjection As Positioning.PositionVector
    Public ReadOnly Property BezierEndProjection As Positioning.PositionVector
        Get
            Return vectorBezierEndProjection
        End Get
    End Property
#End Region

    Private Sub UpdateBezierEnds()

        ' Each pair stays Nothing unless a matching parent or upstream case below fills it. The
        ' stored Bézier vectors are then left unchanged at that end.
        Dim upstreamPosition As Framework.GenericClasses.Geometry.Vector3D = Nothing
        Dim upstreamDirection As Framework.GenericClasses.Geometry.Vector3D = Nothing

        Dim downstreamPosition As Framework.GenericClasses.Geometry.Vector3D = Nothing
        Dim downstreamDirection As Framework.GenericClasses.Geometry.Vector3D = Nothing


        ' A link parent's line needs at least two bends, because the direction is taken from its
        ' start bend to the next bend.
        If TypeOf (Me.Parent) Is DiagramLink Then
            Dim linkStartPosition As Framework.GenericClasses.Geometry.Vector3D = CType(Me.Parent, DiagramLink).line.StartBend.Position.Value
            Dim linkNextPosition As Framework.GenericClasses.Geometry.Vector3D = CType(Me.Parent, DiagramLink).line.StartBend.EndSegment.EndBend.Position.Value

            downstreamPosition = New Framework.GenericClasses.Geometry.Vector3D(linkStartPosition)
            downstreamDirection = (linkNextPosition - linkStartPosition).Normalized()
        End If

        If TypeOf (Me.Parent) Is TrafficstreamDiagramItem Then

            ' For a traffic stream parent, the end point is the arm's start shifted sideways by
            ' the distance the arm reports for this stream. The sideways direction is the travel
            ' direction crossed with (0,0,1): for a direction of (1,0,0) it is (0,-1,0).
            Dim lateralOffset As Double = CType(Me.Parent, TrafficstreamDiagramItem).ParentArm.GetCachedDistance(Me.Parent.XDataNodeItem, 0.5)

            Dim armStartPosition As Framework.GenericClasses.Geometry.Vector3D = CType(Me.Parent, TrafficstreamDiagramItem).ParentArm.Line.StartBend.Position.Value
            Dim armNextPosition As Framework.GenericClasses.Geometry.Vector3D = CType(Me.Parent, TrafficstreamDiagramItem).ParentArm.Line.StartBend.EndSegment.EndBend.Position.Value


            downstreamPosition = armStartPosition
            downstreamDirection = (armNextPosition - armStartPosition).Normalized()
            Dim lateralDirection As Framework.GenericClasses.Geometry.Vector3D = downstreamDirection.Cross(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 1))

            downstreamPosition = downstreamPosition + lateralDirection * lateralOffset
        End If

        ' The upstream end sits on the upstream link's last bend, and the direction runs from the
        ' bend before it.
        If (Me.UpstreamLink IsNot Nothing) Then

            Dim upstreamEndPosition As Framework.GenericClasses.Geometry.Vector3D = UpstreamLink.line.EndBend.Position.Value
            Dim upstreamPreviousPosition As Framework.GenericClasses.Geometry.Vector3D = UpstreamLink.line.EndBend.StartSegment.StartBend.Position.Value

            upstreamPosition = New Framework.GenericClasses.Geometry.Vector3D(upstreamEndPosition)
            upstreamDirection = (upstreamEndPosition - upstreamPreviousPosition).Normalized()
        End If

        If (Me.UpstreamTrafficstream IsNot Nothing) Then

            ' The traffic stream source is offset sideways from the arm's end in the same way as
            ' the downstream traffic stream case above.
            Dim upstreamLateralOffset As Double = Me.UpstreamTrafficstream.ParentArm.GetCachedDistance(UpstreamTrafficstream.XDataNodeItem, 0.5)

            Dim upstreamEndPosition As Framework.GenericClasses.Geometry.Vector3D = Me.UpstreamTrafficstream.ParentArm.Line.EndBend.Position.Value
            Dim upstreamPreviousPosition As Framework.GenericClasses.Geometry.Vector3D = Me.UpstreamTrafficstream.ParentArm.Line.EndBend.StartSegment.StartBend.Position.Value

            upstreamPosition = upstreamEndPosition
            upstreamDirection = (upstreamEndPosition - upstreamPreviousPosition).Normalized()
            Dim upstreamLateralDirection As Framework.GenericClasses.Geometry.Vector3D = upstreamDirection.Cross(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 1))

            upstreamPosition = upstreamPosition + upstreamLateralDirection * upstreamLateralOffset

        End If

        ' Each projection is set one unit along the normalized direction beyond its end point, so
        ' projection minus position is a unit vector.
        If (upstreamPosition IsNot Nothing) AndAlso (upstreamDirection IsNot Nothing) Then
            vectorBezierStartPosition.RawValue = upstreamPosition
            vectorBezierStartProjection.RawValue = upstreamPosition + upstreamDirection
        End If

        If (downstreamPosition IsNot Nothing) AndAlso (downstreamDirection IsNot Nothing) Then

            vectorBezierEndPosition.RawValue = downstreamPosition
            vectorBezierEndProjection.RawValue = downstreamPosition + downstreamDirection

        End If

    End Sub

    ''' <summary>
    ''' Does nothing until bRawValuesSet is True. With no upstream item, it refreshes the curve ends
    ''' and rebuilds the straight stub instead of moving bends.
    ''' </summary>
    Public Sub UpdateRouting()

        If Me.bRawValuesSet Then

            If Me.UpstreamLink Is Nothing AndAlso Me.UpstreamTrafficstream Is Nothing Then

                ' Nothing previously upstream 

                ' Reposition new ends of the connector to be ended with 
                ' respect to connection specs and reposition relevant items

                UpdateBezierEnds()

                Me.ResetLines()
                Exit Sub
            End If

            ' The curve is captured from the current vectors before UpdateBezierEnds overwrites
            ' them, so the old and new curves can be compared.
            Dim bezierOld As New App.Graphics.BezierCurve(vectorBezierStartPosition.RawValue,
                                                    (vectorBezierStartProjection.RawValue - vectorBezierStartPosition.RawValue),
                                                    vectorBezierEndPosition.RawValue,
                                                    (vectorBezierEndProjection.RawValue - vectorBezierEndPosition.RawValue),
                                                    App.Graphics.BezierCurve.BezierControlType.Automatic)

            ' Reposition new ends of the connector to be ended with 
            ' respect to connection specs and reposition relevant items

            UpdateBezierEnds()

            Dim bezierOrientedNew As New App.Graphics.BezierCurve(vectorBezierStartPosition.RawValue, vectorBezierStartProjection.RawValue - vectorBezierStartPosition.RawValue, vectorBezierEndPosition.RawValue, vectorBezierEndProjection.RawValue - vectorBezierEndPosition.RawValue, App.Graphics.BezierCurve.BezierControlType.Automatic)

            ' Compares upstream point, upstream control, downstream control and downstream point
            ' of the two curves. Bends are moved only when at least one differs, so an unchanged
            ' layout is left exactly as it is.
            Dim strPositionDifference As Framework.GenericClasses.Geometry.Vector3D = bezierOrientedNew.UpstreamPoint - bezierOld.UpstreamPoint
            Dim projectionDifference As Framework.GenericClasses.Geometry.Vector3D = bezierOrientedNew.UpstreamControl - bezierOld.UpstreamControl
            Dim endPositionDifference As Framework.GenericClasses.Geometry.Vector3D = bezierOrientedNew.DownstreamControl - bezierOld.DownstreamControl
            Dim endProjectionDifference As Framework.GenericClasses.Geometry.Vector3D = bezierOrientedNew.DownstreamPoint - bezierOld.DownstreamPoint

            ' An unaltered Bézier needs no change to the shape of the line
            If Not ((strPositionDifference.Length() = 0) And (projectionDifference.Length() = 0) And (endPositionDifference.Length() = 0) And (endProjectionDifference.Length() = 0)) Then

                Me.MoveBends(bezierOld, bezierOrientedNew)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Places bends on the curve built from freshly computed ends. Bend i of n sits at parameter
    ''' i/(n-1); with 9 bends that is 0, 0.125, ... 1. With two or fewer bends only the ends are
    ''' set. The count is read before UpdateBezierEnds runs.
    ''' </summary>
    Public Sub LayoutBends()

        Dim iBendCount As Integer = Me.Line.Bends.Count
        Me.UpdateBezierEnds()
        Dim bezierNew As New App.Graphics.BezierCurve(vectorBezierStartPosition.RawValue, vectorBezierStartProjection.RawValue - vectorBezierStartPosition.RawValue, vectorBezierEndPosition.RawValue, vectorBezierEndProjection.RawValue - vectorBezierEndPosition.RawValue, App.Graphics.BezierCurve.BezierControlType.Automatic)
        ' The secondary line only follows the curve's two end points.
        Me.SecondaryLine.EndBend.Position.RawValue = bezierNew.DownstreamPoint
        Me.SecondaryLine.StartBend.Position.RawValue = bezierNew.UpstreamPoint
        If iBendCount > 2 Then
            Dim i As Integer = 0
            For Each diagramNodeLine As DiagramNodes.BendLineBend In Me.Line.Bends
                Dim vectorOnBezier As Framework.GenericClasses.Geometry.Vector3D = bezierNew.PointAt(CType(i, Double) / (iBendCount - 1))
                diagramNodeLine.Position.RawValue = vectorOnBezier


                i = i + 1
            Next
        End If
        ' For those not on Bézier.
        Me.Line.EndBend.Position.RawValue = bezierNew.DownstreamPoint
        Me.Line.StartBend.Position.RawValue = bezierNew.UpstreamPoint
    End Sub

    Private Sub ResetLines()

        ' Collapses both lines to their two end bends. The start is placed 25 times the end
        ' projection offset back from the end. When UpdateBezierEnds has set that offset to a unit
        ' direction of (1,0,0) and the end is at (100,0,0), the start lands at (75,0,0).
        Me.Line.RemoveInnerBends()
        Me.SecondaryLine.RemoveInnerBends()


        Me.Line.EndBend.Position.RawValue = vectorBezierEndPosition.RawValue
        Me.Line.StartBend.Position.RawValue = vectorBezierEndPosition.RawValue - (vectorBezierEndProjection.RawValue - vectorBezierEndPosition.RawValue) * 25
        Me.Line.Recalculate()


        Me.SecondaryLine.EndBend.Position.RawValue = vectorBezierEndPosition.RawValue
        Me.SecondaryLine.StartBend.Position.RawValue = vectorBezierEndPosition.RawValue - (vectorBezierEndProjection.RawValue - vectorBezierEndPosition.RawValue) * 25
        Me.SecondaryLine.Recalculate()

    End Sub

    ''' <summary>
    ''' Keeps any hand-edited offsets from the curve. Each inner bend i of n moves by the difference
    ''' between the new and old curves at parameter i/(n-1). For example, with 5 bends the
    ''' parameters are 0, 0.25, 0.5, 0.75 and 1.
    ''' </summary>
    Private Sub MoveBends(ByVal bezierOld As App.Graphics.BezierCurve, ByVal bezierNew As App.Graphics.BezierCurve)

        Dim iBendCount As Integer = 0

        Dim iBendTotal As Integer = Me.Line.Bends.Count
        Me.SecondaryLine.EndBend.Position.RawValue = bezierNew.DownstreamPoint
        Me.SecondaryLine.StartBend.Position.RawValue = bezierNew.UpstreamPoint
        ' Skipped on the first routing after construction and when there are only two bends; in
        ' those cases only the ends are moved.
        If (Not Me._isInitialLayout) AndAlso (iBendTotal > 2) Then
            For Each bend As DiagramNodes.BendLineBend In Me.Line.Bends

                Dim vectorOnOldBezier As Framework.GenericClasses.Geometry.Vector3D = bezierOld.PointAt(CType(iBendCount, Double) / (iBendTotal - 1))
                Dim vectorOnNewBezier As Framework.GenericClasses.Geometry.Vector3D = bezierNew.PointAt(CType(iBendCount, Double) / (iBendTotal - 1))

                Dim vectorOnBezierDifference As Framework.GenericClasses.Geometry.Vector3D = vectorOnNewBezier - vectorOnOldBezier
                bend.Position.RawValue = bend.Position.RawValue + vectorOnBezierDifference
                iBendCount = iBendCount + 1
            Next

        End If
        _isInitialLayout = False
        ' The primary line's end bends are snapped exactly to the new curve ends, overriding the
        ' shifted positions that the loop gave them.
        Me.Line.EndBend.Position.RawValue = bezierNew.DownstreamPoint
        Me.Line.StartBend.Position.RawValue = bezierNew.UpstreamPoint

    End Sub
    ''' <summary>
    ''' Rewrites the stored geometry as 9 bends, because ResetBends creates bends 0 through
    ''' lastBendIndex inclusive.
    ''' </summary>
    Public Shared Sub ResetBendsDense(ByVal geometry As TransytResults.ILinkGeometry, ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt)
        SourceConnector.ResetBends(geometry, dataFile, 8)
    End Sub
    ''' <summary>
    ''' Rewrites the stored geometry as 2 bends, only a start and an end.
    ''' </summary>
    Public Shared Sub ResetBendsSparse(ByVal geometry As TransytResults.ILinkGeometry, ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt)
        SourceConnector.ResetBends(geometry, dataFile, 1)
    End Sub
    Private Shared Sub ResetBends(ByVal geometry As TransytResults.ILinkGeometry, ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal lastBendIndex As Integer)
        Dim bendCollection As TransytResults.IBendCollection = geometry.Bends
        ' Always removes the first bend and relies on RemoveNode shrinking the collection until it
        ' is empty.
        While bendCollection.Bend.Count() > 0
            Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, bendCollection.Bend.ElementAtOrDefault(0), True)
        End While
        Dim schema As SchemaModel.SchemaElement = bendCollection.Bend.Schema
        For i As Integer = 0 To lastBendIndex
            Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(dataFile, bendCollection, schema, True, False)
        Next
        ' Every new bend is put at the origin. This is the state the constructor reads as the
        ' default representation, which leads to a fresh LayoutBends on the next raise.
        For Each bend As TRANSYTDataModel.TRANSYTData.IBend In bendCollection.Bend
            bend.Position.Value = New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
        Next
    End Sub

End Class
End Namespace
