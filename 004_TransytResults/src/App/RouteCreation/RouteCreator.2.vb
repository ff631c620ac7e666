Imports TRANSYT.DataFileNS

Namespace App.RouteCreation
Partial Friend Class RouteCreator
    ''' <summary>
    ''' Adds an empty collection with the given ID to the network's collections and refreshes the
    ''' data file's lookups, so the new collection can be found by ID at once.
    ''' </summary>
    Private Shared Function CreateCollection(ByVal dataFileTransyt As DataFileTransyt, ByVal collectionId As String) As TRANSYTDataModel.TRANSYTData.Collection
        Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections
        Dim newCollection As New TRANSYTDataModel.TRANSYTData.Collection(collections)
        newCollection.UniqueID.Value = collectionId
        collections.Collections.Add(newCollection)
        dataFileTransyt.TransytData.RefreshCache()
        Return newCollection
    End Function
End Class
End Namespace
