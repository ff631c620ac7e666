Imports App.TransytHelpers
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace Transyt.CycleTiming
Friend Class OdMatrixReferenceCleaner

    ''' <summary>
    ''' Removes invalid ODM entries, exits (mostly left over pedestian locations (zones) deleted from the network).
    ''' </summary>
    Public Shared Sub RemoveDanglingOdReferences(dataFile As DataFileTransyt)
        For Each matrix As ODMatrix In dataFile.TransytData.Network.ODMatrices.ODMatrixs
            For Each location As ODMatrixLocationsLocation In matrix.Locations.Locations
                OdMatrixReferenceCleaner.RemoveUnknownReferences(dataFile, location.Entries)
                OdMatrixReferenceCleaner.RemoveUnknownReferences(dataFile, location.Exits)
            Next
        Next
    End Sub

    Private Shared Sub RemoveUnknownReferences(dataFile As DataFileTransyt, csv As Framework.DataModel.Types.MetaCSV)
        For Each item As String In csv.ValueCsv
            ' Any item not matched is removed, and the list is assigned back to ValueCsv.
            If Not IsKnownReference(dataFile, item) Then

                Dim lst As List(Of String) = csv.ValueCsv
                lst.Remove(item)
                csv.ValueCsv = lst

            End If
        Next
    End Sub

    ''' <summary>
    ''' Whether an OD location's entry or exit names a pedestrian crossing's side end, a traffic
    ''' stream or a link of the network.
    ''' </summary>
    Friend Shared Function IsKnownReference(dataFile As DataFileTransyt, item As String) As Boolean
        Dim found As Boolean = False

        ' Pedestrian side references end in E or X, which is stripped before lookup. A
        ' pedestrian item with neither suffix is never known.
        If PedestrianSideId.HasSeparator(item) Then
            If (item.EndsWith("E") Or item.EndsWith("X")) Then
                Dim str As String = item.Substring(0, item.Length - 1)
                If dataFile.TransytData.Network.FindPedestrianCrossing(New PedestrianSideId(str)) IsNot Nothing Then found = True

            End If
        ElseIf ArmTrafficStreamId.HasSeparator(item) Then
            If dataFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(item)) IsNot Nothing Then found = True
        ElseIf (dataFile.TransytData.Network.FindLink(item) IsNot Nothing) Then
            found = True
        End If

        Return found
    End Function

End Class

End Namespace
