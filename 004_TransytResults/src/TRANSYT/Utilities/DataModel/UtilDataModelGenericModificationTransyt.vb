Imports TRANSYT.DataFileNS

Namespace TRANSYT.Utilities.DataModel
''' <summary>
''' Adding and removing data nodes in a TRANSYT file. A removal leaves no OD matrix entry or
''' give-way movement that names a removed item.
''' </summary>
Friend Class UtilDataModelGenericModificationTransyt
    Inherits Framework.Utilities.DataModel.UtilDataModelGenericModification

    Protected Overrides Sub OnNodeRemoved(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject)
        Dim transytFile As DataFileTransyt = TryCast(dataFile, DataFileTransyt)
        If transytFile Is Nothing Then Exit Sub
        Global.TRANSYT.CycleTiming.OdMatrixReferenceCleaner.RemoveDanglingOdReferences(transytFile)
        Global.TRANSYT.CycleTiming.GiveWayMovementPruner.RemoveOpposedGiveWayMovements(transytFile)
    End Sub

End Class
End Namespace
