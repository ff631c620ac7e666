Imports Core

Namespace Framework.DataFileNS.DataSets
    ''' <summary>
    ''' Keeps one result set for each pair of analysis set and demand set, and the results of each
    ''' pair: the items marked for result sets hold the results of the current pair, and the results
    ''' of the other pairs live in the result data groups beside them, keyed by result set index
    ''' (demand set index times 10000 plus analysis set index).
    ''' </summary>
    Public MustInherit Class ResultDataSetManager

        Private ReadOnly _dataFile As DataFile
        Private ReadOnly _demandSetManager As DemandSets.DemandDataSetManager
        Private ReadOnly _analysisSetManager As AnalysisDataSetManager
        Private _suspended As Boolean = False

        Protected Sub New(ByVal dataFileIn As DataFile, ByVal demandSetManagerIn As DemandSets.DemandDataSetManager, ByVal analysisSetManagerIn As AnalysisDataSetManager)
            _dataFile = dataFileIn
            _demandSetManager = demandSetManagerIn
            _analysisSetManager = analysisSetManagerIn
        End Sub

        Public ReadOnly Property DataFile As DataFile
            Get
                Return _dataFile
            End Get
        End Property

        ''' <summary>Adds the result sets missing for a pair of sets and removes those of no pair.</summary>
        Protected MustOverride Sub SynchronizeResultSets()

        ''' <summary>The result data group beside node; Nothing when it has none.</summary>
        Protected MustOverride Function CreateResultSet(ByVal node As IHierarchyNode) As ISimpleDataSource

        ''' <summary>Every result data group in the file.</summary>
        Protected MustOverride Function GetResultSets() As IEnumerable(Of ISimpleDataSource)

        ''' <summary>The index of the result set of the current pair; Nothing while a set is missing.</summary>
        Private Function CurrentResultSetIndex() As Integer?
            If _analysisSetManager.CurrentDataSet Is Nothing OrElse _demandSetManager.CurrentDataSet Is Nothing Then Return Nothing
            Return _demandSetManager.CurrentDataSet.Index.Value * 10000 + _analysisSetManager.CurrentDataSet.Index.Value
        End Function

        Public Sub InitialiseSets(ByVal hard As Boolean)
            If _suspended Then Exit Sub
            SynchronizeResultSets()
        End Sub

        Public Sub OnDataLoaded()
            InitialiseSets(True)
        End Sub

        ''' <summary>While suspended, InitialiseSets changes nothing.</summary>
        Public Sub SuspendCalculation(ByVal suspend As Boolean)
            _suspended = suspend
        End Sub

        ''' <summary>Drops the results kept for result sets that no longer exist.</summary>
        Public Sub DeleteRedundantSets()
            SynchronizeResultSets()
            Dim indices As New HashSet(Of Integer)(DataFile.Data.ResultSets.ResultSet.Select(Function(resultSet) resultSet.Index.Value))
            For Each group As ISimpleDataSource In GetResultSets()
                For Each index As Integer In group.dataSimple.Keys.ToList()
                    If Not indices.Contains(index) Then group.dataSimple.Remove(index)
                Next
            Next
        End Sub

        ''' <summary>Keeps the results in the items as those of the current pair of sets.</summary>
        Friend Sub StoreCurrentResults()
            Dim index As Integer? = CurrentResultSetIndex()
            If index Is Nothing Then Exit Sub
            For Each group As ISimpleDataSource In GetResultSets()
                Dim results As New Dictionary(Of String, String)
                For Each element As SchemaModel.SchemaElement In GetResultElements(group)
                    If element.MinMaxPresent Then
                        results(element.Name) = GetResultListXml(group, element)
                    Else
                        For Each item As IHierarchyNode In Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildrenByName(group.Parent, element.Name)
                            results(element.Name) = GetItemXml(item)
                        Next
                    End If
                Next
                group.dataSimple(index.Value) = results
            Next
        End Sub

        ''' <summary>Loads the results kept for the current pair of sets into the items.</summary>
        Friend Sub RestoreCurrentResults()
            Dim index As Integer? = CurrentResultSetIndex()
            If index Is Nothing Then Exit Sub
            For Each group As ISimpleDataSource In GetResultSets()
                If Not group.dataSimple.ContainsKey(index.Value) Then Continue For
                Dim results As Dictionary(Of String, String) = group.dataSimple(index.Value)
                For Each element As SchemaModel.SchemaElement In GetResultElements(group)
                    If Not results.ContainsKey(element.Name) Then Continue For
                    ' A list already holding the results is left as it is: loaded again, it is made anew,
                    ' its items replaced under the screens showing them (each run selects the current
                    ' sets again).
                    If element.MinMaxPresent AndAlso results(element.Name) = GetResultListXml(group, element) Then Continue For
                    Dim document As New Xml.XmlDocument()
                    document.LoadXml("<Results>" & results(element.Name) & "</Results>")
                    If element.MinMaxPresent Then
                        DirectCast(GetResultList(group, element), IModelObject).WriteXml(document.DocumentElement)
                    Else
                        For Each item As IHierarchyNode In Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildrenByName(group.Parent, element.Name)
                            If TypeOf item Is IModelObject Then
                                DirectCast(item, IModelObject).WriteXml(document.DocumentElement.FirstChild)
                            Else
                                DirectCast(item, IXmlTextSerializable).ReadXml(document.DocumentElement.FirstChild)
                            End If
                        Next
                    End If
                Next
            Next
        End Sub

        ''' <summary>The schema items beside group that are marked for result sets.</summary>
        Private Shared Function GetResultElements(ByVal group As ISimpleDataSource) As IEnumerable(Of SchemaModel.SchemaElement)
            Return group.Parent.Schema.Children.Values.Where(Function(element) element IsNot group.Schema AndAlso element.InResultsSet)
        End Function

        ''' <summary>The list beside group that holds the items of element.</summary>
        Private Shared Function GetResultList(ByVal group As ISimpleDataSource, ByVal element As SchemaModel.SchemaElement) As IList
            Return Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(group.Parent, element.Name)
        End Function

        ''' <summary>The outer XML of each item of the list beside group that holds element, one after another.</summary>
        Private Shared Function GetResultListXml(ByVal group As ISimpleDataSource, ByVal element As SchemaModel.SchemaElement) As String
            Dim text As New System.Text.StringBuilder()
            For Each item As IModelObject In GetResultList(group, element)
                text.Append(Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToString(item))
            Next
            Return text.ToString()
        End Function

        ''' <summary>The outer XML of item, as kept in a data group.</summary>
        Friend Shared Function GetItemXml(ByVal item As IHierarchyNode) As String
            If TypeOf item Is IModelObject Then
                Return Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToString(DirectCast(item, IModelObject))
            End If
            Dim text As String = DirectCast(item, IXmlTextSerializable).GetXmlText()
            Return "<" & item.Schema.Name & ">" & text & "</" & item.Schema.Name & ">"
        End Function

    End Class
End Namespace
