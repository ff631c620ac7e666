Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' An edit of a value deep in the data model, made through the editor the data screens use, reaches
''' its data file as one change: one notification at the root, one undo point, the file marked
''' changed and its results marked out of date.
''' </summary>
Public Class LeafEditTests

    Public Sub New()
        ProgramServices.Start()
    End Sub

    <Fact>
    Public Sub EditOfALinksStopWeightingIsOneChangeOfItsFile()
        Dim file As New DataFileTransyt(False)
        Dim link As Link = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of Link)(file, file.TransytData.Network.Links, False, False)
        Dim resultSets = file.Data.ResultSets.ResultSet
        Assert.NotEmpty(resultSets)
        For Each resultSet In resultSets
            resultSet.DataChanged.Value = False
        Next
        Dim stopWeighting As DataTypes.IntNode = link.Modelling.StopWeighting
        Dim undoPointsBefore As Integer = file.UndoManager.UndoPoints.Count
        Dim notifications As Integer = 0
        AddHandler file.TransytData.DataChangedEvent,
            Sub(sender As Core.IHierarchyNode, change As Core.IDataChangeArgs)
                If sender Is stopWeighting Then notifications += 1
            End Sub

        Dim editor As ItemEditors.DataItemEditor = ItemEditors.DataItemEditorFactory.Create(file, stopWeighting)
        Assert.True(editor.ParseAndSet("37", False, False, False))

        Assert.Equal(37, stopWeighting.Value)
        Assert.Equal(1, notifications)
        Assert.Equal(undoPointsBefore + 1, file.UndoManager.UndoPoints.Count)
        Assert.True(file.Dirty)
        Assert.All(resultSets, Sub(resultSet) Assert.True(resultSet.DataChanged.Value))

        file.UndoManager.Undo()
        Assert.NotEqual(37, file.TransytData.Network.Links.Links.Single().Modelling.StopWeighting.Value)
    End Sub

End Class
