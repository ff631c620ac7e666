' Builds the list of report runs for a comparison group, where each run pairs one analysis set and
' one demand set of the master file with matching sets in every compare file. BuildRunSets and
' BuildCopiedRunSets both take the master's chosen sets (either all of them, sorted, or the single
' selected one) and form every analysis/demand combination. When a compare entry has no set of its
' own, they ask SetIndexMap to translate the master set index into that file's index.
' BuildCopiedRunSets works on clones instead of the original data files, keeping one clone per
' original file that all runs share. Each run becomes a ReportRunSetItem of FileSetPair objects,
' whose SwitchToSets later makes those sets current on the file.
Imports Framework.FrameworkData
Imports Framework.DataFileNS
Imports App.Base
Imports App.Common

Namespace App.RunSets
''' <summary>
''' Holds the finished runs and the flags they were built with; instances come only from the shared
''' Build functions because the constructor is private.
''' </summary>
Public Class RunSetBuilder
    Implements IDisposable

#Region "Attributes"

    ''' <summary>
    ''' The list of analysis set / demand set pairs to run
    ''' </summary>
    Public ReadOnly RunSetItems As ICollection(Of FrameworkGui.Reports.ReportInputs.ReportRunSetItem)

    ''' <summary>
    ''' Was the request to run all analysis sets
    ''' </summary>
    Public ReadOnly IncludesAllAnalysisSets As Boolean

    ''' <summary>
    ''' Was the request to run all demand sets
    ''' </summary>
    Public ReadOnly IncludesAllDemandSets As Boolean

    ''' <summary>
    ''' Flag to run not up to date files
    ''' </summary>
    Public ReadOnly RunFilesIfNotUpToDate As Boolean
#End Region ' Attributes

#Region "Properties"
    ''' <summary>
    ''' List of all the data files that will be run
    ''' </summary>
    Public ReadOnly Property AllFiles As List(Of DataFile)
        Get
            ' A new list is built on each call, with duplicates removed by Contains and first-seen
            ' order kept. For example, two runs that share master M and compare C give [M, C];
            ' with copied runs these are the shared clones.
            Dim retList As New List(Of DataFile)
            For Each resultsSet In RunSetItems
                For Each dataFileItem In resultsSet.AllFiles
                    If Not retList.Contains(dataFileItem.DataFile) Then
                        retList.Add(dataFileItem.DataFile)
                    End If
                Next
            Next
            Return retList
        End Get
    End Property

#End Region 'Properties

#Region "Constructor"

    ''' <summary>
    ''' Takes the list as is, and RunSetItems exposes that same list object.
    ''' </summary>
    Private Sub New(ByVal resultsSetsIn As List(Of FrameworkGui.Reports.ReportInputs.ReportRunSetItem), ByVal includesAllAnalysisSetsIn As Boolean, ByVal includesAllDemandSetsIn As Boolean, ByVal runFilesIfNotUptoDateIn As Boolean)
        RunSetItems = resultsSetsIn
        IncludesAllAnalysisSets = includesAllAnalysisSetsIn
        IncludesAllDemandSets = includesAllDemandSetsIn
        RunFilesIfNotUpToDate = runFilesIfNotUptoDateIn
    End Sub

#End Region ' Constructor

#Region "destructor"

    Private disposed As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        disposed = True
    End Sub

    ''' <summary>
    ''' Follows the standard IDisposable pattern; nothing here is released beyond setting the flag
    ''' in Dispose(Boolean).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region ' destructor

#Region "Methods"
    ''' <summary>
    ''' We need to make sure the analysis sets and demand sets we use in the reports are present in each data file
    ''' </summary>
    Public Shared Function BuildRunSets(ByVal runData As ComparisonGroup, ByVal runIfNotUpToDate As Boolean, ByVal bool_all_sets_in_one_report As Boolean) As RunSetBuilder
        ' These flags decide whether every set of the master file is used or only the one selected
        ' on the master entry.
        Dim includeAllAnalysisSets As Boolean = runData.RunningAllAnalysisSets
        Dim includeAllDemandSets As Boolean = runData.RunningAllDemandSets

        Dim listAnalysisSets As New List(Of IFrameworkAnalysisSet)
        If includeAllAnalysisSets Then
            listAnalysisSets.AddRange(runData.MasterFile.DataFile.Data.AnalysisSets.AnalysisSet)
            ' The sort order becomes the run order, and so the order of the ids handed out below.
            listAnalysisSets.Sort(AppHost.ElvitroApplication.ComparerUniversal)
        Else
            listAnalysisSets.Add(runData.MasterFile.AnalysisSet)
        End If

        Dim listDemandSets As New List(Of IFrameworkDemandSet)

        If includeAllDemandSets Then
            listDemandSets.AddRange(runData.MasterFile.DataFile.Data.DemandSets.DemandSet)
            listDemandSets.Sort(AppHost.ElvitroApplication.ComparerUniversal)
        Else
            listDemandSets.Add(runData.MasterFile.DemandSet)
        End If

        Dim listResultSets As New List(Of FrameworkGui.Reports.ReportInputs.ReportRunSetItem)

        ' Built once per call; it maps every master set index for every compare file, even if all
        ' compare entries carry explicit sets.
        Dim setManager As New SetIndexMap(runData)
        ' Ids count only the runs actually added, in loop order with analysis outer and demand
        ' inner. With 2 analysis sets × 3 demand sets and nothing filtered, ids run 0..5, and id 4
        ' is the second analysis set with the second demand set.
        Dim id As Integer = 0

        For Each anSet In listAnalysisSets
            For Each demSet In listDemandSets
                ' A combination is kept if all sets go in one report, or if neither all-flag is
                ' set (so the single selected pair is always kept); otherwise ShouldIncludeSet
                ' decides.
                If bool_all_sets_in_one_report OrElse (Not (includeAllAnalysisSets Or includeAllDemandSets)) OrElse UtilityRegistry.UtilReport.ShouldIncludeSet(anSet, demSet) Then
                    Dim masterDataFile = runData.MasterFile.DataFile
                    Dim masterFile = New FileSetPair(masterDataFile, runData.MasterFile.Color, anSet, demSet)
                    Dim compareList As New List(Of FileSetPair)
                    For Each compareItem In runData.CompareFiles
                        Dim analysisSet As IFrameworkAnalysisSet = compareItem.AnalysisSet
                        ' An explicit set on the compare entry wins; otherwise the master index is
                        ' translated, and the dictionary lookup throws if that index was not
                        ' mapped for this file.
                        If analysisSet Is Nothing Then analysisSet = setManager.GetAnalysisSet(compareItem.DataFile, anSet.Index.Value)


                        Dim demandSet As IFrameworkDemandSet = compareItem.DemandSet
                        If demandSet Is Nothing Then demandSet = setManager.GetDemandSet(compareItem.DataFile, demSet.Index.Value)

                        ' If either set came back Nothing, this compare file is left out of this
                        ' run only, because FileSetPair would throw on a null set.
                        If Not analysisSet Is Nothing And Not demandSet Is Nothing Then
                            compareList.Add(New FileSetPair(compareItem.DataFile, compareItem.Color, analysisSet, demandSet))
                        End If
                    Next

                    ' The run is added even when compareList is empty.
                    listResultSets.Add(New FrameworkGui.Reports.ReportInputs.ReportRunSetItem(id, masterFile, compareList))
                    id = id + 1
                End If
            Next
        Next

        Return New RunSetBuilder(listResultSets, includeAllAnalysisSets, includeAllDemandSets, runIfNotUpToDate)

    End Function


    ''' <summary>
    ''' We need to make sure the analysis sets and demand sets we use in the reports are present in each data file
    ''' </summary>
    Public Shared Function BuildCopiedRunSets(ByVal runData As ComparisonGroup, ByVal runIfNotUpToDate As Boolean) As RunSetBuilder
        ' Set selection matches BuildRunSets, but there is no ShouldIncludeSet filter here, so
        ' every combination becomes a run.
        Dim includeAllAnalysisSets As Boolean = runData.RunningAllAnalysisSets
        Dim includeAllDemandSets As Boolean = runData.RunningAllDemandSets

        Dim listAnalysisSets As New List(Of IFrameworkAnalysisSet)
        If includeAllAnalysisSets Then
            listAnalysisSets.AddRange(runData.MasterFile.DataFile.Data.AnalysisSets.AnalysisSet)
            listAnalysisSets.Sort(AppHost.ElvitroApplication.ComparerUniversal)
        Else
            listAnalysisSets.Add(runData.MasterFile.AnalysisSet)
        End If

        Dim listDemandSets As List(Of IFrameworkDemandSet) = New List(Of IFrameworkDemandSet)

        If includeAllDemandSets Then
            listDemandSets.AddRange(runData.MasterFile.DataFile.Data.DemandSets.DemandSet)
            listDemandSets.Sort(AppHost.ElvitroApplication.ComparerUniversal)
        Else
            listDemandSets.Add(runData.MasterFile.DemandSet)
        End If

        ' Maps each original DataFile to its single clone. Because all runs share these clones,
        ' switching sets on one run's pair changes the same object that other runs hold.
        Dim newMasterFileDict As New Dictionary(Of DataFile, DataFile)
        Dim listResultSets As New List(Of FrameworkGui.Reports.ReportInputs.ReportRunSetItem)

        Dim setManager As New SetIndexMap(runData)
        Dim id As Integer = 0

        For Each anSet In listAnalysisSets
            For Each demSet In listDemandSets

                If Not newMasterFileDict.ContainsKey(runData.MasterFile.DataFile) Then
                    ' The master clone is made on the first pass only and reused for every later
                    ' combination.
                    newMasterFileDict.Add(runData.MasterFile.DataFile, runData.MasterFile.DataFile.Clone())
                End If

                Dim masterDataFile As DataFile = newMasterFileDict(runData.MasterFile.DataFile)
                masterDataFile.FileName.FileName = runData.MasterFile.DataFile.FileName.FileName
                ' Sets are looked up on the clone by the original set's index, so the pair refers
                ' to the clone's own set objects, not the original file's.
                Dim masterAnalysisSet As IFrameworkAnalysisSet = masterDataFile.AnalysisSetManager.GetDataSetByIndex(anSet.Index.Value)
                Dim masterDemandSet As IFrameworkDemandSet = masterDataFile.DemandSetManager.GetDataSetByIndex(demSet.Index.Value)
                Dim masterFile = New FileSetPair(masterDataFile, runData.MasterFile.Color, masterAnalysisSet, masterDemandSet)

                Dim compareList As New List(Of FileSetPair)
                For Each compareItem In runData.CompareFiles
                    Dim analysisSet As IFrameworkAnalysisSet = compareItem.AnalysisSet
                    If analysisSet Is Nothing Then analysisSet = setManager.GetAnalysisSet(compareItem.DataFile, anSet.Index.Value)

                    Dim demandSet As IFrameworkDemandSet = compareItem.DemandSet
                    If demandSet Is Nothing Then demandSet = setManager.GetDemandSet(compareItem.DataFile, demSet.Index.Value)

                    If Not analysisSet Is Nothing And Not demandSet Is Nothing Then

                        ' A clone is made on every pass, but only the first one per original file
                        ' is stored; later ones are not used, since the lookup below returns the
                        ' stored clone.
                        Dim newMasterCompareDataFile As DataFile = compareItem.DataFile.Clone()
                        newMasterCompareDataFile.FileName.FileName = compareItem.DataFile.FileName.FileName

                        If Not newMasterFileDict.ContainsKey(compareItem.DataFile) Then
                            newMasterFileDict.Add(compareItem.DataFile, newMasterCompareDataFile)
                        End If

                        Dim masterCompareDataFile As DataFile = newMasterFileDict(compareItem.DataFile)

                        ' The set was resolved against the original compare file (or given
                        ' explicitly); its index is then resolved again on the clone.
                        Dim compareAnalysisSet As IFrameworkAnalysisSet = masterCompareDataFile.AnalysisSetManager.GetDataSetByIndex(analysisSet.Index.Value)
                        Dim compareDemandSet As IFrameworkDemandSet = masterCompareDataFile.DemandSetManager.GetDataSetByIndex(demandSet.Index.Value)
                        compareList.Add(New FileSetPair(masterCompareDataFile, compareItem.Color, compareAnalysisSet, compareDemandSet))
                    End If
                Next

                ' Every combination is added, including those with no compare files.
                listResultSets.Add(New FrameworkGui.Reports.ReportInputs.ReportRunSetItem(id, masterFile, compareList))
                id = id + 1
            Next
        Next

        Return New RunSetBuilder(listResultSets, includeAllAnalysisSets, includeAllDemandSets, runIfNotUpToDate)

    End Function

#End Region 'Methods

End Class

''' <summary>
''' For each data file, maps a master set index to the index of the matching set in that file. The
''' master file maps each of its indexes to itself.
''' </summary>
Friend Class SetIndexMap

    Private dictAnalysisSets As New Dictionary(Of DataFile, Dictionary(Of Integer, Integer))
    Private dictDemandSets As New Dictionary(Of DataFile, Dictionary(Of Integer, Integer))
    Public Sub New(ByVal filesToRun As ComparisonGroup)


        ' Identity entries for the master file, so lookups for the master succeed too.
        dictAnalysisSets.Add(filesToRun.MasterFile.DataFile, New Dictionary(Of Integer, Integer))
        For Each ans As IFrameworkAnalysisSet In filesToRun.MasterFile.DataFile.Data.AnalysisSets.AnalysisSet
            dictAnalysisSets(filesToRun.MasterFile.DataFile).Add(ans.Index.Value, ans.Index.Value)
        Next

        dictDemandSets.Add(filesToRun.MasterFile.DataFile, New Dictionary(Of Integer, Integer))
        For Each dem As IFrameworkDemandSet In filesToRun.MasterFile.DataFile.Data.DemandSets.DemandSet
            dictDemandSets(filesToRun.MasterFile.DataFile).Add(dem.Index.Value, dem.Index.Value)
        Next

        ' If a file appears more than once, or the master also appears as a compare file, the
        ' existing dictionary is reused and its entries are rewritten by the Remove/Add below.
        For Each compare_file_run In filesToRun.CompareFiles
            If Not dictAnalysisSets.ContainsKey(compare_file_run.DataFile) Then
                dictAnalysisSets.Add(compare_file_run.DataFile, New Dictionary(Of Integer, Integer))
            End If
            For Each mast_ans As IFrameworkAnalysisSet In filesToRun.MasterFile.DataFile.Data.AnalysisSets.AnalysisSet
                ' Removing first keeps Add from throwing on a duplicate key when the same file is
                ' processed again.
                If dictAnalysisSets(compare_file_run.DataFile).ContainsKey(mast_ans.Index.Value) Then
                    dictAnalysisSets(compare_file_run.DataFile).Remove(mast_ans.Index.Value)
                End If

                Dim anl_set_list_with_same_name As New List(Of IFrameworkAnalysisSet)

                For Each comp_ans As IFrameworkAnalysisSet In compare_file_run.DataFile.Data.AnalysisSets.AnalysisSet
                    If comp_ans.Name.Value = mast_ans.Name.Value Then
                        anl_set_list_with_same_name.Add(comp_ans)
                    End If
                Next
                ' If exactly one compare set has the master set's name, it is used regardless of
                ' index. For example, master index 3 "AM" with a single "AM" at index 1 in the
                ' compare file gives 3→1.
                If anl_set_list_with_same_name.Count = 1 Then
                    dictAnalysisSets(compare_file_run.DataFile).Add(mast_ans.Index.Value, anl_set_list_with_same_name(0).Index.Value)
                Else
                    ' With zero or several name matches, the match whose index equals the master's
                    ' is preferred. For example, "PM" at indexes 2 and 5 for master index 2 gives
                    ' 2→2.
                    Dim matchingIndex As IFrameworkAnalysisSet = Nothing
                    For Each comp_ans As IFrameworkAnalysisSet In anl_set_list_with_same_name
                        If comp_ans.Index.Value = mast_ans.Index.Value Then
                            matchingIndex = comp_ans
                        End If
                    Next

                    If matchingIndex IsNot Nothing Then
                        dictAnalysisSets(compare_file_run.DataFile).Add(mast_ans.Index.Value, matchingIndex.Index.Value)
                    Else
                        ' With no name match and no same-index match, this falls back to the
                        ' compare file's first set. If the file has no analysis sets at all,
                        ' FirstOrDefault gives Nothing and reading Index throws.
                        dictAnalysisSets(compare_file_run.DataFile).Add(mast_ans.Index.Value, compare_file_run.DataFile.Data.AnalysisSets.AnalysisSet.FirstOrDefault.Index.Value)
                    End If
                End If

            Next

            ' Demand sets follow the same name-then-index-then-first rules as analysis sets above.
            For Each mast_dem As IFrameworkDemandSet In filesToRun.MasterFile.DataFile.Data.DemandSets.DemandSet
                If Not dictDemandSets.ContainsKey(compare_file_run.DataFile) Then
                    dictDemandSets.Add(compare_file_run.DataFile, New Dictionary(Of Integer, Integer))
                End If
                If dictDemandSets(compare_file_run.DataFile).ContainsKey(mast_dem.Index.Value) Then
                    dictDemandSets(compare_file_run.DataFile).Remove(mast_dem.Index.Value)
                End If
                Dim dem_set_list_with_same_name As New List(Of IFrameworkDemandSet)

                For Each comp_dem As IFrameworkDemandSet In compare_file_run.DataFile.Data.DemandSets.DemandSet
                    If comp_dem.Name.Value = mast_dem.Name.Value Then
                        dem_set_list_with_same_name.Add(comp_dem)
                    End If
                Next

                If dem_set_list_with_same_name.Count = 1 Then
                    dictDemandSets(compare_file_run.DataFile).Add(mast_dem.Index.Value, dem_set_list_with_same_name(0).Index.Value)
                Else
                    Dim matchingIndex As IFrameworkDemandSet = Nothing
                    For Each comp_dem As IFrameworkDemandSet In dem_set_list_with_same_name
                        If comp_dem.Index.Value = mast_dem.Index.Value Then
                            matchingIndex = comp_dem
                        End If
                    Next

                    If matchingIndex IsNot Nothing Then
                        dictDemandSets(compare_file_run.DataFile).Add(mast_dem.Index.Value, matchingIndex.Index.Value)
                    Else
                        ' Same fallback as for analysis sets; it throws if the compare file has no
                        ' demand sets.
                        dictDemandSets(compare_file_run.DataFile).Add(mast_dem.Index.Value, compare_file_run.DataFile.Data.DemandSets.DemandSet.FirstOrDefault.Index.Value)
                    End If
                End If

            Next

        Next
    End Sub
    ''' <summary>
    ''' file must be the master or a compare file given to the constructor, and index must be a
    ''' master set index; otherwise the dictionary lookup throws KeyNotFoundException.
    ''' </summary>
    Public Function GetAnalysisSet(ByVal file As DataFile, ByVal index As Integer) As IFrameworkAnalysisSet
        Dim newIndex As Integer = dictAnalysisSets(file)(index)
        Return file.AnalysisSetManager.GetDataSetByIndex(newIndex)
    End Function

    ''' <summary>
    ''' Same contract as GetAnalysisSet, using the demand-set map and the file's demand-set manager.
    ''' </summary>
    Public Function GetDemandSet(ByVal file As DataFile, ByVal index As Integer) As IFrameworkDemandSet
        Dim newIndex As Integer = dictDemandSets(file)(index)
        Return file.DemandSetManager.GetDataSetByIndex(newIndex)
    End Function
End Class

''' <summary>
''' One data file with its display colour and the analysis and demand sets to run it with.
''' </summary>
Public Class FileSetPair
    Public ReadOnly DataFile As DataFile
    Public ReadOnly Color As Color
    Public ReadOnly AnalysisSet As IFrameworkAnalysisSet
    Public ReadOnly DemandSet As IFrameworkDemandSet

    Public Sub New(ByVal datafileIn As DataFile, ByVal colourIn As Color, ByVal analysisSetIn As IFrameworkAnalysisSet, ByVal demandSetIn As IFrameworkDemandSet)
        DataFile = datafileIn
        Color = colourIn
        AnalysisSet = analysisSetIn
        DemandSet = demandSetIn

        ' Fields are assigned before the checks, and any Nothing argument raises
        ' ArgumentException, so a constructed pair always has all three.
        If DataFile Is Nothing Then
            Throw New ArgumentException("Data File cannot be null")
        End If

        If AnalysisSet Is Nothing Then
            Throw New ArgumentException("Analysis Set cannot be null")
        End If

        If DemandSet Is Nothing Then
            Throw New ArgumentException("Demand Set cannot be null")
        End If
    End Sub

    ''' <summary>
    ''' Makes the pair's sets current on its file, comparing them by index so that a set already
    ''' selected is not selected again.
    ''' </summary>
    Public Function SwitchToSets() As Boolean
        Dim boolUpdateAnalysisSet As Boolean = False
        If DataFile.AnalysisSetManager.CurrentDataSet.Index.Value <> AnalysisSet.Index.Value Then
            DataFile.AnalysisSetManager.SelectAnalysisSet(AnalysisSet, False, False)
            boolUpdateAnalysisSet = True
        End If

        If DataFile.DemandSetManager.CurrentDataSet.Index.Value <> DemandSet.Index.Value Then
            DataFile.DemandSetManager.SelectDemandSet(DemandSet, False, False)
            ' This one flag also reports demand-set changes. For example, with the same analysis
            ' set but a different demand set, only the demand set is selected and the result is
            ' True.
            boolUpdateAnalysisSet = True
        End If

        Return boolUpdateAnalysisSet
    End Function
End Class

End Namespace

Namespace FrameworkGui.Reports.ReportInputs
    ''' <summary>
    ''' One run: an id, the master pair and the compare pairs, with CompareFiles holding the list
    ''' passed in.
    ''' </summary>
    Public Class ReportRunSetItem
        Public ReadOnly Id As Integer
        Public ReadOnly MasterFile As App.RunSets.FileSetPair
        Public ReadOnly CompareFiles As ICollection(Of App.RunSets.FileSetPair)

        Public Sub New(ByVal IDin As Integer, ByVal MasterFileIn As App.RunSets.FileSetPair, ByVal CompareFilesIn As List(Of App.RunSets.FileSetPair))
            Id = IDin
            MasterFile = MasterFileIn
            CompareFiles = CompareFilesIn
        End Sub

        Public ReadOnly Property AllFiles As ICollection(Of App.RunSets.FileSetPair)
            Get
                ' The master comes first, then the compare pairs in order, in a new list built on
                ' each call.
                Dim list As New List(Of App.RunSets.FileSetPair) From {MasterFile}
                list.AddRange(CompareFiles)
                Return list
            End Get
        End Property
    End Class
End Namespace

Namespace App.RunResults
''' <summary>
''' Pairs a success flag with an exception; the constructor does not check that the two agree.
''' </summary>
Public Class RunOutcome
    Public ReadOnly Succeeded As Boolean
    Public ReadOnly [Error] As Exception

    Public Sub New(ByVal statusIn As Boolean, ByVal exceptionIn As Exception)
        Succeeded = statusIn
        [Error] = exceptionIn
    End Sub
End Class
End Namespace
