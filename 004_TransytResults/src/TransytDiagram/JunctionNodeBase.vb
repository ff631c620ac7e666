' Shared base for junction diagram nodes that keeps four lists: entering links, entering traffic
' streams, exiting links and exiting traffic streams. Subclasses refill these in their OnPreRaise
' by calling ClearLists and then the Load or Add helpers. The helpers turn model items or ID
' strings into diagram items by looking them up in the context's WorldTransyt network, and
' silently skip anything that does not resolve. The base stores the diagram context and parent
' network for its subclasses, and its rebuild and recalculate hooks do nothing.
Option Strict On

Namespace TransytDiagram
    ''' <summary>
    '''     Defines functionality for traffic nodes, 
    ''' </summary>
    Public MustInherit Class JunctionNodeBase
        Inherits DiagramNodes.DiagramNode

        ''' <summary>
        ''' Typed context returned by both DiagramData and DiagramDataTransyt; every lookup below
        ''' resolves IDs through its WorldTransyt.
        ''' </summary>
        Private diagramData2 As TransytDiagramData
        Private parentWorldJunction As TransytNetwork


        ''' <summary>
        ''' These lists are refilled by subclasses in OnPreRaise; the public getters return these
        ''' same list instances, so callers see later refills and can change the contents
        ''' themselves.
        ''' </summary>
        Protected _enteringLinks As New List(Of DiagramLink)
        Protected _enteringTrafficstreams As New List(Of TrafficstreamDiagramItem)

        Protected _exitingLinks As New List(Of DiagramLink)
        Protected _exitingTrafficstreams As New List(Of TrafficstreamDiagramItem)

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
        ''' The junction's unique ID, read from its model item.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                ' DirectCast requires the subclass's model item to implement
                ' Core.IUniquelyIdentified, otherwise an InvalidCastException is thrown.
                Return DirectCast(Me.XDataNodeItem, Core.IUniquelyIdentified).UniqueID.Value
            End Get
        End Property

        Public ReadOnly Property EnteringLinks() As List(Of DiagramLink)
            Get
                Return _enteringLinks
            End Get
        End Property

        Public ReadOnly Property EnteringTrafficstreams() As List(Of TrafficstreamDiagramItem)
            Get
                Return _enteringTrafficstreams
            End Get
        End Property

        Public ReadOnly Property ExitingLinks() As List(Of DiagramLink)
            Get
                Return _exitingLinks
            End Get
        End Property

        Public ReadOnly Property ExitingTrafficstreams() As List(Of TrafficstreamDiagramItem)
            Get
                Return _exitingTrafficstreams
            End Get
        End Property

        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork)
            MyBase.New()
            Me.diagramData2 = diagramDataIn
            Me.parentWorldJunction = parentIn

        End Sub

        ''' <summary>
        ''' Subclasses call this before releasing their own model reference; only the link list
        ''' fields are set to Nothing here.
        ''' </summary>
        Protected Overrides Sub OnDisposing()
            diagramData2 = Nothing
            parentWorldJunction = Nothing
            _enteringLinks = Nothing
            _exitingLinks = Nothing
        End Sub

        ''' <summary>
        ''' Junction nodes do no rebuild or recalculation work of their own, so both hooks are
        ''' empty.
        ''' </summary>
        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
        End Sub

        ''' <summary>
        ''' Called at the start of each subclass OnPreRaise so the lists reflect only the current
        ''' model state.
        ''' </summary>
        Protected Sub ClearLists()
            _enteringTrafficstreams.Clear()
            _enteringLinks.Clear()
            _exitingTrafficstreams.Clear()
            _exitingLinks.Clear()

        End Sub

        ''' <summary>
        ''' Resolves one ID string into a diagram item and appends it to the entering lists. For
        ''' Link the string goes straight to FindLink; for TrafficStream it is first parsed by
        ''' ArmTrafficStreamId into arm and stream parts, which FindTrafficStream takes separately.
        ''' An ID that resolves to Nothing is skipped silently, and any other type value throws
        ''' NotImplementedException.
        ''' </summary>
        Protected Sub AddEnteringItem(ByVal item As String, ByVal itemType As TransytResults.TrafficStreamTypeSetting.TrafficStreamType)
            Dim it As String = item
            Select Case itemType
                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.Link
                    Dim xdn As DiagramLink

                    xdn = DiagramDataTransyt.WorldTransyt.FindLink(it)

                    If (xdn Is Nothing) Then
                        Exit Sub
                    Else
                        _enteringLinks.Add(xdn)
                    End If
                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.TrafficStream
                    Dim stData As New App.TransytHelpers.ArmTrafficStreamId(it)
                    Dim xdx As TrafficstreamDiagramItem
                    xdx = DiagramDataTransyt.WorldTransyt.FindTrafficStream(stData.Arm, stData.TrafficStream)

                    If (xdx Is Nothing) Then
                        Exit Sub
                    Else
                        _enteringTrafficstreams.Add(xdx)
                    End If
                Case Else
                    Throw New NotImplementedException("Unknown Item Type!")

            End Select
        End Sub

        ''' <summary>
        ''' Same resolution rules as AddEnteringItem, but appending to the exiting lists; the two
        ''' must be changed together if lookup rules change.
        ''' </summary>
        Protected Sub AddExitingItem(ByVal item As String, ByVal itemType As TransytResults.TrafficStreamTypeSetting.TrafficStreamType)
            Dim it As String = item
            Select Case itemType
                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.Link
                    Dim xdn As DiagramLink

                    xdn = DiagramDataTransyt.WorldTransyt.FindLink(it)

                    If (xdn Is Nothing) Then
                        Exit Sub
                    Else
                        _exitingLinks.Add(xdn)
                    End If
                Case TransytResults.TrafficStreamTypeSetting.TrafficStreamType.TrafficStream
                    Dim stData As New App.TransytHelpers.ArmTrafficStreamId(it)
                    Dim xdx As TrafficstreamDiagramItem
                    xdx = DiagramDataTransyt.WorldTransyt.FindTrafficStream(stData.Arm, stData.TrafficStream)

                    If (xdx Is Nothing) Then
                        Exit Sub
                    Else
                        _exitingTrafficstreams.Add(xdx)
                    End If
                Case Else
                    Throw New NotImplementedException("Unknown Item Type!")

            End Select
        End Sub

        ''' <summary>
        ''' Model traffic streams are matched to diagram items through the arm and stream parts of
        ''' their DisplayID. Null entries and streams with no diagram counterpart are skipped, so
        ''' the list can end up shorter than the input. Items are appended without clearing, so
        ''' callers clear first.
        ''' </summary>
        Protected Sub LoadEnteringTrafficstreams(ByVal itemsList As ICollection(Of TRANSYTDataModel.TRANSYTData.TrafficStream))
            For Each item As TRANSYTDataModel.TRANSYTData.TrafficStream In itemsList
                If (Not item Is Nothing) Then
                    Dim idObj As App.TransytHelpers.ArmTrafficStreamId = item.DisplayID
                    Dim xdx As TrafficstreamDiagramItem = DiagramDataTransyt.WorldTransyt.FindTrafficStream(idObj.Arm, idObj.TrafficStream)
                    If (Not xdx Is Nothing) Then
                        _enteringTrafficstreams.Add(xdx)
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Links are matched by their UniqueID through FindLink; null entries and unmatched links
        ''' are skipped.
        ''' </summary>
        Protected Sub LoadEnteringLinks(ByVal itemsList As ICollection(Of TRANSYTDataModel.TRANSYTData.Link))
            For Each item As TRANSYTDataModel.TRANSYTData.Link In itemsList
                If (Not item Is Nothing) Then
                    Dim xdn As DiagramLink = DiagramDataTransyt.WorldTransyt.FindLink(item.UniqueID.Value)
                    If (Not xdn Is Nothing) Then
                        _enteringLinks.Add(xdn)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Mirror of LoadEnteringTrafficstreams for the exiting side.
        ''' </summary>
        Protected Sub LoadExitingTrafficstreams(ByVal itemsList As ICollection(Of TRANSYTDataModel.TRANSYTData.TrafficStream))
            For Each item As TRANSYTDataModel.TRANSYTData.TrafficStream In itemsList
                If (Not item Is Nothing) Then
                    Dim idObj As App.TransytHelpers.ArmTrafficStreamId = item.DisplayID
                    Dim xdx As TrafficstreamDiagramItem = DiagramDataTransyt.WorldTransyt.FindTrafficStream(idObj.Arm, idObj.TrafficStream)
                    If (Not xdx Is Nothing) Then
                        _exitingTrafficstreams.Add(xdx)
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Mirror of LoadEnteringLinks for the exiting side.
        ''' </summary>
        Protected Sub LoadExitingLinks(ByVal itemsList As ICollection(Of TRANSYTDataModel.TRANSYTData.Link))
            For Each item As TRANSYTDataModel.TRANSYTData.Link In itemsList
                If (Not item Is Nothing) Then
                    Dim xdn As DiagramLink = DiagramDataTransyt.WorldTransyt.FindLink(item.UniqueID.Value)
                    If (Not xdn Is Nothing) Then
                        _exitingLinks.Add(xdn)
                    End If
                End If
            Next

        End Sub

    End Class
End Namespace
