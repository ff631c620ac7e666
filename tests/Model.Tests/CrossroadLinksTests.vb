' Checks that CrossroadLinks, built from a file and a crossroad, resolves the crossroad's entry
' IDs to the Link nodes they name.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Public Class CrossroadLinksTests

    <Fact>
    Public Sub ALinkCrossroadFindsTheEntryLinksOfEveryArm()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        Dim link = modify.CreateAndAttachNode(Of Link)(file, file.TransytData.Network.Links, False)
        Dim crossroad = modify.CreateAndAttachNode(Of CrossRoad)(file, file.TransytData.Network.Priority.CrossRoads, False)
        ' Two entries name one link, so both properties must give back that same node, as
        ' Assert.Same checks.
        crossroad.EntryAB.Value = link.UniqueID.Value
        crossroad.EntryDA.Value = link.UniqueID.Value

        Dim links As New GiveWayConflicts.CrossroadLinks(file, crossroad)

        Assert.Same(link, links.LinkAB)
        Assert.Same(link, links.LinkDA)
    End Sub

End Class
