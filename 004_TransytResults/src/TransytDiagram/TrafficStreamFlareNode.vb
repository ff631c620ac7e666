' Wraps one flare from a traffic stream's data model as a diagram node placed under that stream's
' diagram item. It exposes the flare model, both as IModelObject and in its concrete type, and
' derives an ID from the flare's index. The lifecycle hooks are empty except disposal, which
' clears all three references.
Imports Core
Imports DiagramNodes

Namespace TransytDiagram
Public Class TrafficStreamFlareNode
    Inherits DiagramNode

    Private m_diagramData As TransytDiagramData
    Private m_trafficStream As TrafficstreamDiagramItem
    Private m_flare As TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare
    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return Me.m_diagramData
        End Get
    End Property

    ''' <summary>
    ''' Returns the same field as DiagramData, but typed as TransytDiagramData so callers need no
    ''' cast.
    ''' </summary>
    Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
        Get
            Return Me.m_diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return Me.m_trafficStream
        End Get
    End Property

    Public ReadOnly Property ParentTrafficStream As TrafficstreamDiagramItem
        Get
            Return Me.m_trafficStream
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Return Me.m_flare
        End Get
    End Property

    Public ReadOnly Property xDataFlare As TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare
        Get
            Return Me.m_flare
        End Get
    End Property

    ''' <summary>
    ''' Converts the flare's model index to a string, so index 2 gives "2". After disposal m_flare
    ''' is Nothing and this throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property ID As String
        Get
            Return Me.xDataFlare.Index.Value.ToString()
        End Get
    End Property

    Public Sub New(diagramDataIn As TransytDiagramData, parentIn As TrafficstreamDiagramItem, xFlareIn As TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare)
        Me.m_diagramData = diagramDataIn
        Me.m_trafficStream = parentIn
        Me.m_flare = xFlareIn
    End Sub

    Protected Overrides Sub OnDisposing()
        Me.m_diagramData = Nothing
        Me.m_trafficStream = Nothing
        Me.m_flare = Nothing
    End Sub

    Protected Overrides Sub OnPreRaise()
    End Sub

    Protected Overrides Sub OnRebuilt()
    End Sub

    Protected Overrides Sub OnRecalculated()
    End Sub
End Class
End Namespace
