Namespace App.Base

    ''' <summary>
    ''' Default collector. Derived collectors add to or remove from the collection that CollectItems
    ''' returns.
    ''' </summary>
    Friend Class DataItemCollectorBase

        Protected Friend Sub New()
        End Sub

        Public Overridable Function CollectItems(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal dataObject As Core.IModelObject) As ICollection(Of Core.IDataItem)
            Return Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetReferenceProperties(dataObject)
        End Function
    End Class
End Namespace
