' Default outline provider: every item gets outline level None, and child items are read from the
' data model and passed through the shared display sort with Nothing as its second argument.
Namespace App.Base
Friend Class DataOutlineProviderBase

    Protected Friend Sub New()
    End Sub

    Public Overridable Function GetOutlineLevel(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal dataItem As Core.IModelObject) As FrameworkGui.Forms.frmDataOutline.OutlineLevel
        Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.None
    End Function

    Public Overridable Function GetChildItems(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal target As Core.IModelObject) As List(Of Core.IModelObject)
        Return Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of Core.IModelObject)(Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(target), Nothing)
    End Function

End Class
End Namespace
