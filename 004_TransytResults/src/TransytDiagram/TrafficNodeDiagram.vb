' Diagram node for a traffic node model item. It holds the node's grid position and registers of
' upstream and downstream links, upstream and downstream traffic streams, and pedestrian
' crossings, which other code fills through the Add methods. On each raise it classifies itself as
' Priority or Signalised from the signal-control flags of its upstream items. When rebuilt it
' recalculates every attached link and the parent arm of every attached stream. The ID property
' exposes the model item's unique ID.
Option Strict On

Namespace TransytDiagram


    Public Class TrafficNodeDiagram
        Inherits DiagramNodes.DiagramNode

        Private diagramData2 As TransytDiagramData
        Private parentWorldJunction As TransytNetwork

        Private _xDataNodeItemTrafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode

        Private positionNodeItem As Positioning.PositionVector

        ''' <summary>
        ''' Links are keyed by link ID and streams by a feeder ID built from arm and stream IDs;
        ''' each Add method uses Dictionary.Add, so registering the same key twice throws
        ''' ArgumentException.
        ''' </summary>
        Private mdoUpstreamLinks As New Dictionary(Of String, DiagramLink)
        Private mdoDownstreamLinks As New Dictionary(Of String, DiagramLink)

        Private mdoUpstreamStreams As New Dictionary(Of String, TrafficstreamDiagramItem)
        Private mdoDownstreamStreams As New Dictionary(Of String, TrafficstreamDiagramItem)

        Private mdoCrossings As New Dictionary(Of String, PedestrianCrossingView)

        ''' <summary>
        ''' Set to Signalised in the constructor and reclassified on every raise by OnPreRaise.
        ''' </summary>
        Private nodeType As NodeKind

        Public Overrides ReadOnly Property DiagramData() As DiagramNodes.DiagramContext
            Get
                Return diagramData2
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt() As TransytDiagramData
            Get
                Return diagramData2
            End Get
        End Property

        ''' <summary>
        '''     The parent of the current mObject or Nothing for the root object.
        ''' </summary>
        Public Overrides ReadOnly Property Parent() As DiagramNodes.DiagramNode
            Get
                Return parentWorldJunction
            End Get
        End Property

        Public ReadOnly Property ParentWorld() As TransytNetwork
            Get
                Return parentWorldJunction
            End Get
        End Property

        ''' <summary>
        ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                ' DirectCast requires the TrafficNode to implement Core.IUniquelyIdentified.
                Return DirectCast(Me.XDataNodeItemTrafficNode, Core.IUniquelyIdentified).UniqueID.Value
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
            Get
                Return _xDataNodeItemTrafficNode
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemTrafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode
            Get
                Return _xDataNodeItemTrafficNode
            End Get
        End Property


#Region "Getters for exiting and Entering Links and Streams"

        ''' <summary>
        ''' These return the dictionaries' live value collections; the upstream counts are what
        ''' OnPreRaise uses to spot a node with no upstream items.
        ''' </summary>
        Public ReadOnly Property UpstreamLinks() As ICollection(Of DiagramLink)
            Get
                Return mdoUpstreamLinks.Values
            End Get
        End Property

        Public ReadOnly Property DownstreamLinks() As ICollection(Of DiagramLink)
            Get
                Return mdoDownstreamLinks.Values
            End Get
        End Property

        Public ReadOnly Property UpstreamTrafficstreams() As ICollection(Of TrafficstreamDiagramItem)
            Get
                Return mdoUpstreamStreams.Values
            End Get
        End Property

        Public ReadOnly Property DownstreamTrafficstreams() As ICollection(Of TrafficstreamDiagramItem)
            Get
                Return mdoDownstreamStreams.Values
            End Get
        End Property

#End Region

#Region "Getters for Crossings and Links related to the current Signals Object"

        Public ReadOnly Property PedestrianCrossings() As ICollection(Of PedestrianCrossingView)
            Get
                Return mdoCrossings.Values
            End Get
        End Property

#End Region

        Public Sub AddUpstreamLink(ByVal link As DiagramLink)
            mdoUpstreamLinks.Add(link.ID, link)
        End Sub

        Public Sub AddDownstreamLink(ByVal link As DiagramLink)
            mdoDownstreamLinks.Add(link.ID, link)
        End Sub

        Public Sub AddUpstreamTrafficstream(ByVal trafficstream As TrafficstreamDiagramItem)
            mdoUpstreamStreams.Add(App.TransytHelpers.ArmTrafficStreamId.BuildFeederId(trafficstream.ParentArm.ID, trafficstream.ID, False), trafficstream)
        End Sub

        Public Sub AddDownstreamTrafficstream(ByVal trafficstream As TrafficstreamDiagramItem)
            mdoDownstreamStreams.Add(App.TransytHelpers.ArmTrafficStreamId.BuildFeederId(trafficstream.ParentArm.ID, trafficstream.ID, False), trafficstream)
        End Sub

        Public Sub AddPedestrianCrossing(ByVal crossing As PedestrianCrossingView)
            mdoCrossings.Add(crossing.ID, crossing)
        End Sub


