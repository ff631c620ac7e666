' Keeps lane-simulation results for each pairing of the current demand set and analysis set, owns
' the lane simulation runner, and decides whether a refresh may run the model automatically.
' Results are read and stored under the same combined key. Each store also drops every entry whose
' key no longer finds a result set. Turning entry-lane simulation on for the current analysis set
' switches the auto-run on refresh off.
Imports TRANSYT.ModelController.LaneSimulation

Namespace TRANSYT.DataFileNS
Partial Class DataFileTransyt

#Region "Last result lane city flow results"

    Private _LastRunArmAnalysisUnits As New Dictionary(Of Integer, App.Traffic.Analysis.SimulationResults)
    Public ReadOnly Property LastRunLaneAnalysisResults As App.Traffic.Analysis.SimulationResults
        Get
            ' The key packs both indexes into one integer, for example demand set 2 and analysis
            ' set 3 give 2*10000+3 = 20003. Pairs stay distinct while the analysis index is below
            ' 10000. Nothing is returned when no results were stored for the pair.
            Dim key As Integer = DemandSetManager.CurrentDataSet.Index.Value * 10000 + Me.AnalysisSetManager.CurrentDataSet.Index.Value
            If _LastRunArmAnalysisUnits.ContainsKey(key) Then
                Return _LastRunArmAnalysisUnits(key)
            End If
            Return Nothing
        End Get
    End Property

    Public Sub StoreLaneAnalysisResults(cityFlowResults As App.Traffic.Analysis.SimulationResults)
        Dim key As Integer = Me.DemandSetManager.CurrentDataSet.Index.Value * 10000 + Me.AnalysisSetManager.CurrentDataSet.Index.Value
        ' Remove then Add replaces earlier results for the same pair, because Add alone throws on
        ' a duplicate key.
        If _LastRunArmAnalysisUnits.ContainsKey(key) Then _LastRunArmAnalysisUnits.Remove(key)
        _LastRunArmAnalysisUnits.Add(key, cityFlowResults)

        'housekeeping
        For Each key_ In _LastRunArmAnalysisUnits.Keys.ToList
            ' ToList iterates a copy of the keys, so entries can be removed inside the loop. An
            ' entry is dropped when its key finds no result set.
            Dim resultSet = TransytData.ResultSets.ResultSets(key_)
            If resultSet Is Nothing Then _LastRunArmAnalysisUnits.Remove(key_)
        Next

    End Sub
#End Region


    ''' <summary>
    ''' Created together with the file and passed this file.
    ''' </summary>
    Private _modelRunnerQSIM As New TRANSYT.ModelController.LaneSimulation.ModelRunnerQSIM(Me)
    Public ReadOnly Property LaneAnalysisRunner As ModelRunnerQSIM
        Get
            Return _modelRunnerQSIM
        End Get
    End Property

    Public Function UseEntryLaneSimulation() As Boolean
        ' With no current analysis set, lane simulation counts as off.
        If Me.AnalysisSetManager.CurrentDataSet Is Nothing Then Return False
        Return CType(Me.AnalysisSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.AnalysisSet).UseEntryLaneSimulation.Value
    End Function

    Protected Overrides Function ShouldAutoRunOnRefresh() As Boolean
        Return Not UseEntryLaneSimulation()
    End Function

#Region "Demo Mode"
    Public Function IsSaveSupported() As Boolean
        Return False
    End Function

    Public Function GetDemoLimitMessage() As String
        Dim message As String = Localisation.Translator.Translate("You have made too many changes to the file to allow further runs in demo mode.")
        Return message
    End Function
#End Region

End Class
End Namespace
