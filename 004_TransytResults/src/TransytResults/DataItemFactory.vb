Imports Core

Namespace TransytResults
''' <summary>
''' Finds the data groups of a TRANSYT data file: the analysis set, demand set and result set
''' groups that keep the values of the items beside them for each set.
''' </summary>
Friend NotInheritable Class DataItemFactory

    Private Const AnalysisSetGroupName As String = "AnalysisSetDataGroup"
    Private Const DemandSetGroupName As String = "DemandSetDataGroup"
    Private Const ResultSetGroupName As String = "ResultSetDataGroup"

    Private Sub New()
    End Sub

    Public Shared Function GetAnalysisSetDataGroups(ByVal data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA) As IEnumerable(Of ISimpleDataSource)
        Return FindGroups(data, GetType(DataTypes.SimpleDataItem))
    End Function

    Public Shared Function GetDemandSetDataGroups(ByVal data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA) As IEnumerable(Of ISimpleDataSource)
        Return FindGroups(data, GetType(DataTypes.DemandSetNode))
    End Function

    Public Shared Function GetResultSets(ByVal data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA) As IEnumerable(Of ISimpleDataSource)
        Return FindGroups(data, GetType(DataTypes.ResultSetField))
    End Function

    ''' <summary>The analysis set group beside item; Nothing when it has none.</summary>
    Public Shared Function GetAnalysisSetDataGroup(ByVal item As IHierarchyNode) As ISimpleDataSource
        Return FindGroupBeside(item, AnalysisSetGroupName)
    End Function

    ''' <summary>The demand set group beside item; Nothing when it has none.</summary>
    Public Shared Function GetDemandSetDataGroup(ByVal item As IHierarchyNode) As ISimpleDataSource
        Return FindGroupBeside(item, DemandSetGroupName)
    End Function

    ''' <summary>The result set group beside node; Nothing when it has none.</summary>
    Public Shared Function CreateResultSet(ByVal node As IHierarchyNode) As ISimpleDataSource
        Return FindGroupBeside(node, ResultSetGroupName)
    End Function

    Private Shared Function FindGroups(ByVal data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal groupType As Type) As IEnumerable(Of ISimpleDataSource)
        Return Global.Utilities.DataModelUtilities.UtilDataModelExploring.FindValuesOfType(data, groupType).Cast(Of ISimpleDataSource)().ToList()
    End Function

    Private Shared Function FindGroupBeside(ByVal item As IHierarchyNode, ByVal groupName As String) As ISimpleDataSource
        If item Is Nothing OrElse item.Parent Is Nothing Then Return Nothing
        Return Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildrenByName(item.Parent, groupName).OfType(Of ISimpleDataSource)().FirstOrDefault()
    End Function

End Class
End Namespace
