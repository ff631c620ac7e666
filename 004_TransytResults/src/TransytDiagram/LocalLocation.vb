' Diagram node for one location of an OD matrix; it wraps the model location and places it on the
' world grid. On construction it reads the model's comma-separated entry and exit ID lists.
' Through ConnectedItem, each ID that resolves in the network becomes a
' DiagramObjectLocalConnnection to a traffic stream, pedestrian crossing side or link, stored by
' ID for its direction. Recalculating the node recalculates every connection and then rebuilds its
' flow info box. Disposing it disposes every connection.
Imports App.TransytHelpers
Imports Core
Imports DiagramModel
Imports DiagramNodes
Imports Positioning
Imports TRANSYT.Netcon.DiagramDataNS

Namespace TransytDiagram
    ''' <summary>
    ''' X-LINKED TO: OD MATRIX LOCATIONS LOCATION
    ''' </summary>
    ''' <remarks></remarks>
    Public Class LocalLocation
        Inherits DiagramNode

#Region "Backing Fields"
        Private _diagramData As TransytDiagramData
        Private _parentMatrix As OdMatrixNode
        Private _xLocation As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation
        ''' <summary>
        ''' Public and never set by this class; it must be assigned before the node is recalculated,
        ''' because OnRecalculated calls Rebuild on it.
        ''' </summary>
        Public FlowInfoBoxObject As LocationFlowInfoBox
        Private _position As PositionVector
#End Region

#Region "Private Variables"
        ''' <summary>
        ''' Keyed by the raw ID string from the model list; IDs that do not resolve are left out.
        ''' </summary>
        Private _connectionsEntry As New Dictionary(Of String, DiagramObjectLocalConnnection)
        Private _connectionsExit As New Dictionary(Of String, DiagramObjectLocalConnnection)
#End Region

#Region "Constructor"
        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As OdMatrixNode, ByVal xodLocationIn As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)

            _diagramData = diagramDataIn
            _parentMatrix = parentIn

            _xLocation = xodLocationIn

            ' Needs _parentMatrix set above, because the grid is reached through
            ' ParentLocalMatrix.ParentWorld.
            _position = New PositionVector(xodLocationIn.Netcon.Position, ParentLocalMatrix.ParentWorld.Grid)

            ' Entries are handled before exits, each in list order; a repeated ID keeps its first
            ' connection and the later one is not added.
            For Each locationID In xodLocationIn.Entries.ValueCsv
                Dim connection As DiagramObjectLocalConnnection = ConnectedItem(locationID, ConnectionDirection.Entry)
                If Not connection Is Nothing AndAlso Not _connectionsEntry.ContainsKey(locationID) Then
                    _connectionsEntry.Add(locationID, connection)
                End If
            Next

            For Each locationID In xodLocationIn.Exits.ValueCsv
                Dim connection As DiagramObjectLocalConnnection = ConnectedItem(locationID, ConnectionDirection.[Exit])
                If Not connection Is Nothing AndAlso Not _connectionsExit.ContainsKey(locationID) Then
                    _connectionsExit.Add(locationID, connection)
                End If
            Next

        End Sub
#End Region

#Region "Public Properties"
        Public ReadOnly Property FlowInfoBox As DiagramModel.FlowInfoBox
            Get
                Return FlowInfoBoxObject
            End Get
        End Property

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return DiagramDataTransyt
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return ParentLocalMatrix
            End Get
        End Property

        Public ReadOnly Property ParentLocalMatrix As OdMatrixNode
            Get
                Return _parentMatrix
            End Get
        End Property

        ''' <summary>
        ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Return DirectCast(Me.XDataNodeItemLocation, Core.IUniquelyIdentified).UniqueID.Value
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _xLocation
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemLocation As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation
            Get
                Return _xLocation
            End Get
        End Property

        Public ReadOnly Property Position As PositionVector
            Get
                Return _position
            End Get
        End Property

        Public ReadOnly Property EntryConnections As IDictionary(Of String, DiagramObjectLocalConnnection)
            Get
                Return _connectionsEntry
            End Get
        End Property

        Public ReadOnly Property ExitConnections As IDictionary(Of String, DiagramObjectLocalConnnection)
            Get
                Return _connectionsExit
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Classifies an ID by its separator: the traffic-stream form first, then the
        ''' pedestrian-side form, otherwise a link ID. The model network must contain the item
        ''' before the diagram world is searched, and an ID missing from the model gives Nothing. If
        ''' the model has the item but the world lookup returns Nothing, the connection constructor
        ''' throws because no target is set.
        ''' </summary>
        Private Function ConnectedItem(ByVal id As String, ByVal direction As ConnectionDirection) As DiagramObjectLocalConnnection

            'Assign the connection object to the approriate connections object in the local matrix
            If ArmTrafficStreamId.HasSeparator(id) Then
                Dim connectionFacility As ArmTrafficStreamId = New ArmTrafficStreamId(id)
                If Not DiagramDataTransyt.DataFileTransyt.TransytData.Network.FindTrafficStream(connectionFacility) Is Nothing Then
                    Dim item As TrafficstreamDiagramItem = ParentLocalMatrix.ParentWorld.FindTrafficStream(connectionFacility.Arm, connectionFacility.TrafficStream)
                    ' Traffic-stream and link connections get an empty side string; only crossing
                    ' connections carry a side.
                    Dim connection As New DiagramObjectLocalConnnection(DiagramDataTransyt, Me, Nothing, item, Nothing, direction, "")
                    Return connection
                End If
            ElseIf PedestrianSideId.HasSeparator(id) Then
                Dim connectionPedestrianCrossing As PedestrianSideId = New PedestrianSideId(id)
                If Not DiagramDataTransyt.DataFileTransyt.TransytData.Network.FindPedestrianCrossing(connectionPedestrianCrossing) Is Nothing Then
                    Dim item As PedestrianCrossingView = ParentLocalMatrix.ParentWorld.FindPedestrianCrossing(connectionPedestrianCrossing)
                    ' OnlySideID supplies the side part of the ID, which the connection exposes as
                    ' PedestrianCrossingSide.
                    Dim connection As New DiagramObjectLocalConnnection(DiagramDataTransyt, Me, Nothing, Nothing, item, direction, connectionPedestrianCrossing.OnlySideID)
                    Return connection
                End If
            Else
                If Not DiagramDataTransyt.DataFileTransyt.TransytData.Network.FindLink(id) Is Nothing Then
                    Dim item As DiagramLink = ParentLocalMatrix.ParentWorld.FindLink(id)
                    Dim connection As New DiagramObjectLocalConnnection(DiagramDataTransyt, Me, item, Nothing, Nothing, direction, "")
                    Return connection
                End If

            End If

            Return Nothing
        End Function

#Region "Overrides"

#Region "IDisposable Support"
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentMatrix = Nothing
            _xLocation = Nothing
            _position = Nothing
            ' Connections belong to this location and are disposed here; each one disposes its
            ' connected item in turn.
            For Each _connection In _connectionsEntry.Values
                _connection.Dispose()
            Next
            _connectionsEntry = Nothing
            For Each _connection In _connectionsExit.Values
                _connection.Dispose()
            Next
            _connectionsExit = Nothing

        End Sub
#End Region

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
            For Each _connection In _connectionsEntry.Values
                _connection.Recalculate()
            Next
            For Each _connection In _connectionsExit.Values
                _connection.Recalculate()
            Next
            ' The info box is rebuilt last, after every entry and exit connection has been
            ' recalculated.
            FlowInfoBoxObject.Rebuild()
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub

#End Region

    End Class

End Namespace
