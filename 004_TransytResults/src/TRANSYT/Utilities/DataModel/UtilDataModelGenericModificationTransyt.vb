Imports TRANSYT.DataFileNS

Namespace TRANSYT.Utilities.DataModel
''' <summary>
''' Adding and removing data nodes in a TRANSYT file. A removal leaves no OD matrix entry or
''' give-way movement that names a removed item.
''' </summary>
Friend Class UtilDataModelGenericModificationTransyt
    Inherits Framework.Utilities.DataModel.UtilDataModelGenericModification

    ''' <summary>
    ''' An item inserted beside a source item (the diagram's add copy and add new) is set off from
    ''' it, so it is not drawn on top of it: its bends and its diagram positions (nodes,
    ''' controllers, matrices, locations) take the default insert offset.
    ''' </summary>
    Protected Overrides Sub OnNodeInserted(ByVal node As Core.IModelObject, Optional ByVal sourceNode As Core.IModelObject = Nothing)
        If sourceNode Is Nothing Then Exit Sub
        For Each bends As BendContracts.IBendList In Global.Utilities.DataModelUtilities.UtilDataModelExploring.FindAllOfType(Of BendContracts.IBendList)(node)
            Global.Utilities.DataModelUtilities.UtilDataModelModification.ApplyBendOffsets(bends, True)
        Next
        For Each netcon As TransytResults.IPosition In Global.Utilities.DataModelUtilities.UtilDataModelExploring.FindAllOfType(Of TransytResults.IPosition)(node)
            Global.Utilities.DataModelUtilities.UtilDataModelModification.OffsetVector(netcon.Position)
        Next
        For Each netcon As TransytResults.INetconItem In Global.Utilities.DataModelUtilities.UtilDataModelExploring.FindAllOfType(Of TransytResults.INetconItem)(node)
            Global.Utilities.DataModelUtilities.UtilDataModelModification.OffsetVector(netcon.Position)
        Next
    End Sub

    Protected Overrides Sub OnNodeRemoved(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
        Dim transytFile As DataFileTransyt = TryCast(dataFile, DataFileTransyt)
        If transytFile Is Nothing Then Exit Sub
        Global.TRANSYT.CycleTiming.OdMatrixReferenceCleaner.RemoveDanglingOdReferences(transytFile)
        Global.TRANSYT.CycleTiming.GiveWayMovementPruner.RemoveOpposedGiveWayMovements(transytFile)
    End Sub

End Class
End Namespace
