' Represents one entry or exit connection of an OD matrix location to a single network item: a
' link, a traffic stream or a pedestrian crossing side. LocalLocation builds these while reading
' its entry and exit ID lists, and keeps them in dictionaries keyed by ID. Each connection keeps
' back-references to the diagram data and to that parent location. GetConnectedItemId turns
' whichever item is set back into an ID string. Disposal tears down the connected item as well as
' the references.
Imports Core
Imports DiagramNodes
Imports TransytDiagram

Namespace TRANSYT.Netcon.DiagramDataNS
    ''' <summary>
    ''' X-Linked To: BUS ORIGIN and LINK SOURCES SOURCES GROUP DESTINATION source
    ''' </summary>
    Public Class DiagramObjectLocalConnnection
        Inherits DiagramItemBase

#Region "Backing Fields"
        Private _diagramData As TransytDiagramData
        Private _parentLocation As LocalLocation
        Private _entryOrExit As ConnectionDirection
        Private _link As DiagramLink
        Private _trafficStream As TrafficstreamDiagramItem
        Private _pedestrianCrossing As PedestrianCrossingView
        ''' <summary>
        ''' Side identifier for a pedestrian-crossing connection; LocalLocation passes an empty
        ''' string for link and traffic-stream connections.
        ''' </summary>
        Private _pedestrianCrossingSide As String
#End Region

#Region "Constructor"
        Public Sub New( _
         ByVal diagramDataIn As TransytDiagramData, _
         ByVal parentIn As LocalLocation, _
         ByVal linkIn As DiagramLink, _
         ByVal trafficstreamIn As TrafficstreamDiagramItem, _
         ByVal pedestrianCrossingIn As PedestrianCrossingView, _
         ByVal entryOrExitIn As ConnectionDirection, _
         ByVal pedestrianCrossingSideIn As String _
          )
            _diagramData = diagramDataIn
            _parentLocation = parentIn
            _trafficStream = trafficstreamIn
            _link = linkIn
            _pedestrianCrossing = pedestrianCrossingIn
            _pedestrianCrossingSide = pedestrianCrossingSideIn
            _entryOrExit = entryOrExitIn

            ' At least one target must be given or construction fails; a pedestrian crossing on
            ' its own is enough.
            If _trafficStream Is Nothing And _link Is Nothing And _pedestrianCrossing Is Nothing Then
                Throw New Exception("Connected to item missing!")
            End If

            ' A link and a traffic stream together are rejected. This check ignores the pedestrian
            ' crossing, so a crossing may still come with either one.
            If Not _trafficStream Is Nothing And Not _link Is Nothing Then
                Throw New Exception("Too many connected items!")
            End If
        End Sub
#End Region

#Region "Public Properties"
        Public ReadOnly Property PedestrianCrossingSide As String
            Get
                Return _pedestrianCrossingSide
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
                Return ParentLocalLocation
            End Get
        End Property

        Public ReadOnly Property ParentLocalLocation As LocalLocation
            Get
                Return _parentLocation
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                ' No model object backs a connection, so reading this always throws; use Link,
                ' TrafficStream or PedestrianCrossing instead.
                Throw New NotSupportedException
            End Get
        End Property

        Public ReadOnly Property TrafficStream As TrafficstreamDiagramItem
            Get
                Return _trafficStream
            End Get
        End Property

        Public ReadOnly Property Link As DiagramLink
            Get
                Return _link
            End Get
        End Property

        Public ReadOnly Property PedestrianCrossing As PedestrianCrossingView
            Get
                Return _pedestrianCrossing
            End Get
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Checks the link first, then the traffic stream, then the crossing, so the first non-null
        ''' one supplies the ID; the traffic stream gives its display ID string. The empty-string
        ''' result is reached only when all three are Nothing, which the constructor rules out until
        ''' disposal clears them.
        ''' </summary>
        Public Function GetConnectedItemId() As String
            Dim t As String
            If Not _link Is Nothing Then
                t = _link.ID
            ElseIf Not _trafficStream Is Nothing Then
                t = _trafficStream.DisplayIDString
            ElseIf Not _pedestrianCrossing Is Nothing Then
                t = _pedestrianCrossing.ID
            Else
                t = ""
            End If
            Return t
        End Function
#End Region

#Region "Overrides"

#Region "IDisposable Support"
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentLocation = Nothing

            ' Disposal here disposes the connected link, stream or crossing itself, not just this
            ' object's reference to it.
            If Not _link Is Nothing Then _link.Dispose()
            If Not _trafficStream Is Nothing Then _trafficStream.Dispose()
            If Not _pedestrianCrossing Is Nothing Then _pedestrianCrossing.Dispose()

            _link = Nothing
            _trafficStream = Nothing
            _pedestrianCrossing = Nothing

        End Sub
#End Region

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub

#End Region

    End Class
End Namespace
