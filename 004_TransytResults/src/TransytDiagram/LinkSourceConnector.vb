' Connects a link to the single upstream item that feeds it, described by a LinkSourcesSource data
' node whose Netcon geometry supplies the bends and Bézier ends to the SourceConnector base.
' ResolveSource reads the node's source type and looks up either an upstream link or an upstream
' traffic stream in the parent link's world. The base class's IDs, routing and drawing all read
' the upstream fields that ResolveSource sets, so it has to run before they are relied on. The
' downstream end is always the parent link.
Namespace TransytDiagram
Public Class LinkSourceConnector
    Inherits SourceConnector


#Region "Properties"


    ''' <summary>
    ''' Typed copy of the diagram context, exposed as the base type by DiagramData and as
    ''' TransytDiagramData by DiagramDataTransyt for access to graphics options and the data file.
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

    ''' <summary>
    ''' The link this connector feeds; SourceConnector.UpdateBezierEnds takes the downstream end
    ''' point and direction from the first two bends of its line.
    ''' </summary>
    Dim _parentLink As DiagramLink
    Public Overrides ReadOnly Property Parent As DiagramNodes.DiagramNode
        Get
            Return _parentLink
        End Get
    End Property
    Public ReadOnly Property ParentLink As DiagramLink
        Get
            Return _parentLink
        End Get
    End Property

    'Xdata
    Private _linkSource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
    Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
        Get
            Return _linkSource
        End Get

    End Property
    Public Overrides ReadOnly Property xDataNodeItemSourceNetcon As TransytResults.ILinkGeometry
        Get
            Return _linkSource.Netcon
        End Get
    End Property
    Public ReadOnly Property xDataNodeItemSource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
        Get
            Return _linkSource
        End Get
    End Property


    ''' <summary>
    ''' Returns the upstream link's ID, or for a traffic stream a feeder ID built from its arm ID
    ''' and its own ID. It returns Nothing when ResolveSource left both fields empty, as for a
    ''' Uniform source.
    ''' </summary>
    Protected Overrides Function GetUpstreamId() As String

        Dim strUpstreamLinkArmTrafficstream As String
        If (_upstreamLink IsNot Nothing) Then
            strUpstreamLinkArmTrafficstream = _upstreamLink.ID
        ElseIf (_upstreamTrafficStream IsNot Nothing) Then
            strUpstreamLinkArmTrafficstream = App.TransytHelpers.ArmTrafficStreamId.BuildFeederId(_upstreamTrafficStream.ParentArm.ID, _upstreamTrafficStream.ID, False)
        Else
            strUpstreamLinkArmTrafficstream = Nothing

        End If
        Return strUpstreamLinkArmTrafficstream
    End Function
    Protected Overrides Function GetDownstreamId() As String
        Return Me.ParentLink.ID
    End Function


#End Region
#Region "Lane traffic"

    Public ReadOnly Property TrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType
        Get
            Dim getValue As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType = Me.xDataNodeItemSource.SourceTrafficType.Value
            Return getValue
        End Get
    End Property

    Public ReadOnly Property CruiseTime As Double
        Get
            Dim getValue As Double = Me.xDataNodeItemSource.CruiseTime.Value

            Return getValue

        End Get


    End Property


#End Region

    Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As DiagramLink, ByVal xsourceIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource)

        MyBase.New(diagramDataIn, xsourceIn.Netcon)
        _diagramData = diagramDataIn
        _parentLink = parentIn
        _linkSource = xsourceIn

    End Sub

    ''' <summary>
    ''' Both upstream fields are cleared first, so at most one is set after any call. A Uniform
    ''' source leaves both empty, and the base class then draws a short straight stub through
    ''' ResetLines.
    ''' </summary>
    Public Overrides Sub ResolveSource()

        _upstreamLink = Nothing
        _upstreamTrafficStream = Nothing


        Select Case (_linkSource.SourceType.Value)
            Case TransytResults.SourceTypeProperty.SourceTypeKind.Link
                Dim strValueULnk As String = _linkSource.SourceLink.Value
                _upstreamLink = ParentLink.ParentWorld.FindLink(strValueULnk)

            Case TransytResults.SourceTypeProperty.SourceTypeKind.TrafficStream

                Dim strValueUArm As String = _linkSource.SourceTrafficStream.Value
                Dim sourceId As App.TransytHelpers.ArmTrafficStreamId = New App.TransytHelpers.ArmTrafficStreamId(strValueUArm)

                _upstreamTrafficStream = ParentLink.ParentWorld.FindTrafficStream(sourceId.Arm, sourceId.TrafficStream)

            Case TransytResults.SourceTypeProperty.SourceTypeKind.Uniform
                ' do nothing

            Case Else
                ' Any source type other than Link, TrafficStream or Uniform stops resolution with
                ' an exception.
                Throw New NotImplementedException("Invalid Source Type!")
        End Select

    End Sub

    Protected Overrides Sub OnDisposing()


        _diagramData = Nothing
        _parentLink = Nothing
        _linkSource = Nothing

        _upstreamLink = Nothing
        _upstreamTrafficStream = Nothing


    End Sub

    Protected Overrides Sub OnPreRaise()
        MyBase.OnPreRaise()

    End Sub

    ''' <summary>
    ''' Rebuilds the label returned by ConnectorText from the link-text graphics options. It
    ''' evaluates the configured XPath and units against this source node for the current time
    ''' segment. With the option off the text becomes Nothing, so callers of ConnectorText must
    ''' handle that.
    ''' </summary>
    Public Sub UpdateConnectorText()

        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextConnectorShow.Value Then

            _connectorText = Rendering.FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextConnectorXPath.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextConnectorUnits.Value, Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, Me.DiagramDataTransyt.DataFileTransyt, Nothing)


        Else
            _connectorText = Nothing
        End If

    End Sub

End Class
End Namespace