#Region " Links to the position data"

        Public ReadOnly Property Position As Positioning.PositionVector
            Get
                Return positionNodeItem
            End Get
        End Property

#End Region


        Public ReadOnly Property TrafficNodeType As NodeKind
            Get
                Return nodeType
            End Get
        End Property

        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xtrafficNodeIn As TRANSYTDataModel.TRANSYTData.TrafficNode)
            MyBase.New()

            Me.diagramData2 = diagramDataIn
            Me.parentWorldJunction = parentIn
            Me._xDataNodeItemTrafficNode = xtrafficNodeIn

            ' The position is built on the parent network's grid, so ParentWorld must be assigned
            ' first.
            positionNodeItem = New Positioning.PositionVector(xtrafficNodeIn.Netcon.Position, Me.ParentWorld.Grid)

            nodeType = NodeKind.Signalised

        End Sub

        ''' <summary>
        ''' Links registered in either direction are disposed before their dictionaries are
        ''' released; streams and crossings are not disposed here.
        ''' </summary>
        Protected Overrides Sub OnDisposing()
            diagramData2 = Nothing
            parentWorldJunction = Nothing
            _xDataNodeItemTrafficNode = Nothing
            positionNodeItem = Nothing

            nodeType = NodeKind.Signalised

            If Not mdoDownstreamLinks Is Nothing Then
                For Each dol As DiagramLink In Me.mdoDownstreamLinks.Values
                    dol.Dispose()
                Next
            End If
            mdoDownstreamLinks = Nothing

            If Not mdoUpstreamLinks Is Nothing Then
                For Each dol As DiagramLink In Me.mdoUpstreamLinks.Values
                    dol.Dispose()
                Next
            End If
            mdoUpstreamLinks = Nothing

        End Sub

        ''' <summary>
        ''' Starts at Priority and switches to Signalised when any upstream link or stream is
        ''' flagged as signal controlled, or when there are no upstream items at all. For example,
        ''' two upstream links with IsSignalControlled False and no streams give Priority, while the
        ''' same node with no upstream items gives Signalised. Downstream items play no part in the
        ''' result.
        ''' </summary>
        Protected Overrides Sub OnPreRaise()
            nodeType = NodeKind.Priority

            'identifies signalcontrolled node if any of the links are indeed signalcontrolled
            For Each dol As DiagramLink In Me.UpstreamLinks
                If dol.xDataNodeItemLink.IsSignalControlled.Value = True Then nodeType = NodeKind.Signalised
            Next

            For Each dol As TrafficstreamDiagramItem In Me.UpstreamTrafficstreams
                If dol.xDataNodeItemTrafficstream.IsSignalControlled.Value = True Then nodeType = NodeKind.Signalised
            Next

            If (Me.UpstreamLinks.Count + Me.UpstreamTrafficstreams.Count = 0) Then nodeType = NodeKind.Signalised


        End Sub

        ''' <summary>
        ''' A rebuilt node recalculates each attached link directly and each attached stream through
        ''' its parent arm; an arm can be recalculated several times when several of its streams are
        ''' attached.
        ''' </summary>
        Protected Overrides Sub OnRebuilt()
            For Each dol As DiagramLink In Me.UpstreamLinks
                dol.Recalculate()
            Next
            For Each dol As DiagramLink In Me.DownstreamLinks
                dol.Recalculate()
            Next
            For Each dol As TrafficstreamDiagramItem In Me.UpstreamTrafficstreams
                dol.ParentArm.Recalculate()
            Next
            For Each dol As TrafficstreamDiagramItem In Me.DownstreamTrafficstreams
                dol.ParentArm.Recalculate()
            Next

        End Sub

        ''' <summary>
        ''' No recalculation work is done at node level.
        ''' </summary>
        Protected Overrides Sub OnRecalculated()

        End Sub

        ''' <summary>
        ''' Commits the current position without snap rounding, the same call
        ''' SignalControllerNode.RefreshPosition makes.
        ''' </summary>
        Public Sub RefreshPosition()
            Me.Position.CommitWithoutSnapRounding()
        End Sub


    End Class

End Namespace
