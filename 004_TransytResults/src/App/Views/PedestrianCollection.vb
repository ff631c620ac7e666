' Holds the views of a diagram's pedestrian crossings and crossing connectors, builds them from
' the model world, and passes rendering, rebuilding and overlay calls down to them. Crossing views
' are keyed by ID so connectors and outside callers can look them up. SetUpLinkReferences must run
' after every view exists, because it resolves each crossing's references and hands each connector
' the views of its two crossings. Draw and Update visit crossings before connectors, and
' ClearReferences disposes both sets.
Imports DiagramRendering
Imports TransytDiagram

Namespace App.Views
''' <summary>
''' Holds the views of every pedestrian crossing and crossing connector of the diagram, built from
''' its pedestrian world, and draws them.
''' </summary>
Public Class PedestrianCollection
    Inherits DiagramElement

    Private _parentWorld As NetworkViewModel
    Private _netconDataTransyt As TransytNetconView
    ''' <summary>
    ''' Keyed by crossing ID; the value type is the view class of this namespace, while the model
    ''' class of the same name is written with its TransytDiagram qualifier.
    ''' </summary>
    Private _crossings As New Dictionary(Of String, PedestrianCrossingView)
    Private _connectors As New List(Of PedestrianCrossingConnectorView)

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld As NetworkViewModel
        Get
            Return _parentWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property PedestrianWorld As PedestrianCrossingWorld
        Get
            Return DirectCast(_diagramObject, PedestrianCrossingWorld)
        End Get
    End Property

    Public ReadOnly Property PedestrianCrossings As ICollection(Of PedestrianCrossingView)
        Get
            Return _crossings.Values
        End Get
    End Property

    Public ReadOnly Property PedestrianConnectors As ICollection(Of PedestrianCrossingConnectorView)
        Get
            Return _connectors
        End Get
    End Property

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal pedestriansIn As PedestrianCrossingWorld)
        MyBase.New(netconDataIn, pedestriansIn)
        _parentWorld = parentIn
        _netconDataTransyt = netconDataIn
        ' Dictionary.Add throws ArgumentException if two model crossings share an ID, so IDs must
        ' be unique.
        For Each crossing As TransytDiagram.PedestrianCrossingView In pedestriansIn.PedestrianCrossings
            _crossings.Add(crossing.ID, New PedestrianCrossingView(netconDataIn, Me, crossing))
        Next
        For Each connector As PedestrianConnector In pedestriansIn.CrossingConnectors
            ' Connector views are built before their crossing views are linked; SetCrossings runs
            ' later in SetUpLinkReferences.
            _connectors.Add(New PedestrianCrossingConnectorView(netconDataIn, Me, connector))
        Next
    End Sub

    Protected Overrides Sub ClearReferences()
        ' Children are disposed before the collections are cleared, since this collection created
        ' them.
        For Each crossing As PedestrianCrossingView In _crossings.Values
            crossing.Dispose()
        Next
        _crossings.Clear()
        For Each connector As PedestrianCrossingConnectorView In _connectors
            connector.Dispose()
        Next
        _connectors.Clear()
        _parentWorld = Nothing
        _netconDataTransyt = Nothing
    End Sub

    ''' <summary>
    ''' Joins each crossing to its traffic node and controller stream views and each connector to
    ''' the views of the crossings it links. Every view of the world must exist.
    ''' </summary>
    Public Sub SetUpLinkReferences()
        For Each crossing As PedestrianCrossingView In _crossings.Values
            ' Crossings resolve first; connectors then look the crossing views up by ID.
            crossing.ResolveReferences(1)
        Next
        For Each connector As PedestrianCrossingConnectorView In _connectors
            ' FindView returns Nothing for a missing model crossing or an ID with no view, so
            ' SetCrossings can receive Nothing for either end.
            connector.SetCrossings(FindView(connector.Connection.CrossingA), FindView(connector.Connection.CrossingB))
        Next
    End Sub

    Private Function FindView(ByVal crossing As TransytDiagram.PedestrianCrossingView) As PedestrianCrossingView
        If crossing Is Nothing Then
            Return Nothing
        End If
        Return PedestrianPriorityCrossingFromID(crossing.ID)
    End Function

    Public Function PedestrianPriorityCrossingFromID(ByVal crossingId As String) As PedestrianCrossingView
        Dim found As PedestrianCrossingView = Nothing
        ' The null check keeps a Nothing ID from reaching TryGetValue, which throws
        ' ArgumentNullException for a null key.
        If crossingId IsNot Nothing AndAlso _crossings.TryGetValue(crossingId, found) Then
            Return found
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The connector with the given index, or Nothing.
    ''' </summary>
    Public Function PedestrianCrossingFromStageNo(ByVal connectorIndex As Integer) As PedestrianCrossingConnectorView
        ' Linear search on the connector's Connection.Index, returning the first match.
        For Each connector As PedestrianCrossingConnectorView In _connectors
            If connector.Connection.Index = connectorIndex Then
                Return connector
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Crossings draw before the connectors that join them.
    ''' </summary>
    Protected Overrides Sub Draw()
        For Each crossing As PedestrianCrossingView In _crossings.Values
            crossing.Render()
        Next
        For Each connector As PedestrianCrossingConnectorView In _connectors
            connector.Render()
        Next
    End Sub

    Protected Overrides Sub Update()
        ' Same order as Draw: crossings rebuild before connectors.
        For Each crossing As PedestrianCrossingView In _crossings.Values
            crossing.ReconstructGraphics()
        Next
        For Each connector As PedestrianCrossingConnectorView In _connectors
            connector.ReconstructGraphics()
        Next
    End Sub

    ''' <summary>
    ''' Draws each crossing's signal state over everything drawn in the flat pass.
    ''' </summary>
    Public Sub AfterObjectRefresh()
        For Each crossing As PedestrianCrossingView In _crossings.Values
            crossing.UpdateOverlays()
        Next
    End Sub

End Class
End Namespace
