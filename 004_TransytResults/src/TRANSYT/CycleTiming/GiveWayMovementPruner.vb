' Keeps the give-way movements of traffic streams in step with the streams they feed.
' RemoveOpposedGiveWayMovements walks every arm's streams and passes qualifying ones to
' SyncMovements, which edits that stream's movement list in place: stale and repeated movements
' are removed and missing destinations get new movements.
Imports Utilities
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace Transyt.CycleTiming
Friend Class GiveWayMovementPruner

    Public Shared Sub RemoveOpposedGiveWayMovements(dataFile As DataFileTransyt)
        For Each arm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                ' Streams that are not give-way, or whose opposed traffic is not described by
                ' movements, are left unchanged.
                If Not (stream.IsGiveWay.Value) OrElse Not (stream.GiveWayData.OpposedTraffic.Value = MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement) Then Continue For
                GiveWayMovementPruner.SyncMovements(dataFile, stream)
            Next
        Next


    End Sub

    ''' <summary>
    ''' The first movement per destination goes into the dictionary and later ones into the
    ''' duplicate list; each downstream stream then removes its match or is queued for creation. For
    ''' movements to A, A, B and downstream streams A and C, the second A and B are removed and a
    ''' movement to C is added.
    ''' </summary>
    Private Shared Sub SyncMovements(dataFile As DataFileTransyt, stream As TrafficStream)
        Dim str As String
        Dim lst As Dictionary(Of String, Movement) = New Dictionary(Of String, Movement)()
        Dim movements As List(Of Movement) = New List(Of Movement)()
        For Each movement As Movement In stream.GiveWayData.Movements

            If Not (lst.ContainsKey(movement.DestinationTrafficStream.Value)) Then
                lst.Add(movement.DestinationTrafficStream.Value, movement)
            Else
                movements.Add(movement)
            End If
        Next

        Dim strs As List(Of String) = New List(Of String)()
        For Each downstreamTrafficStreamObj As TrafficStreamSourcesSource In stream.DownstreamTrafficStreamObjs
            str = CType(CObj(downstreamTrafficStreamObj.Downstream), TrafficStream).DisplayID.ToString()
            If Not (lst.ContainsKey(str)) Then
                strs.Add(str)
            Else
                lst.Remove(str)
            End If
        Next

        For Each unmatchedMovement As Movement In lst.Values
            stream.GiveWayData.Movements.Remove(unmatchedMovement)
        Next

        For Each duplicateMovement As Movement In movements
            stream.GiveWayData.Movements.Remove(duplicateMovement)
        Next

        For Each trafficStreamId As String In strs
            DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of Movement)(dataFile, stream.GiveWayData, True, False).DestinationTrafficStream.Value = trafficStreamId
        Next

    End Sub

End Class
End Namespace
