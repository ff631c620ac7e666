' Decides which stored result sets a data-model change makes out of date, and sets their
' DataChanged flag. It first requires a data file with both set managers and their current sets.
' It then works out the item actually changed from the change arguments and ignores event logs,
' MetaVector and ColourDataItem items, and children of an operating mode. Affected results are
' found through the analysis-set and demand-set indices the change touches. A change that affects
' results but belongs to neither kind of set flags every result set.
Imports Framework.DataFileNS
Imports Framework.DataModel.Types
Imports Framework.FrameworkData
Imports Core
Imports BendContracts
Imports DataTypes

Namespace Utilities
Friend Class DataChangeNotifier
    Protected Friend Sub New()
    End Sub

    Public Sub MarkChangedResults(ByVal dataFile As DataFile, ByVal node As IHierarchyNode, ByVal changeArgs As IDataChangeArgs)
        ' Each guard runs only if the previous one passed, so later checks can dereference what
        ' earlier ones tested for Nothing.
        Dim skip As Boolean = dataFile Is Nothing
        If Not skip Then
            skip = (dataFile.DemandSetManager Is Nothing)
        End If

        If Not skip Then
            skip = (dataFile.AnalysisSetManager Is Nothing)
        End If

        If Not skip Then
            skip = (dataFile.DemandSetManager.CurrentDataSet Is Nothing)
        End If

        If Not skip Then
            skip = (dataFile.AnalysisSetManager.CurrentDataSet Is Nothing)
        End If

        If Not skip Then
            Dim changedItem As IHierarchyNode = Nothing
            ' For additions and removals, the item added or removed is judged, not the node the
            ' event was raised on.
            If TypeOf changeArgs Is IItemAddedNotifier Then
                changedItem = (CType(changeArgs, IItemAddedNotifier)).ItemAdded
            ElseIf TypeOf changeArgs Is IItemRemovedNotifier Then
                changedItem = (CType(changeArgs, IItemRemovedNotifier)).ItemRemoved
            Else
                changedItem = node
            End If

            ' The event-log checks test node; the checks after them test changedItem.
            skip = TypeOf node Is IEventLog
            If Not skip Then
                skip = TypeOf node Is IEventLogList
            End If

            If Not skip Then
                skip = TypeOf changedItem Is MetaVector
            End If

            If Not skip Then
                skip = TypeOf changedItem Is ColourDataItem
            End If

            If Not skip Then
                skip = TypeOf changedItem.Parent Is IOperatingMode
            End If

            If Not skip Then
                ' OnNodeAdded receives node for every change that passes the filters, whatever
                ' kind of change it was.
                dataFile.OnNodeAdded(node)
                Dim analysisSetIndices As List(Of Integer) = New List(Of Integer)()
                Dim demandSetIndices As List(Of Integer) = New List(Of Integer)()
                ' Only items whose schema says they affect results, that are not results data, and
                ' that are neither a result set nor a direct child of one can mark results stale.
                If Not changedItem.Schema.InResultsSet AndAlso changedItem.Schema.AffectsResults AndAlso Not (TypeOf changedItem Is IFrameworkResultSet Or TypeOf changedItem.Parent Is IFrameworkResultSet) Then
                    Dim setIdentified As Boolean = False
                    ' Analysis and demand membership are checked independently, so one change can
                    ' collect indices of both kinds.
                    If changedItem.Schema.OnAnalysisSetElement Then
                        Dim ownerAnalysisSet As IFrameworkAnalysisSet = DataModelUtilities.UtilDataModel.FindAncestorByType(Of IFrameworkAnalysisSet)(changedItem)
                        analysisSetIndices.Add(ownerAnalysisSet.Index.Value)
                        setIdentified = True
                    ElseIf changedItem.Schema.InAnalysisSet Then
                        If dataFile.AnalysisSetManager.IsItemInCurrentAnalysisSet(changedItem) Then
                            analysisSetIndices.Add(dataFile.AnalysisSetManager.CurrentDataSet.Index.Value)
                        Else
                            ' Otherwise the index of every analysis set for which
                            ' IsItemInAnalysisSet returns False is collected.
                            For Each analysisSet As IFrameworkAnalysisSet In dataFile.Data.AnalysisSets.AnalysisSet
                                If Not dataFile.AnalysisSetManager.IsItemInAnalysisSet(changedItem, analysisSet) Then
                                    analysisSetIndices.Add(analysisSet.Index.Value)
                                End If
                            Next
                        End If

                        setIdentified = True
                    End If

                    If changedItem.Schema.OnDemandSetElement Then
                        Dim ownerDemandSet As IFrameworkDemandSet = DataModelUtilities.UtilDataModel.FindAncestorByType(Of IFrameworkDemandSet)(changedItem)
                        demandSetIndices.Add(ownerDemandSet.Index.Value)
                        setIdentified = True
                    ElseIf changedItem.Schema.InDemandSet Then
                        If dataFile.DemandSetManager.IsItemInCurrentDemandSet(changedItem) Then
                            demandSetIndices.Add(dataFile.DemandSetManager.CurrentDataSet.Index.Value)
                        Else
                            For Each demandSet As IFrameworkDemandSet In dataFile.Data.DemandSets.DemandSet
                                If Not dataFile.DemandSetManager.IsItemInDemandSet(changedItem, demandSet) Then
                                    demandSetIndices.Add(demandSet.Index.Value)
                                End If
                            Next
                        End If

                        setIdentified = True
                    End If

                    ' setIdentified stays False only when the schema ties the item to neither kind
                    ' of set, and every result set is then flagged.
                    If Not setIdentified Then
                        For Each resultSet As IFrameworkResultSet In dataFile.Data.ResultSets.ResultSet
                            resultSet.DataChanged.Value = True
                        Next
                    Else
                        For Each resultSet As IFrameworkResultSet In dataFile.Data.ResultSets.ResultSet
                            ' A result set is flagged when either its analysis-set index or its
                            ' demand-set index was collected. Example: a collected analysis index
                            ' 2 flags a result set with indices 2 and 5, but not one with 3 and 5.
                            If analysisSetIndices.Contains(resultSet.AnalysisSetIndex.Value) Or demandSetIndices.Contains(resultSet.DemandSetIndex.Value) Then
                                resultSet.DataChanged.Value = True
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub
End Class
End Namespace
