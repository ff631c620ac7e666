' Allocates OD matrix flows onto the network and, when there are two or more matrices, carries
' flows across points where one matrix's exits meet another's entries. Identifiers listed in every
' matrix location's Entries and Exits are indexed into two dictionaries. Each traffic stream's
' upstream sources are then checked against these by display ID. Where the upstream stream is in
' the exits index and the current stream is in the entries index, the upstream stream's
' per-segment PCU and vehicle flows are copied onto the source, as they stand after AllocateAll.
Imports System.Runtime.InteropServices
Imports TRANSYT.DataFileNS
Imports FlowAllocation
Imports TRANSYTDataModel

Namespace Transyt.CycleTiming
Friend Class OdMatrixLinker

#Region "Public Shared Methods"

    Public Shared Sub ProcessOdMatrices(ByVal dataFile As DataFileTransyt, ByVal allocationOption As Integer)

        OdMatrixAllocator.AllocateAll(dataFile.TransytData, allocationOption)

        ' A single matrix has no boundary with another matrix, so linking is skipped.
        If dataFile.TransytData.Network.ODMatrices.ODMatrixs.Count >= 2 Then
            ' Linking traffic streams associated with matrix entryies/exits with link exits/entries really only applies 
            ' when working with old dat files. By default only one matrix is created and attached to links.
            LinkODMatricesToTrafficStreams(dataFile)
        End If

    End Sub

#End Region

#Region "Private Shared Methods"

    Private Shared Sub LinkODMatricesToTrafficStreams(ByVal dataFile As DataFileTransyt)
        ' First find what matrices link in and out of which links
        Dim ExitsDict As New Dictionary(Of String, TransytData.ODMatrixLocationsLocation)
        Dim EntriesDict As New Dictionary(Of String, TransytData.ODMatrixLocationsLocation)

        ' Keys are the identifiers in the comma-separated lists. When an identifier appears in
        ' several locations, the first location met keeps it and later duplicates are ignored.
        For Each matrix As TransytData.ODMatrix In dataFile.TransytData.Network.ODMatrices.ODMatrixs
            For Each odMatrixLocation As TransytData.ODMatrixLocationsLocation In matrix.Locations.Locations
                For Each LK As String In odMatrixLocation.Entries.ValueCsv
                    If Not EntriesDict.ContainsKey(LK) Then EntriesDict.Add(LK, odMatrixLocation)
                Next

                For Each LK As String In odMatrixLocation.Exits.ValueCsv
                    If Not ExitsDict.ContainsKey(LK) Then ExitsDict.Add(LK, odMatrixLocation)
                Next
            Next
        Next

        ' Now go through all Traffic streams
        For Each ts As TransytData.TrafficStream In ReportPartialHelpers.GetTrafficStreams(dataFile.TransytData.Network)
            ' Find all upstream traffic streams for this traffic stream

            For Each uts As TransytData.TrafficStreamSourcesSource In ts.UpstreamTrafficStreamObj
                Dim upstreamStream As TransytData.TrafficStream = CType(uts.UpstreamObj, TransytData.TrafficStream)
                If upstreamStream IsNot Nothing Then
                    ' The upstream stream is looked up among exits and the current stream among
                    ' entries. Only whether a match exists matters; the returned locations are not
                    ' used further.
                    Dim uts_entrymat = OdMatrixLinker.FollowTowardsLinksToFindAttachedODMatrix(dataFile.TransytData, upstreamStream, ExitsDict)
                    Dim ts_exitmat = OdMatrixLinker.FollowTowardsLinksToFindAttachedODMatrix(dataFile.TransytData, ts, EntriesDict)

                    'Only match when both ex and entry are found
                    If uts_entrymat IsNot Nothing AndAlso ts_exitmat IsNot Nothing Then
                        Dim ii_max = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
                        ' With one time segment only index 1 is copied. Otherwise indices 0
                        ' through the segment count are copied, so 4 segments copy indices 0 to 4,
                        ' five entries in all.
                        Dim startIndex As Integer = If(ii_max = 1, 1, 0)
                        For i As Integer = startIndex To ii_max
                            uts.GetFlowAt(i).TotalFlowPCU.Value = upstreamStream.GetFlowAt(i).TotalFlowPCU.Value
                            uts.GetFlowAt(i).TotalFlowVeh.Value = upstreamStream.GetFlowAt(i).TotalFlowVeh.Value
                        Next
                    End If
                End If
            Next
        Next
    End Sub

    Private Shared Function FollowTowardsLinksToFindAttachedODMatrix(ByVal transytData As TransytData.TRANSYTDATA, ByVal trafficStream As TransytData.TrafficStream, ByVal lookup As Dictionary(Of String, TransytData.ODMatrixLocationsLocation)) As TransytData.ODMatrixLocationsLocation
        ' Matches on the stream's DisplayID text. Nothing means the stream appears in no list of
        ' that kind.
        If lookup.ContainsKey(trafficStream.DisplayID.ToString()) Then
            Return lookup.Item(trafficStream.DisplayID.ToString())
        End If

        Return Nothing
    End Function

#End Region
End Class
End Namespace
