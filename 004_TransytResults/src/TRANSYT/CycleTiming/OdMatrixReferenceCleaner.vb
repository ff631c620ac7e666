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
        Dim found As Boolean
        Dim item As String

        For Each valueCsv As String In csv.ValueCsv
            item = valueCsv
            found = False


            ' Pedestrian side references end in E or X, which is stripped before lookup. A
            ' pedestrian item with neither suffix is always dropped.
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

            ' Any item not matched above is removed, and the list is assigned back to ValueCsv.
            If Not (found) Then

                Dim lst As List(Of String) = csv.ValueCsv
                lst.Remove(item)
                csv.ValueCsv = lst

            End If
        Next
    End Sub

End Class

End Namespace
