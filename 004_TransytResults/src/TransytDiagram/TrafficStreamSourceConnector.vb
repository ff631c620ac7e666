' Connects a traffic stream to the single upstream link or traffic stream that feeds it, described
' by a TrafficStreamSourcesSource data node whose Netcon geometry supplies the connector's bends.
' ResolveSource looks up the upstream item through the parent traffic stream's arm and world.
' Routing, drawing and disposal of the lines come from the SourceConnector base, which reads the
' parent's arm to place the downstream end of the curve.
Namespace TransytDiagram
Public Class TrafficStreamSourceConnector
    Inherits SourceConnector

#Region "Properties"
    ''' <summary>
    ''' Typed copy of the diagram context, returned both as the base type and as TransytDiagramData.
    ''' </summary>
    Private _diagramData As TransytDiagramData
    Public Overrides ReadOnly Property DiagramData As DiagramNodes.DiagramContext
        Get
            Return _diagramData
        End Get
    End Property
    Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
        Get
            Return _diagramData
        End Get
    End Property
    'Trafficstream diagram nodes occur only on trafficstreams.
    Dim _parentTrafficstream As TrafficstreamDiagramItem
    Public Overrides ReadOnly Property Parent As DiagramNodes.DiagramNode
        Get
            Return _parentTrafficstream
        End Get
    End Property
    Public ReadOnly Property ParentTrafficstream As TrafficstreamDiagramItem
        Get
            Return _parentTrafficstream
        End Get
    End Property
    'Xdata
    Private _trafficStreamSource As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource
    Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
        Get
            Return _trafficStreamSource
        End Get
    End Property
    Public Overrides ReadOnly Property xDataNodeItemSourceNetcon As TransytResults.ILinkGeometry
        Get
            Return _trafficStreamSource.Netcon
        End Get
    End Property

    Public ReadOnly Property xDataNodeItemSource As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource
        Get
            Return _trafficStreamSource
        End Get
    End Property

    ''' <summary>
    ''' Builds the label from the arm-text graphics options rather than the link-text ones. It
    ''' evaluates the configured XPath and units on this source node for the current time segment.
    ''' The label is Nothing when the option is off.
    ''' </summary>
    Public Sub UpdateConnectorText()

        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextConnectorShow.Value Then

            Me._connectorText = Rendering.FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextConnectorXPath.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextConnectorUnits.Value, Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, Me.DiagramDataTransyt.DataFileTransyt, Nothing)


        Else
            Me._connectorText = Nothing
        End If

    End Sub

#End Region

    Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TrafficstreamDiagramItem, ByVal xsourceIn As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)

        MyBase.New(diagramDataIn, xsourceIn.Netcon)
        _diagramData = diagramDataIn
        _parentTrafficstream = parentIn
        _trafficStreamSource = xsourceIn
        ' The base constructor has already built a primary line; this replaces it with a new line
        ' over the same Netcon bend collection.
        Me._line = New DiagramNodes.BendLine(diagramDataIn, Me, Me.xDataNodeItemSource.Netcon.Bends, Nothing, False)

    End Sub

    ''' <summary>
    ''' Clears both upstream fields so that at most one is set afterwards. Unlike link sources there
    ''' is no Uniform case, so any kind other than Link or TrafficStream throws.
    ''' </summary>
    Public Overrides Sub ResolveSource()

        _upstreamLink = Nothing
        _upstreamTrafficStream = Nothing

        Select Case (Me.xDataNodeItemSource.SourceType.Value)
            Case TransytResults.SourceTypeNode.SourceKind.Link
                Dim strValueULnk As String = xDataNodeItemSource.SourceLink.Value
                _upstreamLink = ParentTrafficstream.ParentArm.ParentWorld.FindLink(strValueULnk)

            Case TransytResults.SourceTypeNode.SourceKind.TrafficStream

                Dim strValueUArm As String = xDataNodeItemSource.SourceTrafficStream.Value
                ' The stored value is split into arm and traffic stream parts before the lookup.
                Dim sourceId As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(strValueUArm)

                _upstreamTrafficStream = ParentTrafficstream.ParentArm.ParentWorld.FindTrafficStream(sourceId.Arm, sourceId.TrafficStream)

            Case Else
                Throw New NotImplementedException("Invalid Source Type")

        End Select
    End Sub

    Protected Overrides Sub OnDisposing()


        _diagramData = Nothing
        _parentTrafficstream = Nothing
        _trafficStreamSource = Nothing

        _upstreamLink = Nothing
        _upstreamTrafficStream = Nothing

    End Sub

    Protected Overrides Sub OnPreRaise()

        MyBase.OnPreRaise()

    End Sub

    ''' <summary>
    ''' The downstream ID is the feeder ID formed from the parent traffic stream's arm ID and its
    ''' own ID.
    ''' </summary>
    Protected Overrides Function GetDownstreamId() As String

        Return App.TransytHelpers.ArmTrafficStreamId.BuildFeederId(Me.ParentTrafficstream.ParentArm.ID, Me.ParentTrafficstream.ID, False)

    End Function

    ''' <summary>
    ''' Depends on ResolveSource having run. It returns Nothing when no upstream item was found.
    ''' </summary>
    Protected Overrides Function GetUpstreamId() As String

        Dim strPreviousLinkOrArm As String

        If _upstreamLink IsNot Nothing Then

            strPreviousLinkOrArm = _upstreamLink.ID

        ElseIf _upstreamTrafficStream IsNot Nothing Then

            strPreviousLinkOrArm = App.TransytHelpers.ArmTrafficStreamId.BuildFeederId(_upstreamTrafficStream.ParentArm.ID, _upstreamTrafficStream.ID, False)
        Else

            strPreviousLinkOrArm = Nothing

        End If

        Return strPreviousLinkOrArm

    End Function

End Class
End Namespace
