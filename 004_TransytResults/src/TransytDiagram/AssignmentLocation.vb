' Diagram node for one location of an assignment matrix, tied to its model location object. On
' construction it places itself on the world grid. When the model names both an OD matrix and a
' location inside it, it links itself to the matching LocalLocation node through a
' WideAreaLocalLocation held in Connections. Recalculating the node makes each such connection
' raise a rebuild event, and disposing it disposes those connections.
Imports Core
Imports DiagramNodes
Imports Positioning

Namespace TransytDiagram

    ''' <summary>
    ''' X-LINKED TO: ASSIGNMNET MATRIX LOCATIONS LOCATION
    ''' </summary>
    Public Class AssignmentLocation
        Inherits DiagramNode

#Region "Backing Fields"
        Private _diagramData As TransytDiagramData
        Private _parentMatrix As AssignmentMatrixNode
        Private _xLocation As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation
        Private _position As PositionVector
#End Region

#Region "Private Variables"
        ''' <summary>
        ''' Holds at most one entry, under the fixed key "1", because the constructor adds only
        ''' once.
        ''' </summary>
        Private _connections As Dictionary(Of String, WideAreaLocalLocation) = New Dictionary(Of String, WideAreaLocalLocation)
#End Region

#Region "Constructor"

        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As AssignmentMatrixNode, ByVal xassignmentLocationIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)
            ' The parent and model fields must be set first, because the position and lookups
            ' below read them through ParentAssignmentMatrix and
            ' xDataNodeItemAssignmentMatrixLocation.
            _diagramData = diagramDataIn
            _parentMatrix = parentIn
            _xLocation = xassignmentLocationIn

            _position = New PositionVector(xDataNodeItemAssignmentMatrixLocation.Netcon.Position, ParentAssignmentMatrix.ParentWorld.Grid)

            Dim odMatrixId As String = xDataNodeItemAssignmentMatrixLocation.ODMatrixID.Value
            Dim odLocationId As String = xDataNodeItemAssignmentMatrixLocation.ODLocationID.Value

            ' If either ID is empty, the location is not tied to an OD matrix and Connections
            ' stays empty.
            Dim hasMatrixId As Boolean = odMatrixId <> ""
            If hasMatrixId Then
                Dim hasLocationId As Boolean = odLocationId <> ""
                If hasLocationId Then
                    Dim odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix = diagramDataIn.DataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs(odMatrixId)
                    ' Both the matrix and the location must exist in the model data; if either
                    ' lookup gives Nothing, no connection is made.
                    Dim locationExists As Boolean = odmatrix IsNot Nothing AndAlso odmatrix(odLocationId) IsNot Nothing

                    If locationExists Then
                        ' Expects the diagram world to already hold an OD matrix node for this ID,
                        ' with this location in its Locations dictionary. A missing key makes the
                        ' dictionary indexer throw KeyNotFoundException.
                        Dim od_loc As LocalLocation = Me.ParentAssignmentMatrix.ParentWorld.FindLocalMatrix(odMatrixId).Locations.Item(odLocationId)

                        _connections.Add("1", New WideAreaLocalLocation(diagramDataIn, Me, od_loc))

                    End If
                End If
            End If

        End Sub
#End Region

#Region "Public Properties"
        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return DiagramDataTransyt
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return ParentAssignmentMatrix
            End Get
        End Property

        Public ReadOnly Property ParentAssignmentMatrix As AssignmentMatrixNode
            Get
                Return _parentMatrix
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
            Get
                Return _diagramData
            End Get
        End Property

        Public ReadOnly Property Connections As IDictionary(Of String, WideAreaLocalLocation)
            Get
                Return _connections
            End Get
        End Property

        ''' <summary>
        ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Return DirectCast(Me.xDataNodeItemAssignmentMatrixLocation, Core.IUniquelyIdentified).UniqueID.Value
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _xLocation
            End Get
        End Property

        Public ReadOnly Property xDataNodeItemAssignmentMatrixLocation As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation
            Get
                Return _xLocation
            End Get
        End Property

        Public ReadOnly Property position As PositionVector
            Get
                Return _position
            End Get
        End Property

#End Region


#Region "IDisposable Support"
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentMatrix = Nothing
            _xLocation = Nothing
            _position = Nothing
            ' Connections belong to this node, so each is disposed before the dictionary is
            ' released; Nothing entries are skipped.
            For Each _connection As WideAreaLocalLocation In _connections.Values()
                If _connection IsNot Nothing Then _connection.Dispose()
            Next
            _connections = Nothing
        End Sub

#End Region

#Region "Overrides"

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
            ' Rebuild events go only to the wide-area connections; the LocalLocation they point at
            ' is not recalculated from here.
            For Each _connection In _connections.Values
                _connection.RaiseRebuildEvent()
            Next
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub

#End Region

    End Class

End Namespace
