' Decides whether the editor may add or remove occurrences of a schema element, and holds shared,
' replaceable rule objects together with a base data file updater. RuleEvaluator starts from the
' schema's occurrence limits and refuses result elements outright. It clears both permits when the
' current analysis or demand set is locked and the element belongs to that set, then passes both
' to an overridable hook. RuleRegistry keeps one shared instance of each rule object; its setters
' let other code swap in a subclass for every later caller. DataFileUpdateBase.Update first
' normalises set IDs and names, then runs the ApplyUpdate hook, then resets the application
' status.
Imports Core
Imports Framework

Namespace DataFileRules
    Friend Class RuleEvaluator
        Protected Friend Sub New()
        End Sub

        ''' <summary>
        ''' Uses the manager's parent as the node and the manager's own schema, so this asks whether
        ''' another sibling of the same kind can be added.
        ''' </summary>
        Public Function CanAdd(ByVal dataFile As DataFileNS.DataFile, ByVal manager As IModelObject) As Boolean
            Return CanAddToNode(dataFile, manager.Parent, manager.Schema)
        End Function

        Public Function CanRemove(ByVal dataFile As DataFileNS.DataFile, ByVal manager As IModelObject) As Boolean
            Return CanRemoveFromNode(dataFile, manager.Parent, manager.Schema)
        End Function

        ''' <summary>
        ''' Both permits are computed even though only permitAdd is returned, so that
        ''' ApplyRuleOverrides receives the pair ByRef and can change either one.
        ''' </summary>
        Public Function CanAddToNode(ByVal dataFile As DataFileNS.DataFile, ByVal data As IModelObject, ByVal schema As SchemaModel.SchemaElement) As Boolean
            Dim permitAdd As Boolean = SchemaModel.SchemaElement.CanAddOccurrence(data, schema)
            Dim permitRemove As Boolean = SchemaModel.SchemaElement.CanRemoveOccurrence(data, schema)
            ' Result elements return before the hook runs, so no override can make them addable.
            Select Case schema.Name
                Case "Results", "NetworkResults", "PathResults", "FlowElementResults", "ResultSet"
                    Return False
            End Select

            'NO add/removes IF IN THE ACTIVE GROUP AND LOCKED!!!
            If dataFile.AnalysisSetManager.CurrentDataSet.Locked.Value AndAlso schema.InAnalysisSet Then
                permitAdd = False
                permitRemove = False
            End If
            If dataFile.DemandSetManager.CurrentDataSet.Locked.Value AndAlso schema.InDemandSet Then
                permitAdd = False
                permitRemove = False
            End If
            ' The hook may change the permits by reference, so the value returned is the one read
            ' after it runs.
            ApplyRuleOverrides(dataFile, data, schema, permitAdd, permitRemove)
            Return permitAdd
        End Function

        ''' <summary>
        ''' Mirrors CanAddToNode step for step, but returns permitRemove.
        ''' </summary>
        Public Function CanRemoveFromNode(ByVal dataFile As DataFileNS.DataFile, ByVal data As IModelObject, ByVal schema As SchemaModel.SchemaElement) As Boolean
            Dim permitAdd As Boolean = SchemaModel.SchemaElement.CanAddOccurrence(data, schema)
            Dim permitRemove As Boolean = SchemaModel.SchemaElement.CanRemoveOccurrence(data, schema)
            Select Case schema.Name
                Case "Results", "NetworkResults", "PathResults", "FlowElementResults", "ResultSet"
                    Return False
            End Select

            'NO add/removes IF IN THE ACTIVE GROUP AND LOCKED!!!
            If dataFile.AnalysisSetManager.CurrentDataSet.Locked.Value AndAlso schema.InAnalysisSet Then
                permitAdd = False
                permitRemove = False
            End If
            If dataFile.DemandSetManager.CurrentDataSet.Locked.Value AndAlso schema.InDemandSet Then
                permitAdd = False
                permitRemove = False
            End If
            ApplyRuleOverrides(dataFile, data, schema, permitAdd, permitRemove)
            Return permitRemove
        End Function

        ' -- may be overriden to implement new rule
        Protected Overridable Sub ApplyRuleOverrides(ByVal dataFile As DataFileNS.DataFile, ByVal data As IModelObject, ByVal schema As SchemaModel.SchemaElement, ByRef allowAdd As Boolean, ByRef allowRemove As Boolean)
        End Sub
    End Class

    '-------------------------------------------------------

    Friend Class RuleRegistry
        ''' <summary>
        ''' Shared default; assigning through AddRemoveRules replaces it for every later caller in
        ''' the process.
        ''' </summary>
        Private Shared addRemoveRulesValue As RuleEvaluator = New RuleEvaluator

        Friend Shared Property AddRemoveRules() As RuleEvaluator
            Get
                Return addRemoveRulesValue
            End Get
            Set(ByVal value As RuleEvaluator)
                addRemoveRulesValue = value
            End Set
        End Property

        Private Shared onValueChangeValue As ValueChangeHandlerBase = New ValueChangeHandlerBase

        Friend Shared Property OnValueChange() As ValueChangeHandlerBase
            Get
                Return onValueChangeValue
            End Get
            Set(ByVal value As ValueChangeHandlerBase)
                onValueChangeValue = value
            End Set
        End Property

        Private Shared dataFileUpdaterValue As DataFileUpdateBase = New DataFileUpdateBase

        Friend Shared Property DataFileUpdater() As DataFileUpdateBase
            Get
                Return dataFileUpdaterValue
            End Get
            Set(ByVal value As DataFileUpdateBase)
                dataFileUpdaterValue = value
            End Set
        End Property

    End Class

    '---------------------------------------------------------------------

    Friend Class DataFileUpdateBase

        Protected Friend Sub New()
        End Sub

        Public Sub Dispose()
        End Sub

        ''' <summary>
        ''' The order matters: IDs and names are normalised, and AfterSetUpdates has run, before
        ''' ApplyUpdate sees the file. changedData is only passed on to ApplyUpdate, since the ID
        ''' normalisation does not set it.
        ''' </summary>
        Public Sub Update(ByVal dataFile As DataFileNS.DataFile, ByRef changedData As Boolean)
            UpdateDemandSetIDs(dataFile)
            ApplyUpdate(dataFile, changedData)
            App.Common.AppState.StatusManager.ResetStatus()
        End Sub

        ''' <summary>
        ''' Update never calls PreUpdate; a caller must invoke it separately.
        ''' </summary>
        Public Overridable Sub PreUpdate(ByVal dataFile As DataFileNS.DataFile, ByRef changesMade As Boolean)
        End Sub

        Protected Overridable Sub ApplyUpdate(ByVal dataFile As DataFileNS.DataFile, ByRef changedData As Boolean)
        End Sub

        Protected Overridable Sub AfterSetUpdates(ByVal dataFile As DataFileNS.DataFile)
        End Sub

        ''' <summary>
        ''' Example: a demand set reference "ds1" becomes "DS1". Each demand set name is rebuilt as
        ''' the scenario name and the time period name, each passed through FormatName and joined by
        ''' ", ".
        ''' </summary>
        Private Sub UpdateDemandSetIDs(ByVal dataFile As DataFileNS.DataFile)
            'convert demand and analysis set ids to upper case
            'mostly for backwardly compatibily 
            For Each aset As Framework.FrameworkData.IFrameworkAnalysisSet In dataFile.Data.AnalysisSets.AnalysisSet
                aset.DemandSet.Value = aset.DemandSet.Value.ToUpper
            Next

            For Each ds As Framework.FrameworkData.IFrameworkDemandSet In dataFile.Data.DemandSets.DemandSet
                ds.DemandSets.Value = ds.DemandSets.Value.ToUpper
                'allways contruct the name internally in the same way
                ds.Name.Value = String.Format("{0}, {1}", App.FileLoading.Logger.FormatName(ds.ScenarioName.Value), App.FileLoading.Logger.FormatName(ds.TimePeriodName.Value))
            Next

            ' Runs after every set is normalised, so overrides see upper-case IDs and the rebuilt
            ' names.
            AfterSetUpdates(dataFile)
        End Sub
    End Class
End Namespace
