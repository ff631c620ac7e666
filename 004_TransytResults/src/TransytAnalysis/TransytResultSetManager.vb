' Keeps the TRANSYT data file's result sets matched one-for-one with every pairing of analysis set
' and demand set, by overriding hooks of the framework's result-set manager. SynchronizeResultSets
' first indexes the existing result sets by analysis and demand index. It then creates any missing
' pairing, and removes and disposes result sets whose pairing no longer exists. Creating and
' listing result-set data sources is handed to the TRANSYT results factory.
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytAnalysis
Friend Class TransytResultSetManager
    Inherits Framework.DataFileNS.DataSets.ResultDataSetManager

    Public Sub New(ByVal datafileIn As Framework.DataFileNS.DataFile, ByVal demandSetManagerIn As DemandSets.DemandDataSetManager, ByVal analysisSetManagerIn As Framework.DataFileNS.DataSets.AnalysisDataSetManager)
        MyBase.New(datafileIn, demandSetManagerIn, analysisSetManagerIn)
    End Sub

    ''' <summary>
    ''' Works in three passes over the shared ResultSets collection: an optional reset, a lookup
    ''' build, then a reconcile against the current analysis and demand sets.
    ''' </summary>
    Protected Overrides Sub SynchronizeResultSets()
        Dim dataFile = CType(Me.DataFile, TRANSYT.DataFileNS.DataFileTransyt)
        Dim hasSomeResults As Boolean = False
        For Each resultSet In dataFile.TransytData.ResultSets.ResultSets
            If resultSet.AnalysisSetIndex.Value + resultSet.DemandSetIndex.Value <> 0 Then 'if result sets which aren't the base case exist then set hasSomeResults
                hasSomeResults = True
            End If
        Next
        ' When no set has indices summing to non-zero, such as when only the (0,0) base case
        ' exists, the collection is emptied, and the loop below rebuilds a (0,0) set if analysis
        ' set 0 and demand set 0 still exist.
        If Not hasSomeResults Then 'if no results sets then clear everything
            dataFile.TransytData.ResultSets.ResultSets.Clear()
        End If
        Dim resultsDict As New Dictionary(Of Integer, Dictionary(Of Integer, TransytResults.ResultSet)) 'this dictionary associated analysis sets index with a demand set index to result set dict
        For Each resultSet In dataFile.TransytData.ResultSets.ResultSets
            If Not resultsDict.ContainsKey(resultSet.AnalysisSetIndex.Value) Then 'if it isn't already there then add one
                resultsDict.Add(resultSet.AnalysisSetIndex.Value, New Dictionary(Of Integer, TransytResults.ResultSet))
            End If
            ' Dictionary.Add throws if two result sets share the same analysis and demand pair.
            resultsDict(resultSet.AnalysisSetIndex.Value).Add(resultSet.DemandSetIndex.Value, resultSet)
        Next

        For Each analysisSet In dataFile.TransytData.AnalysisSets.AnalysisSets
            For Each demandSet In dataFile.TransytData.DemandSets.DemandSets
                Dim resultSet As Framework.FrameworkData.IFrameworkResultSet = Nothing
                If resultsDict.ContainsKey(analysisSet.Index.Value) AndAlso resultsDict(analysisSet.Index.Value).ContainsKey(demandSet.Index.Value) Then 'if there is a result set set it to this
                    resultSet = resultsDict(analysisSet.Index.Value)(demandSet.Index.Value)
                End If
                If resultSet Is Nothing Then
                    Dim resultSetFrameworkData As New TransytResults.ResultSet(dataFile.TransytData.ResultSets)
                    resultSetFrameworkData.AnalysisSetIndex.Value = analysisSet.Index.Value
                    resultSetFrameworkData.DemandSetIndex.Value = demandSet.Index.Value
                    ' Index packs both keys into one number, so demand 2 with analysis 3 gives
                    ' 20003; analysis indices of 10000 or more would reach into the next demand's
                    ' range.
                    resultSetFrameworkData.Index.Value = demandSet.Index.Value * 10000 + analysisSet.Index.Value
                    dataFile.TransytData.ResultSets.ResultSets.Add(resultSetFrameworkData)
                Else 'remove from dictionary
                    ' Removing matched entries leaves only pairings that no longer have both an
                    ' analysis set and a demand set, ready for the cleanup pass.
                    resultsDict(analysisSet.Index.Value).Remove(demandSet.Index.Value) 'remove from dict
                End If
            Next
        Next
        'any items in resultsDict indicate a link which is no longer required
        For Each indexToResultDict In resultsDict.Values
            For Each resultSet In indexToResultDict.Values
                ' Each stale set is taken out of the collection before Dispose, so no disposed set
                ' stays in the collection.
                dataFile.TransytData.ResultSets.ResultSets.Remove(resultSet)
                resultSet.Dispose()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the data source for a hierarchy node through the TRANSYT results factory.
    ''' </summary>
    Protected Overrides Function CreateResultSet(ByVal node As Core.IHierarchyNode) As Core.ISimpleDataSource
        Return TransytResults.DataItemFactory.CreateResultSet(node)
    End Function

    Protected Overrides Function GetResultSets() As System.Collections.Generic.IEnumerable(Of Core.ISimpleDataSource)
        ' DirectCast throws if the manager was built with a data file that is not a
        ' DataFileTransyt.
        Dim dataFile = DirectCast(Me.DataFile, TRANSYT.DataFileNS.DataFileTransyt)
        Return TransytResults.DataItemFactory.GetResultSets(dataFile.TransytData)
    End Function

End Class
End Namespace
