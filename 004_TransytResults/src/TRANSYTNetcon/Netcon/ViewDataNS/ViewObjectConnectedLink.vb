' Represents one source connector feeding a link as a diagram element. It draws the connector's
' arrow in 2D, builds a hover description that includes validation issues, and rates severity from
' upstream flow in the current time segment. The owning link is kept in its own field, while the
' connector data goes to the base class. UpdateUpstreamSource looks up the connector's upstream
' link or traffic stream in the world by ID and attaches it. GetDescription and RenderExtras show
' their link or traffic-stream parts only once one of these is attached.
Imports System.Windows.Forms
Imports DiagramRendering
Imports App.Views
Imports TransytDiagram
Imports App.TransytHelpers
Imports Validation.Reporting
Imports ValidationResults
Imports Cpdm.Timing
Imports App.Utilities
Imports AppGlobals
Imports Rendering

Imports Framework.GenericClasses.Geometry

Namespace TRANSYTNetcon.Netcon.ViewDataNS
    Public Class ViewObjectConnectedLink
        Inherits ViewObjectConnection

        '=======================================================================
        'link
        '=======================================================================
        Private _parentLink As ViewObjectLink

        ''' <summary>
        ''' Returns the owning link, not the connector, so parent-based walks of the diagram reach
        ''' the link this source feeds.
        ''' </summary>
        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return _parentLink
            End Get
        End Property
        '=======================================================================
        '! \brief Property 'ParentLink': ViewObjectLink
        '=======================================================================
        Public ReadOnly Property ParentLink As ViewObjectLink
            Get
                Return _parentLink
            End Get
        End Property

        Public ReadOnly Property ConnectedLink As LinkSourceConnector
            Get
                ' Exposes the connector that the constructor handed to the base class, typed as a
                ' LinkSourceConnector.
                Return _diagramObject
            End Get
        End Property

        Protected Overrides ReadOnly Property HasDisplayList2D() As Boolean
            Get
                ' Only a 2D display list is built, which is why DrawDisplayList3D below is empty.
                Return True
            End Get
        End Property
        Protected Overrides ReadOnly Property HasDisplayList3D() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As ViewObjectLink, ByVal doConnectorLink As LinkSourceConnector)
            MyBase.New(netconDataIn, doConnectorLink)
            _parentLink = parentIn
            _valid = False
        End Sub

        ''' <summary>
        ''' An upstream link takes precedence over an upstream traffic stream. If the connector has
        ''' neither, nothing is attached and any earlier attachment is left as it was. The lookups
        ''' find something only if the world already holds the matching view objects.
        ''' </summary>
        Public Sub UpdateUpstreamSource()
            Dim pViewObjectConnectionParent As DiagramElement
            If (ConnectedLink.UpstreamLink IsNot Nothing) Then
                pViewObjectConnectionParent = ParentLink.ParentWorld.FindLink(ConnectedLink.UpstreamLink.ID)
                SetLink(pViewObjectConnectionParent)
            ElseIf (ConnectedLink.UpstreamTrafficstream IsNot Nothing) Then
                Dim strTrafficstreamID As String
                ' The traffic stream is found through a feeder ID built from its arm ID and its
                ' own ID, so this must match the key under which the world registers traffic
                ' streams.
                strTrafficstreamID = ArmTrafficStreamId.BuildFeederId(ConnectedLink.UpstreamTrafficstream.ParentArm.ID, ConnectedLink.UpstreamTrafficstream.ID, False)
                pViewObjectConnectionParent = ParentLink.ParentWorld.FindTrafficStream(strTrafficstreamID)
                SetUpstreamTrafficStream(pViewObjectConnectionParent)
            End If
        End Sub
        Protected Overrides Sub ClearReferences()
            MyBase.ClearReferences()
            ' The base references are cleared first, then the owning link is dropped.
            _parentLink = Nothing
        End Sub

        Protected Overrides Sub ComputeLayout()
            MyBase.ComputeLayout()
        End Sub

        Protected Overrides Sub DrawDisplayList3D()
        End Sub

        Public Overrides Function GetDescription(Optional element As DiagramElement = Nothing) As String
            Dim strText As String
            strText = ""
            ' Follows the same link-before-stream precedence as UpdateUpstreamSource; if neither
            ' is attached, only the source line appears. For example, source index 2 on link 5
            ' gives "Source: 2 (Link: 5)".
            If (Link IsNot Nothing) Then
                strText &= String.Format(Localisation.Translator.Translate("Link: {0} to Link: {1}"), Link.link.ID, ParentLink.link.ID)
            ElseIf (UpstreamTrafficStream IsNot Nothing) Then
                strText &= String.Format(Localisation.Translator.Translate("Traffic Stream: {0} to Link: {1}"), UpstreamTrafficStream.Trafficstream.xDataNodeItemTrafficstream.DisplayID, ParentLink.link.ID)
            End If
            strText &= vbNewLine
            strText &= String.Format(Localisation.Translator.Translate("Source: {0} (Link: {1})"), ConnectedLink.Index, ParentLink.link.ID)
            strText &= vbNewLine & vbNewLine
            ' Issues are fetched for the connector's own data node, not for the owning link.
            Dim part1 As String = ValidationIssueFormatter.FormatIssues(NetconData.DataFile.Validator.GetIssuesForNode(ConnectedLink.XDataNodeItem))
            ' When the validator reports issues, they are appended to the description.
            If (part1 <> "") Then
                strText &= part1
            End If
            Return strText
        End Function

        Protected Overrides Function GetSeverity() As ViewMode
            ' Severity depends on the current time segment, so switching segments can change it
            ' without any change to the connector.
            Return FlowClassifier.ClassifyUpstreamFlow(ConnectedLink.xDataNodeItemSource, NetconData.DataFile.TimeSegmentManager.CurrentTimeSegment)
        End Function

        Protected Overrides Sub RenderExtras()
            ' Both lengths are measured along the first segment after the start bend.
            Const doutBendRadius As Double = 2.8
            Const doutArrowHeadLength As Double = 1.4
            Dim ptStart As NetconLineSegment
            Dim colourFore As Colour
            ptStart = Me.line.StartBend.EndSegment

            colourFore = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
            ' When state 1 is set, the foreground colour is lightened by blending it with white
            ' before it is applied at full alpha.
            If (Me.HasState(1)) Then
                colourFore = colourFore.BlendWithWhite()
            End If
            colourFore.ApplyGlColorWithAlpha(1)

            If (NetconDataTransyt.GraphicsOptionsTransyt.ShowLinks) Then
                If (Me.Link IsNot Nothing Or Me.UpstreamTrafficStream IsNot Nothing) Then
                    Dim vecDirection As Vector3D = ptStart.VectorDirection * 1
                    Dim vecPerpendicular As Vector3D = ptStart.VectorPerpendicular * 1
                    ' In downstream-direction mode, the arrow axis runs from the Bezier end
                    ' position toward its projection. The side vector is the cross product of
                    ' (0,0,-1) with that axis, which keeps it in the drawing plane.
                    If (GlobalSettings.LinkArrowStyle = Framework.Utilities.App_Options.EnumLinkConnectorArrowType.Downstream_Link_Direction) Then
                        Dim vecAfterArrowPos As Vector3D = Me.Connection.BezierEndPosition.Value
                        Dim vecArrowPos As Vector3D = Me.Connection.BezierEndProjection.Value
                        Dim vecLine As Vector3D = vecArrowPos - vecAfterArrowPos
                        Dim vecLinePerpendicular As Vector3D = New Vector3D(0, 0, -1).Cross(vecLine)
                        vecDirection = vecLine
                        vecPerpendicular = vecLinePerpendicular
                    End If
                    ' With a unit direction vector, the tip sits 2.8 + 1.4 × 3 = 7.0 units from
                    ' the segment start. The base corners sit 2.8 units along and 1.4 units to
                    ' each side, giving a head 2.8 wide and 4.2 long.
                    Dim vecArrowEndPos As Vector3D = ptStart.VertexStart + vecDirection * (doutBendRadius + doutArrowHeadLength * 3)
                    Dim vecArrowCornerRight As Vector3D = ptStart.VertexStart + vecDirection * doutBendRadius + vecPerpendicular * doutArrowHeadLength
                    Dim vecArrowCornerLeft As Vector3D = ptStart.VertexStart + vecDirection * doutBendRadius - vecPerpendicular * doutArrowHeadLength
                    ' The shaft is drawn from the segment start to the tip, and the filled head is
                    ' drawn over its end.
                    GeometryRenderer.DrawLines(New Vector3D() {ptStart.VertexStart, vecArrowEndPos})
                    GeometryRenderer.DrawTriangle(vecArrowCornerLeft, vecArrowCornerRight, vecArrowEndPos)
                End If
            End If
        End Sub

    End Class
End Namespace
