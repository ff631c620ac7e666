''' <summary>
''' The services a data file needs, registered as StartupRunner.RunStartup registers them, without
''' its start-up dialogues and file checks. Licences are checked as the program checks them, so the
''' program is in demo mode.
''' </summary>
Friend NotInheritable Class ProgramServices

    Private Shared _started As Boolean

    Public Shared Sub Start()
        If _started Then Exit Sub
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.InvariantCulture
        App.Serialization.XmlHelpers.UtilXml = New XmlValidationMessages.DataFieldLocator
        App.Serialization.XmlHelpers.UtilXmlValidation = New XmlValidationMessages.ValidationMessageReporter
        App.Serialization.XmlHelpers.UtilXmlFixer = New Global.Transyt.Defaults.TransytXmlUpgrader
        App.Serialization.XmlHelpers.UtilXmlFixerPrompt = New App.UpgradeMessages.UpgradeMessageNotifier
        Utilities.DataModelUtilities.UtilDataModelGenericModification = New Global.TRANSYT.Utilities.DataModel.UtilDataModelGenericModificationTransyt
        Utilities.DataModelUtilities.UtilDataModelId = New App.Labels.DataModelIdUtility
        Utilities.DataModelUtilities.UtilDataModelValidation = New RangeCheckReporting.RangeCheckReporter
        Utilities.DataModelUtilities.UtilDataModelExploring = New App.Labels.CodeLabelBase
        Utilities.DataModelUtilities.UtilDataModelXPathHelper = New App.Labels.LabelFormatter
        App.FileLoading.DataFileUtilities.UtilItemFinding = New App.Presentation.TransytItemFinder
        App.FileLoading.DataFileUtilities.UtilDataFile = New App.Presentation.TransytWelcomeFileOpener
        DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules = New Global.TRANSYT.Presentation.FieldPresentationRulesTransyt
        DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules = New PresentationOverrides.PresentationOverride
        ValidationResults.ValidatorRulesProvider.FileValidatorRules = New ValidationRunner.DataFileValidationRunner
        DataFileRules.RuleRegistry.DataFileUpdater = New App.Transyt.Filters.TransytFlowRecalculator
        DataFileRules.RuleRegistry.AddRemoveRules = New App.Transyt.Filters.TransytElementFilter
        DataFileRules.RuleRegistry.OnValueChange = New CycleTimeChange.OverlappingGreenPeriodHandler
        Totalling.TotaliserHolder.DataTotaliser = New App.Results.LevelOfServiceValueProvider
        App.Common.AppHost2.SettingsFramework = New TRANSYT_GUI.Utilities.App_Options_TRANSYT_GUI
        App.Common.AppHost2.ElvitroApplication = New App.Startup.ElvitroApplicationInfo
        App.Base.UtilityRegistry.UtilReport = New App.Presentation.TransytReportProvider
        App.Base.UtilityRegistry.UtilUsageTracking = New TRANSYT_GUI.Utilities.UtilUsageTrackingTRANSYT
        App.Common.AppState.ParseCommandLineFlags()
        _started = True
    End Sub

End Class
