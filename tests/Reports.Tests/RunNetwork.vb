Imports TRANSYT.DataFileNS

' The program's registries and caches are shared and single-threaded: the tests take turns.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A small network imported from a Synchro file and run once, behind the demo gate (the model run
''' is called directly).
''' </summary>
Friend Module RunNetwork
    Private _file As DataFileTransyt

    Public Function Load() As DataFileTransyt
        If _file IsNot Nothing Then Return _file
        Global.App.Serialization.XmlHelpers.UtilXml = New Global.XmlValidationMessages.DataFieldLocator
        Global.App.Serialization.XmlHelpers.UtilXmlFixer = New Global.Transyt.Defaults.TransytXmlUpgrader
        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification = New Global.TRANSYT.Utilities.DataModel.UtilDataModelGenericModificationTransyt
        Global.Utilities.DataModelUtilities.UtilDataModelId = New Global.App.Labels.DataModelIdUtility
        Global.Utilities.DataModelUtilities.UtilDataModelValidation = New Global.Utilities.RangeChecker
        Global.Utilities.DataModelUtilities.UtilDataModelExploring = New Global.App.Labels.CodeLabelBase
        Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper = New Global.App.Labels.LabelFormatter
        Global.DataFileRules.RuleRegistry.DataFileUpdater = New Global.App.Transyt.Filters.TransytFlowRecalculator
        Global.DataFileRules.RuleRegistry.AddRemoveRules = New Global.App.Transyt.Filters.TransytElementFilter
        Global.App.Common.AppHost2.SettingsFramework = New Global.TRANSYT_GUI.Utilities.App_Options_TRANSYT_GUI
        Global.App.Common.AppHost2.ElvitroApplication = New Global.App.Startup.ElvitroApplicationInfo
        Global.App.Base.UtilityRegistry.UtilReport = New Global.App.Presentation.TransytReportProvider
        Global.App.Common.AppState.ParseCommandLineFlags()
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestFiles", "synchro-two-junctions.csv")
        _file = DirectCast(New TRANSYT.ImportExport.SyncroImport().LoadDataFile(path, True), DataFileTransyt)
        Assert.True(_file.Runner.ExecuteGuarded(False, Global.Animation2.ModelRunner.RunMode.Background, False))
        Return _file
    End Function

    ''' <summary>
    ''' The model network holding the approach of a link, and the approach.
    ''' </summary>
    Public Function FindApproach(file As DataFileTransyt, link As TRANSYTDataModel.TRANSYTData.Link, ByRef model As NetworkModel.SignalizedNetwork) As NetworkModel.Approach
        For Each candidate As NetworkModel.SignalizedNetwork In file(1).InputData.networks
            Dim approach As NetworkModel.Approach = candidate.FindLink(link)
            If approach IsNot Nothing Then
                model = candidate
                Return approach
            End If
        Next
        Return Nothing
    End Function
End Module
