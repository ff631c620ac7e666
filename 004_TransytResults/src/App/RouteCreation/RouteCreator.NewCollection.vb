Imports TRANSYT.DataFileNS

Namespace App.RouteCreation
Partial Friend Class RouteCreator
    ''' <summary>
    ''' Adds a collection with the given ID to the network's collections, refreshes the data file's
    ''' lookups, so the new collection can be found by ID at once, and stores the selected items in it.
    ''' </summary>
    Private Shared Function CreateCollection(ByVal dataFileTransyt As DataFileTransyt, ByVal collectionId As String) As TRANSYTDataModel.TRANSYTData.Collection
        Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections
        Dim newCollection As New TRANSYTDataModel.TRANSYTData.Collection(collections)
        newCollection.UniqueID.Value = collectionId
        ' A new collection holds no items (a list field's default is "0", which names none).
        newCollection.CollectionItems.Value = ""
        collections.Collections.Add(newCollection)
        dataFileTransyt.TransytData.RefreshCache()
        AddSelectionToCollection(dataFileTransyt, collectionId)
        Return newCollection
    End Function
End Class
End Namespace
