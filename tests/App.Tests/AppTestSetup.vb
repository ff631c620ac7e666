''' <summary>
''' The registrations of App.Startup.StartupRunner that importing into a new data file needs,
''' made once per test run (no window, no licence check).
''' </summary>
Friend Module AppTestSetup
    Private _started As Boolean = False

    Public Sub EnsureStarted()
        If _started Then Return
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
        Global.App.Common.AppState.ParseCommandLineFlags()
        _started = True
    End Sub
End Module
