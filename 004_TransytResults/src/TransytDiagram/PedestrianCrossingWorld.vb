' Holds the diagram views of a network's pedestrian crossings, keyed by crossing ID, and of its
' crossing connectors, keyed by model index. The constructor first builds every crossing and then
' every connector. Next it links each connector to the crossings named by its two IDs, placing it
' on side A or side B of each. Last, it applies phase 0 and then phase 1 to every crossing.
' Recalculation is forwarded to each crossing, and disposal disposes the crossing views.
Imports Core
Imports DiagramNodes

Namespace TransytDiagram
Public Class PedestrianCrossingWorld
    Inherits DiagramNode

    Private m_diagramData As TransytDiagramData
    Private m_parentWorld As TransytNetwork
    Private m_network As TRANSYTDataModel.TRANSYTData.Network
    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return Me.m_diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return Me.m_parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld As TransytNetwork
        Get
            Return Me.m_parentWorld
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Return Me.m_network
        End Get
    End Property

    ''' <summary>
    ''' Keys are crossing IDs; the constructor rejects duplicates, so each ID maps to exactly one
    ''' view.
    ''' </summary>
    Private m_crossings As Dictionary(Of String, PedestrianCrossingView) = New Dictionary(Of String, PedestrianCrossingView)()
    Public ReadOnly Property PedestrianCrossings As ICollection(Of PedestrianCrossingView)
        Get
            Return Me.m_crossings.Values
        End Get
    End Property

    Private m_connectors As Dictionary(Of Integer, PedestrianConnector) = New Dictionary(Of Integer, PedestrianConnector)()
    Public ReadOnly Property CrossingConnectors As ICollection(Of PedestrianConnector)
        Get
            Return Me.m_connectors.Values
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for an unknown ID instead of throwing; the connector wiring relies on this.
    ''' A Nothing ID makes ContainsKey throw ArgumentNullException.
    ''' </summary>
    Public Function FindPedestrianCrossing(crossingId As String) As PedestrianCrossingView
        Dim result As PedestrianCrossingView
        If Not Me.m_crossings.ContainsKey(crossingId) Then
            result = Nothing
        Else
            result = Me.m_crossings(crossingId)
        End If
        Return result
    End Function

    Public Function FindCrossingConnector(connectorIndex As Integer) As PedestrianConnector
        Dim result As PedestrianConnector
        If Not Me.m_connectors.ContainsKey(connectorIndex) Then
            result = Nothing
        Else
            result = Me.m_connectors(connectorIndex)
        End If
        Return result
    End Function

    Public Sub New(diagramDataIn As TransytDiagramData, parentIn As TransytNetwork, xtransytNetworkIn As TRANSYTDataModel.TRANSYTData.Network)
        Me.m_diagramData = diagramDataIn
        Me.m_parentWorld = parentIn
        Me.m_network = xtransytNetworkIn
        For Each crossingModel In Me.m_network.PedestrianCrossings.PedestrianCrossings
            Dim crossing As PedestrianCrossingView = New PedestrianCrossingView(Me.m_diagramData, Me, crossingModel)
            ' A repeated crossing ID throws and stops construction, leaving the world partly
            ' built.
            If Me.m_crossings.ContainsKey(crossing.ID) Then
                Throw New Exception("Error, Duplicate Crossing ID")
            End If

            Me.m_crossings.Add(crossing.ID, crossing)
        Next

        For Each connectorModel In Me.m_network.PedestrianCrossingConnectors.PedestrianCrossingConnectors
            Dim connector As PedestrianConnector = New PedestrianConnector(Me.m_diagramData, Me, connectorModel)
            ' Keyed by the model's IHasIndex index. A repeated index makes Dictionary.Add throw,
            ' and a model without IHasIndex makes DirectCast throw.
            Me.m_connectors.Add(DirectCast(connectorModel, Framework.DataModel.IHasIndex).Index.Value, connector)
        Next

        ' Runs only after all crossings and connectors exist, so every lookup can succeed. An ID
        ' that matches no crossing leaves that end as Nothing in SetCrossings and skips attaching
        ' it.
        For Each connector In Me.m_connectors.Values
            Dim crossingA As PedestrianCrossingView = Nothing
            Dim crossingB As PedestrianCrossingView = Nothing
            Dim iDA As CrossingId = connector.IDA
            Dim iDB As CrossingId = connector.IDB
            crossingA = Me.FindPedestrianCrossing(iDA.Id)
            crossingB = Me.FindPedestrianCrossing(iDB.Id)
            connector.SetCrossings(crossingA, crossingB)
            If crossingA IsNot Nothing Then
                ' Side 1 attaches the connector to the crossing's A side; any other value,
                ' including 0, attaches it to the B side.
                Select Case iDA.Side
                    Case 1
                        crossingA.AddConnectorA(connector)
                        Exit Select
                    Case Else
                        crossingA.AddConnectorB(connector)
                        Exit Select
                End Select
            End If

            If crossingB IsNot Nothing Then
                Select Case iDB.Side
                    Case 1
                        crossingB.AddConnectorA(connector)
                        Exit Select
                    Case Else
                        crossingB.AddConnectorB(connector)
                        Exit Select
                End Select
            End If
        Next

        ' Two separate passes, so every crossing has phase 0 applied before any crossing gets
        ' phase 1.
        For Each crossing In Me.PedestrianCrossings
            crossing.ApplyPhase(0)
        Next

        For Each crossing In Me.PedestrianCrossings
            crossing.ApplyPhase(1)
        Next
    End Sub

    ''' <summary>
    ''' Disposes every crossing view and then drops the dictionary; connectors are not disposed
    ''' here.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        For Each item In Me.m_crossings.Values
            item.Dispose()
        Next

        Me.m_crossings = Nothing
    End Sub

    Protected Overrides Sub OnRebuilt()
    End Sub

    Protected Overrides Sub OnRecalculated()
        For Each item In Me.PedestrianCrossings
            item.Recalculate()
        Next
    End Sub

    Protected Overrides Sub OnPreRaise()
    End Sub
End Class
End Namespace
