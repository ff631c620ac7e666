' Builds and owns every diagram item for one TRANSYT data model. The constructor creates one item
' per traffic node, controller stream, link, arm, OD matrix location, assignment matrix, priority
' junction and Netcon model. Items that are later looked up by id are kept in dictionaries, and
' the rest are kept in lists. After the joining stages it calls OnLoaded, which refreshes geometry
' and then calls Recalculate. OnRecalculated passes recalculation to each group in turn, and
' OnDisposing disposes each group and drops its reference. The Find methods return Nothing for an
' id they do not hold, so callers must test the result.
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports Core
Imports DiagramNodes
Imports TransytResults
Imports App.TransytHelpers

Namespace TransytDiagram
Public Class TransytNetwork
    Inherits DiagramSheet

#Region "Fields"

    Private _diagramData As TransytDiagramData

    Private _transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA

    ''' <summary>
    ''' The dictionaries are keyed by each item's ID, and Dictionary.Add throws on a repeated key. A
    ''' file with two items of one kind sharing an id therefore fails while the network is being
    ''' built.
    ''' </summary>
    Private _trafficNodes As Dictionary(Of String, TrafficNodeDiagram)

    Private _controllerStreams As Dictionary(Of String, SignalControllerNode)

    Private _links As Dictionary(Of String, DiagramLink)

    ''' <summary>
    ''' The matrices are kept in lists rather than dictionaries, so their Find methods scan them in
    ''' build order.
    ''' </summary>
    Private _localMatrices As List(Of OdMatrixNode)

    Private _wideAreaMatrices As List(Of AssignmentMatrixNode)

    Private _arms As Dictionary(Of String, ArmDiagramItem)

    Private _priorityJunctions As Dictionary(Of String, JunctionNodeBase)

    Private _priorityRoundabouts As Dictionary(Of String, JunctionNodeBase)

    Private _priorityCrossroads As Dictionary(Of String, JunctionNodeBase)

    Private _pedestrians As PedestrianCrossingWorld

    Private _models As List(Of LineNode)

#End Region 'Fields

#Region "Properties"

    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property

    ''' <summary>
    ''' The network sits at the top of the diagram tree, and reading its Parent always throws. Code
    ''' that walks up through Parent has to stop before it reaches the network.
    ''' </summary>
    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public ReadOnly Property XDataNodeItemTransytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
        Get
            Return Me._transytData
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Return Me._transytData
        End Get
    End Property

    ''' <summary>
    ''' This returns the dictionary's live Values view. Items added or removed later would show
    ''' through it, and once OnDisposing has run, the property fails because the dictionary is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ControllerStreams As ICollection(Of SignalControllerNode)
        Get
            Return Me._controllerStreams.Values
        End Get
    End Property

    Public ReadOnly Property TrafficNodes As ICollection(Of TrafficNodeDiagram)
        Get
            Return Me._trafficNodes.Values
        End Get
    End Property

    Public ReadOnly Property Links As ICollection(Of DiagramLink)
        Get
            Return Me._links.Values
        End Get
    End Property

    ''' <summary>
    ''' This returns the list itself, not a copy, typed as ICollection. The same holds for
    ''' WideAreaMatrices and models.
    ''' </summary>
    Public ReadOnly Property LocalMatrices As ICollection(Of OdMatrixNode)
        Get
            Return Me._localMatrices
        End Get
    End Property

    Public ReadOnly Property WideAreaMatrices As ICollection(Of AssignmentMatrixNode)
        Get
            Return Me._wideAreaMatrices
        End Get
    End Property

    Public ReadOnly Property Arms As ICollection(Of ArmDiagramItem)
        Get
            Return Me._arms.Values
        End Get
    End Property

    Public ReadOnly Property PriorityRoundabouts As ICollection(Of JunctionNodeBase)
        Get
            Return Me._priorityRoundabouts.Values
        End Get
    End Property

    Public ReadOnly Property PriorityJunctions As ICollection(Of JunctionNodeBase)
        Get
            Return Me._priorityJunctions.Values
        End Get
    End Property

    Public ReadOnly Property PriorityCrossroads As ICollection(Of JunctionNodeBase)
        Get
            Return Me._priorityCrossroads.Values
        End Get
    End Property

    Public ReadOnly Property pedestrians As PedestrianCrossingWorld
        Get
            Return Me._pedestrians
        End Get
    End Property

    ''' <summary>
    ''' The driving side is read from the file description on every call; it is not cached.
    ''' </summary>
    Public ReadOnly Property DrivingSide As DrivingSideSetting.DrivingSide
        Get
            Return Me.XDataNodeItemTransytData.FileDescription.DrivingSide.Value
        End Get
    End Property

    Public ReadOnly Property models As List(Of LineNode)
        Get
            Return Me._models
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Builds one diagram item per network item. Items that find each other by id are joined
    ''' afterwards in two stages: stage 0 gives every link and stream its controller and end
    ''' node, stage 1 resolves the connectors and start nodes, which read the upstream items' end
    ''' nodes. The arms follow the streams in each stage, since an arm's start node comes from its
    ''' streams' connectors. OnLoaded then lays the geometry out.
    ''' </summary>
    Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal transytDataIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        MyBase.New(diagramDataIn, transytDataIn)
        Me._diagramData = diagramDataIn
        Me._transytData = transytDataIn
        Dim network As TRANSYTDataModel.TRANSYTData.Network = transytDataIn.Network

        Me._trafficNodes = New Dictionary(Of String, TrafficNodeDiagram)
        ' Dictionary.Add rejects duplicates, so, for example, two traffic nodes with the same id
        ' stop construction at the second one.
        For Each xtrafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode In network.TrafficNodes.TrafficNodes
            Dim trafficNode As New TrafficNodeDiagram(diagramDataIn, Me, xtrafficNode)
            Me._trafficNodes.Add(trafficNode.ID, trafficNode)
        Next
        Me._controllerStreams = New Dictionary(Of String, SignalControllerNode)
        For Each xcontrollerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In network.ControllerStreams.ControllerStreams
            Dim controllerStream As New SignalControllerNode(diagramDataIn, Me, xcontrollerStream)
            Me._controllerStreams.Add(controllerStream.ID, controllerStream)
        Next
        Me._links = New Dictionary(Of String, DiagramLink)
        For Each xlink As TRANSYTDataModel.TRANSYTData.Link In network.Links.Links
            Dim link As New DiagramLink(diagramDataIn, Me, xlink)
            Me._links.Add(link.ID, link)
        Next
        Me._arms = New Dictionary(Of String, ArmDiagramItem)
        For Each xarm As TRANSYTDataModel.TRANSYTData.Arm In network.Arms.Arms
            Dim arm As New ArmDiagramItem(diagramDataIn, Me, xarm)
            Me._arms.Add(arm.ID, arm)
        Next
        ' A local location may join a crossing's side, so the crossings are built before the matrices.
        Me._pedestrians = New PedestrianCrossingWorld(diagramDataIn, Me, network)
        Me._localMatrices = New List(Of OdMatrixNode)
        ' The location keys are added to each matrix's own Locations dictionary, so two matrices
        ' may reuse the same location id but one matrix may not.
        For Each xodMatrix As TRANSYTDataModel.TRANSYTData.ODMatrix In network.ODMatrices.ODMatrixs
            Dim odMatrix As New OdMatrixNode(diagramDataIn, Me, xodMatrix)
            ' Its locations, then each one's flow box (arrows to the others), are in place before the
            ' assignment matrices look them up.
            For Each xlocation As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation In xodMatrix.Locations.Locations
                Dim location As New LocalLocation(diagramDataIn, odMatrix, xlocation)
                odMatrix.Locations.Add(location.ID, location)
            Next
            For Each location As LocalLocation In odMatrix.Locations.Values
                location.FlowInfoBoxObject = New DiagramModel.LocationFlowInfoBox(diagramDataIn, location)
            Next
            Me._localMatrices.Add(odMatrix)
        Next
        Me._wideAreaMatrices = New List(Of AssignmentMatrixNode)
        For Each xassignmentMatrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix In network.AssignmentMatrices.AssignmentMatrixs
            Me._wideAreaMatrices.Add(New AssignmentMatrixNode(diagramDataIn, Me, xassignmentMatrix))
        Next
        Me._priorityJunctions = New Dictionary(Of String, JunctionNodeBase)
        ' T-junctions, roundabouts and crossroads are kept in three separate dictionaries. A
        ' T-junction and a roundabout may therefore share an id without clashing.
        For Each xtJunction As TRANSYTDataModel.TRANSYTData.TJunction In network.Priority.TJunctions.TJunctions
            Dim junction As New TJunctionNode(diagramDataIn, Me, xtJunction)
            Me._priorityJunctions.Add(junction.ID, junction)
        Next
        Me._priorityRoundabouts = New Dictionary(Of String, JunctionNodeBase)
        For Each xroundabout As TRANSYTDataModel.TRANSYTData.Roundabout In network.Priority.Roundabouts.Roundabouts
            Dim roundabout As New RoundaboutNode(diagramDataIn, Me, xroundabout)
            Me._priorityRoundabouts.Add(roundabout.ID, roundabout)
        Next
        Me._priorityCrossroads = New Dictionary(Of String, JunctionNodeBase)
        For Each xcrossroad As TRANSYTDataModel.TRANSYTData.CrossRoad In network.Priority.CrossRoads.CrossRoads
            Dim crossroad As New CrossRoadNode(diagramDataIn, Me, xcrossroad)
            Me._priorityCrossroads.Add(crossroad.ID, crossroad)
        Next
        Me._models = New List(Of LineNode)
        ' Netcon models are read from the data's Netcon section, not from Network, and are kept in
        ' a plain list.
        For Each xmodel As NetconModel In transytDataIn.Netcon.Models.Models
            Me._models.Add(New LineNode(diagramDataIn, Me, xmodel))
        Next

        ' Within each stage, all links run before any arm, and inside an arm its streams update
        ' before the arm itself. With links L1 and L2 and one arm holding streams S1 and S2, the
        ' order is L1, L2, S1, S2, arm at stage 0, then the same sequence at stage 1.
        For stage As Integer = 0 To 1
            For Each link As DiagramLink In Me._links.Values
                link.RunStage(stage)
            Next
            For Each arm As ArmDiagramItem In Me._arms.Values
                For Each trafficstream As TrafficstreamDiagramItem In arm.TrafficStreams
                    trafficstream.UpdateTrafficNodes(stage)
                Next
                arm.ProcessUpdate(stage)
            Next
        Next

        ' OnLoaded is called here directly, so geometry exists as soon as the constructor returns.
        Me.OnLoaded()
    End Sub

    ''' <summary>
    ''' Each group is tested for Nothing before its items are disposed and set to Nothing
    ''' afterwards. A second call therefore finds every group cleared and disposes nothing twice.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._transytData = Nothing
        If Me._localMatrices IsNot Nothing Then
            For Each localMatrix As OdMatrixNode In Me._localMatrices
                localMatrix.Dispose()
            Next
        End If
        Me._localMatrices = Nothing
        If Me._wideAreaMatrices IsNot Nothing Then
            For Each wideAreaMatrix As AssignmentMatrixNode In Me._wideAreaMatrices
                wideAreaMatrix.Dispose()
            Next
        End If
        Me._wideAreaMatrices = Nothing
        If Me._links IsNot Nothing Then
            For Each link As DiagramLink In Me._links.Values
                link.Dispose()
            Next
        End If
        Me._links = Nothing
        If Me._trafficNodes IsNot Nothing Then
            For Each trafficNode As TrafficNodeDiagram In Me._trafficNodes.Values
                trafficNode.Dispose()
            Next
        End If
        Me._trafficNodes = Nothing
        If Me._controllerStreams IsNot Nothing Then
            For Each controllerStream As SignalControllerNode In Me._controllerStreams.Values
                controllerStream.Dispose()
            Next
        End If
        Me._controllerStreams = Nothing
        If Me._arms IsNot Nothing Then
            For Each arm As ArmDiagramItem In Me._arms.Values
                arm.Dispose()
            Next
        End If
        Me._arms = Nothing
        If Me._models IsNot Nothing Then
            For Each model As LineNode In Me._models
                model.Dispose()
            Next
        End If
        Me._models = Nothing
        If Me._priorityJunctions IsNot Nothing Then
            For Each junction As JunctionNodeBase In Me._priorityJunctions.Values
                junction.Dispose()
            Next
        End If
        Me._priorityJunctions = Nothing
        If Me._priorityRoundabouts IsNot Nothing Then
            For Each roundabout As JunctionNodeBase In Me._priorityRoundabouts.Values
                roundabout.Dispose()
            Next
        End If
        Me._priorityRoundabouts = Nothing
        If Me._priorityCrossroads IsNot Nothing Then
            For Each crossroad As JunctionNodeBase In Me._priorityCrossroads.Values
                crossroad.Dispose()
            Next
        End If
        Me._priorityCrossroads = Nothing
        If Me._pedestrians IsNot Nothing Then
            Me._pedestrians.Dispose()
        End If
        Me._pedestrians = Nothing
    End Sub

    ''' <summary>
    ''' A Nothing id is not guarded here: Dictionary.ContainsKey throws ArgumentNullException for
    ''' it. The same is true of the other dictionary lookups below.
    ''' </summary>
    Public Function FindControllerStream(id As String) As SignalControllerNode
        If Not Me._controllerStreams.ContainsKey(id) Then
            Return Nothing
        End If
        Return Me._controllerStreams.Item(id)
    End Function

    Public Function FindTrafficNode(id As String) As TrafficNodeDiagram
        If Not Me._trafficNodes.ContainsKey(id) Then
            Return Nothing
        End If
        Return Me._trafficNodes.Item(id)
    End Function

    Public Function FindLink(id As String) As DiagramLink
        If Not Me._links.ContainsKey(id) Then
            Return Nothing
        End If
        Return Me._links.Item(id)
    End Function

    Public Function FindArm(id As String) As ArmDiagramItem
        If Not Me._arms.ContainsKey(id) Then
            Return Nothing
        End If
        Return Me._arms.Item(id)
    End Function

    ''' <summary>
    ''' Returns Nothing when either id is Nothing or the arm is unknown, and otherwise asks the arm
    ''' for the stream. For example, a known arm with an unknown stream id gets whatever the arm's
    ''' FindTrafficstream returns.
    ''' </summary>
    Public Function FindTrafficStream(armId As String, streamId As String) As TrafficstreamDiagramItem
        If armId Is Nothing Or streamId Is Nothing Then
            Return Nothing
        End If
        Dim arm_number As ArmDiagramItem = Me.FindArm(armId)
        If arm_number Is Nothing Then
            Return Nothing
        End If
        Return arm_number.FindTrafficstream(streamId)
    End Function

    ''' <summary>
    ''' This is a linear scan in build order. If two matrices share an id, the one built first is
    ''' returned.
    ''' </summary>
    Public Function FindLocalMatrix(id As String) As OdMatrixNode
        Dim result As OdMatrixNode
        For Each current As OdMatrixNode In Me._localMatrices
            If current.ID = id Then
                result = current
                Return result
            End If
        Next
        result = Nothing
        Return result
    End Function

    Public Function FindWideAreaMatrix(id As String) As AssignmentMatrixNode
        Dim result As AssignmentMatrixNode
        For Each current As AssignmentMatrixNode In Me._wideAreaMatrices
            If current.ID = id Then
                result = current
                Return result
            End If
        Next
        result = Nothing
        Return result
    End Function

    ''' <summary>
    ''' The crossing is found through the side's PedestrianId, so two sides with the same
    ''' PedestrianId resolve to the same crossing view.
    ''' </summary>
    Public Function FindPedestrianCrossing(pedestrianSide As PedestrianSideId) As PedestrianCrossingView
        If pedestrianSide Is Nothing Then
            Return Nothing
        End If
        Return Me._pedestrians.FindPedestrianCrossing(pedestrianSide.PedestrianId)
    End Function

    ''' <summary>
    ''' Geometry refreshes in this order: links, arms, crossings, traffic nodes, then controller
    ''' streams. Only after all of them have been refreshed is Recalculate called once.
    ''' </summary>
    Public Overrides Sub OnLoaded()
        MyBase.OnLoaded()
        For Each link As DiagramLink In Me.Links
            link.UpdateLineGeometry()
        Next
        For Each arm As ArmDiagramItem In Me.Arms
            arm.RefreshGeometry()
        Next
        For Each crossing As PedestrianCrossingView In Me.pedestrians.PedestrianCrossings
            crossing.RefreshLine()
        Next
        For Each trafficNode As TrafficNodeDiagram In Me.TrafficNodes
            trafficNode.RefreshPosition()
        Next
        For Each controllerStream As SignalControllerNode In Me.ControllerStreams
            controllerStream.RefreshPosition()
        Next
        Me.Recalculate()
    End Sub

    Protected Overrides Sub OnPreRaise()
    End Sub

    Protected Overrides Sub OnRebuilt()
        MyBase.OnRebuilt()
    End Sub

    ''' <summary>
    ''' Unlike OnLoaded, this also reaches the matrices, the priority junctions and the Netcon
    ''' models. Controller streams and traffic nodes go before links and arms.
    ''' </summary>
    Protected Overrides Sub OnRecalculated()
        MyBase.OnRecalculated()
        For Each controllerStream As SignalControllerNode In Me.ControllerStreams
            controllerStream.Recalculate()
        Next
        For Each trafficNode As TrafficNodeDiagram In Me.TrafficNodes
            trafficNode.Recalculate()
        Next
        For Each link As DiagramLink In Me.Links
            link.Recalculate()
        Next
        For Each arm As ArmDiagramItem In Me.Arms
            arm.Recalculate()
        Next
        Me.pedestrians.Recalculate()
        For Each localMatrix As OdMatrixNode In Me.LocalMatrices
            localMatrix.Recalculate()
        Next
        For Each wideAreaMatrix As AssignmentMatrixNode In Me.WideAreaMatrices
            wideAreaMatrix.Recalculate()
        Next
        For Each junction As JunctionNodeBase In Me.PriorityJunctions
            junction.Recalculate()
        Next
        For Each crossroad As JunctionNodeBase In Me.PriorityCrossroads
            crossroad.Recalculate()
        Next
        For Each roundabout As JunctionNodeBase In Me.PriorityRoundabouts
            roundabout.Recalculate()
        Next

        For Each model As LineNode In Me.models
            model.Recalculate()
        Next

    End Sub

    ''' <summary>
    ''' For each link, its own text labels are updated first, then the text on each of its upstream
    ''' connectors. Each arm's streams are handled the same way.
    ''' </summary>
    Public Sub ResolveUpstreamConnections()
        For Each link As DiagramLink In Me.Links
            link.UpdateTextLabels()
            For Each linkConnector As LinkSourceConnector In link.UpstreamConnections
                linkConnector.UpdateConnectorText()
            Next
        Next
        For Each arm As ArmDiagramItem In Me.Arms
            For Each trafficStream As TrafficstreamDiagramItem In arm.TrafficStreams
                trafficStream.UpdateTextLabels()
                For Each streamConnector As TrafficStreamSourceConnector In trafficStream.UpstreamConnections
                    streamConnector.UpdateConnectorText()
                Next
            Next
        Next
    End Sub
#End Region 'Methods

#Region "Nested Types"
    ''' <summary>
    ''' Set is written in brackets because it is a VB keyword. Unset is 0, the default value of a
    ''' new ToggleState.
    ''' </summary>
    Public Enum ToggleState
        Unset = 0
        [Set] = 1
    End Enum

#End Region 'Nested Types
End Class
End Namespace
