''' <summary>
''' The registrations of App.Startup.StartupRunner.RunStartup, and the steps after them, made once
''' per test run without its dialogues (missing-file check, demo prompt, about box). The licences
''' are checked as the program checks them, so the program is in demo mode.
''' </summary>
Friend Module ProgramServices
    ''' <summary>
    ''' Set only as Start's last step, so a step that throws leaves it False and the next call runs
    ''' the whole sequence again.
    ''' </summary>
    Private _started As Boolean = False

    Public Sub Start()
        If _started Then Return
        ' Fixes the UI culture of the calling thread before the translation manager is set up, so
        ' resources resolve the same on every machine; other threads keep their own culture.
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.InvariantCulture
        ' Keyed by stage: Dictionary.Add throws ArgumentException if the same stage is added
        ' twice.
        Dim dicLanguages As New Dictionary(Of Global.LanguageManagement.Stage, String)
        dicLanguages.Add(Global.LanguageManagement.Stage.Russian, Global.GuiResources.UiResources.Russian_Translation)
        dicLanguages.Add(Global.LanguageManagement.Stage.Portuguese, Global.GuiResources.UiResources.Portugues_Translation)
        dicLanguages.Add(Global.LanguageManagement.Stage.French, Global.GuiResources.UiResources.French_Translation)
        Global.LanguageManagement.DebugFlags.DefaultLanguage()
        ' Initialize is reached through this shared property, so the property is assigned first.
        Global.LanguageManagement.TranslationManager.LanguageManager = New Global.LanguageManagement.TranslationManager
        Global.LanguageManagement.TranslationManager.LanguageManager.Initialize(dicLanguages, New Guid("00000000-0000-0000-0000-000000000000"))

        ' Each line from here fills one shared slot with this program's implementation. They are
        ' all filled before the startup steps below run, and the screens the tests open reach
        ' these through the same slots.
        Global.App.Serialization.XmlHelpers.UtilXml = New Global.XmlValidationMessages.DataFieldLocator
        Global.App.Serialization.XmlHelpers.UtilXmlValidation = New Global.XmlValidationMessages.ValidationMessageReporter
        Global.App.Serialization.XmlHelpers.UtilXmlFixer = New Global.Transyt.Defaults.TransytXmlUpgrader
        Global.App.Serialization.XmlHelpers.UtilXmlFixerPrompt = New Global.App.UpgradeMessages.UpgradeMessageNotifier
        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification = New Global.TRANSYT.Utilities.DataModel.UtilDataModelGenericModificationTransyt
        Global.Utilities.DataModelUtilities.UtilDataModelId = New Global.App.Labels.DataModelIdUtility
        Global.Utilities.DataModelUtilities.UtilDataModelValidation = New Global.RangeCheckReporting.RangeCheckReporter
        Global.Utilities.DataModelUtilities.UtilDataModelExploring = New Global.App.Labels.CodeLabelBase
        Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper = New Global.App.Labels.LabelFormatter
        Global.App.FileLoading.DataFileUtilities.UtilItemFinding = New Global.App.Presentation.TransytItemFinder
        Global.App.FileLoading.DataFileUtilities.UtilDataFile = New Global.App.Presentation.TransytWelcomeFileOpener
        Global.FileRunnerProviders.FileRunnerProvider.UtilDataFileRunner = New Global.TransytRunners.TransytAnalysisRunner
        Global.DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules = New Global.TRANSYT.Presentation.FieldPresentationRulesTransyt
        Global.DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules = New Global.PresentationOverrides.PresentationOverride
        Global.ValidationResults.ValidatorRulesProvider.FileValidatorRules = New Global.ValidationRunner.DataFileValidationRunner
        Global.DataFileRules.RuleRegistry.DataFileUpdater = New Global.App.Transyt.Filters.TransytFlowRecalculator
        Global.DataFileRules.RuleRegistry.AddRemoveRules = New Global.App.Transyt.Filters.TransytElementFilter
        Global.DataFileRules.RuleRegistry.OnValueChange = New Global.CycleTimeChange.OverlappingGreenPeriodHandler
        Global.Totalling.TotaliserHolder.DataTotaliser = New Global.App.Results.LevelOfServiceValueProvider
        Global.App.Base.UtilityRegistry.UtilGrid = New Global.App.Presentation.ReportLayoutProvider
        Global.App.Base.UtilityRegistry.UtilFormDisplayer = New Global.App.Presentation.DataEditorDispatcher
        Global.App.Base.UtilityRegistry.UtilDataGrid = New Global.App.Presentation.NetworkFilterProvider
        Global.App.Base.UtilityRegistry.UtilReport = New Global.App.Presentation.TransytReportProvider
        Global.App.Base.UtilityRegistry.UtilWindowLayout = New Global.App.Presentation.TransytFormNameResolver
        Global.App.Base.UtilityRegistry.UtilDataEditor = New Global.App.Presentation.TransytLinkDataCollector
        Global.App.Base.UtilityRegistry.UtilDataOutline = New Global.App.Presentation.DataOutlineProvider
        Global.App.Base.UtilityRegistry.UtilAuditTrail = New Global.App.Presentation.ProjectStatusOptions
        Global.Localisation.Translator.AppSpecificTranslations = New Global.App.Presentation.PhaseStageTermTranslator
        Global.App.Common.AppHost.SettingsFramework = New Global.TRANSYT_GUI.Utilities.App_Options_TRANSYT_GUI
        ' Read back at the log sink step below, so this assignment must stay ahead of it.
        Global.App.Common.AppHost.ElvitroApplication = New Global.App.Startup.ElvitroApplicationInfo
        Global.TransytImport.ImportUtilityHolder.UtilImport = New Global.Dialogues.WinFormsDialogueService

        ' The startup steps that follow the registrations, kept in this order; the guard at the
        ' top means they run once per test run.
        Global.App.Common.AppState.ParseCommandLineFlags()
        Global.ConfigFlags.StartupOptions.ReadDebugFlag()
        Global.App.Managers.AppManagers.Initialize()
        Global.AppGlobals.GlobalSettings.Initialize()
        Global.App.Startup.AppState.InitializeLayoutAndNetcon()
        Global.App.Common.AppHost.ElvitroApplication.Log.AddSink(New Global.App.Diagnostics.SupportReportProvider)
        ' Assigned after the managers and global settings have been initialised, unlike the
        ' registrations above.
        Global.App.Base.UtilityRegistry.UtilUsageTracking = New Global.TRANSYT_GUI.Utilities.UtilUsageTrackingTRANSYT
        _started = True
    End Sub

    ''' <summary>
    ''' Nothing until MainWindow is first called; the same window is then returned for the rest of
    ''' the run.
    ''' </summary>
    Private _mainWindow As TRANSYT_GUI.Forms.frmTRANSYT

    ''' <summary>
    ''' The main window, made and shown once per test run as the program makes it once: closing it
    ''' disposes the program's one status bar manager.
    ''' </summary>
    Public Function MainWindow() As TRANSYT_GUI.Forms.frmTRANSYT
        ' Does not call Start itself; the tests shown call Start before asking for the window.
        If _mainWindow Is Nothing Then
            ' Written before the window is constructed, so both are already in place for anything
            ' the window reads while it is made and shown.
            Global.App.Startup.AppState.settings.ShowWelcomeScreen = False
            Global.App.Startup.AppState.settings.UsageTrackingRunCount = -1
            _mainWindow = New TRANSYT_GUI.Forms.frmTRANSYT()
            _mainWindow.Show()
        End If
        Return _mainWindow
    End Function

    ''' <summary>A file name in the temporary folder, removed by the caller.</summary>
    Public Function TempFileName() As String
        ' The "N" format gives 32 hex digits without hyphens, so each call yields a fresh name
        ' such as the temp folder plus 32 hex characters and ".t16"; no file is created here.
        Return IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".t16")
    End Function
End Module
