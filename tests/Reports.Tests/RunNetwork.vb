Imports TRANSYT.DataFileNS

' The program's registries and caches are shared and single-threaded: the tests take turns.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's starter network (two signalled entries through one controller), built in code
''' and run once, behind the demo gate (the model run is called directly).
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
        Global.Totalling.TotaliserHolder.DataTotaliser = New Global.App.Results.LevelOfServiceValueProvider
        Global.App.Common.AppHost2.SettingsFramework = New Global.TRANSYT_GUI.Utilities.App_Options_TRANSYT_GUI
        Global.App.Common.AppHost2.ElvitroApplication = New Global.App.Startup.ElvitroApplicationInfo
        Global.App.Base.UtilityRegistry.UtilReport = New Global.App.Presentation.TransytReportProvider
        Global.App.Base.UtilityRegistry.UtilGrid = New Global.App.Presentation.ReportLayoutProvider
        Global.App.Base.UtilityRegistry.UtilDataGrid = New Global.App.Presentation.NetworkFilterProvider
        Global.DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules = New Global.TRANSYT.Presentation.FieldPresentationRulesTransyt
        Global.DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules = New Global.PresentationOverrides.PresentationOverride
        Global.FileRunnerProviders.FileRunnerProvider.UtilDataFileRunner = New Global.TransytRunners.TransytAnalysisRunner
        Global.App.Base.UtilityRegistry.UtilUsageTracking = New Global.TRANSYT_GUI.Utilities.UtilUsageTrackingTRANSYT
        Global.App.Common.AppState.ParseCommandLineFlags()
        _file = New DataFileTransyt(True)
        Assert.True(_file.Runner.ExecuteGuarded(False, Global.Animation2.ModelRunner.RunMode.Background, False))
        Return _file
    End Function
End Module
