Imports TRANSYTDataModel.TRANSYTData
Imports App.TransytHelpers

Namespace TddPlotting
''' <summary>
''' Holds the items shown in the time-distance diagram, upstream first, and finds the model
''' approaches that carry each one's traffic.
''' </summary>
Friend Class TddController

    Private ReadOnly _dataFile As TRANSYT.DataFileNS.DataFileTransyt
    Private ReadOnly _items As New List(Of ControlItem)
    Private _timeSegment As Integer = 1

    ''' <summary>
    ''' The traffic the diagram's rows keep: None all links, Up normal traffic, Down buses, Left
    ''' trams and Right pedestrians. Links whose traffic type is set by their sources are always
    ''' kept.
    ''' </summary>
    Public Property TrafficMode As TddTrafficMode = TddTrafficMode.None

    ''' <summary>Raised when the items are replaced, so the diagram shows the new selection.</summary>
    Public Event ItemsChanged()

    Public Sub New(ByVal dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
        _dataFile = dataFileIn
    End Sub

    Public ReadOnly Property Items As List(Of ControlItem)
        Get
            Return _items
        End Get
    End Property

    Public ReadOnly Property TimeSegment As Integer
        Get
            Return _timeSegment
        End Get
    End Property

    ''' <summary>
    ''' Replaces the items with those of the selected elements: links, traffic streams and path
    ''' segments as they are, and the items of a path in path order.
    ''' </summary>
    Public Sub SetItems(ByVal elements As List(Of ActiveDataNavigation.ActiveElement), ByVal timeSegmentIn As Integer)
        _items.Clear()
        _timeSegment = timeSegmentIn
        For Each element As ActiveDataNavigation.ActiveElement In elements
            AddItems(element.DataNode)
        Next
        RaiseEvent ItemsChanged()
    End Sub

    ''' <summary>
    ''' The node or its nearest ancestor that can be plotted is added.
    ''' </summary>
    Private Sub AddItems(ByVal node As Core.IModelObject)
        Dim current As Core.IModelObject = node
        While current IsNot Nothing
            If TypeOf current Is Link OrElse TypeOf current Is TrafficStream OrElse TypeOf current Is PathSegmentsPathSegment Then
                _items.Add(ControlItem.CreateFor(current))
                Return
            End If
            If TypeOf current Is TransytResults.IAssignmentPath Then
                For Each id As String In CType(current, TransytResults.IAssignmentPath).PathItems.ValueCsv
                    Dim pathItem As Core.IModelObject
                    If ArmTrafficStreamId.HasSeparator(id) Then
                        pathItem = ArmTrafficStreamId.GetTrafficStream(_dataFile.TransytData, New ArmTrafficStreamId(id))
                    Else
                        pathItem = ArmTrafficStreamId.GetLink(_dataFile.TransytData, id)
                    End If
                    If pathItem IsNot Nothing Then _items.Add(ControlItem.CreateFor(pathItem))
                Next
                Return
            End If
            current = current.Parent
        End While
    End Sub

    ''' <summary>
    ''' One group per item, with the approaches of the model that carry it. Items the model does
    ''' not hold get no approaches.
    ''' </summary>
    Public Function BuildLinkGroups(ByVal network As App.NetworkSimulation.INetwork) As List(Of LinkGroup)
        Dim groups As New List(Of LinkGroup)
        For Each item As ControlItem In _items
            Dim approaches As New List(Of NetworkModel.Approach)
            Dim owner As NetworkModel.SignalizedNetwork = Nothing
            For Each model As NetworkModel.SignalizedNetwork In network.InputData.networks
                If TypeOf item.DataNode Is Link Then
                    Dim link As Link = CType(item.DataNode, Link)
                    Dim approach As NetworkModel.Approach = model.FindLink(link)
                    If approach IsNot Nothing Then
                        owner = model
                        If MatchesTrafficMode(link) Then approaches.Add(approach)
                    End If
                ElseIf TypeOf item.DataNode Is TrafficStream Then
                    Dim stopline As NetworkModel.CtmLink = model.FindStoplineByStream(CType(item.DataNode, TrafficStream))
                    If stopline IsNot Nothing Then
                        owner = model
                        approaches.AddRange(stopline.Links)
                    End If
                End If
                If owner IsNot Nothing Then Exit For
            Next
            If owner Is Nothing Then owner = network.InputData.networks.FirstOrDefault()
            groups.Add(New LinkGroup(item, approaches, owner))
        Next
        Return groups
    End Function

    Private Function MatchesTrafficMode(ByVal link As Link) As Boolean
        Dim wanted As TransytResults.LinkTrafficTypeSetting.TrafficType
        Select Case TrafficMode
            Case TddTrafficMode.Up
                wanted = TransytResults.LinkTrafficTypeSetting.TrafficType.Normal
            Case TddTrafficMode.Down
                wanted = TransytResults.LinkTrafficTypeSetting.TrafficType.Bus
            Case TddTrafficMode.Left
                wanted = TransytResults.LinkTrafficTypeSetting.TrafficType.Tram
            Case TddTrafficMode.Right
                wanted = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian
            Case Else
                Return True
        End Select
        Return link.TrafficType.Value = wanted OrElse link.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.BySource
    End Function

End Class
End Namespace
