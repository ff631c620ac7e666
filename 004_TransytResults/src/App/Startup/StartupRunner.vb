' Brings the application up in one fixed sequence and takes it down again. RunStartup fixes the UI
' culture, registers translation resources and installs concrete implementations into the shared
' registries used by XML handling, the data model, file running, presentation, validation and the
' GUI. It then creates the settings and application objects that later steps read. After that it
' parses flags, initialises managers and layouts, attaches a log sink, checks native DLLs, starts
' usage tracking, handles the demo case and may show the about box. ShutdownServices saves
' settings and releases licences, the log and usage tracking at exit.
Namespace App.Startup
Friend Class StartupRunner

    ''' <summary>
    ''' Initialises the application e.g. translations, licensing, logging etc
    ''' </summary>
    Public Shared Sub RunStartup(ByVal translate As Boolean, ByVal demo As Boolean)

#Region " Enable Translation "
        'Set thread to be culture invariant
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.InvariantCulture

        'Set up language manager
        Dim dicLanguages As New Generic.Dictionary(Of LanguageManagement.Stage, String)
        ' Each stage maps to its translation resource, and Dictionary.Add throws if a stage is
        ' added twice.
        dicLanguages.Add(LanguageManagement.Stage.Russian, GuiResources.UiResources.Russian_Translation)
        dicLanguages.Add(LanguageManagement.Stage.Portuguese, GuiResources.UiResources.Portugues_Translation)
        dicLanguages.Add(LanguageManagement.Stage.French, GuiResources.UiResources.French_Translation)
        LanguageManagement.DebugFlags.DefaultLanguage()
        ' A new manager replaces any existing shared one before it is initialised with the
        ' language resources.
        LanguageManagement.TranslationManager.LanguageManager = New LanguageManagement.TranslationManager
        LanguageManagement.TranslationManager.LanguageManager.Initialize(dicLanguages, New Guid("00000000-0000-0000-0000-000000000000"))
#End Region

#Region " Utility Library Factory "

        '------- UTILITY FACTORY ----------------------
        'Xml
        App.Serialization.XmlHelpers.UtilXml = New XmlValidationMessages.DataFieldLocator
        App.Serialization.XmlHelpers.UtilXmlValidation = New XmlValidationMessages.ValidationMessageReporter
        App.Serialization.XmlHelpers.UtilXmlFixer = New Global.Transyt.Defaults.TransytXmlUpgrader
        App.Serialization.XmlHelpers.UtilXmlFixerPrompt = New App.UpgradeMessages.UpgradeMessageNotifier
        ' Data Model
        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification = New Global.TRANSYT.Utilities.DataModel.UtilDataModelGenericModificationTransyt
        Global.Utilities.DataModelUtilities.UtilDataModelId = New App.Labels.DataModelIdUtility
        Global.Utilities.DataModelUtilities.UtilDataModelValidation = New RangeCheckReporting.RangeCheckReporter
        Global.Utilities.DataModelUtilities.UtilDataModelExploring = New App.Labels.CodeLabelBase
        Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper = New App.Labels.LabelFormatter
        'Items
        App.FileLoading.DataFileUtilities.UtilItemFinding = New App.Presentation.TransytItemFinder
        App.FileLoading.DataFileUtilities.UtilDataFile = New App.Presentation.TransytWelcomeFileOpener

#End Region

#Region "File Runner Factory"
        FileRunnerProviders.FileRunnerProvider.UtilDataFileRunner = New TransytRunners.TransytAnalysisRunner
#End Region

#Region " Framework Factory "

        '------- UTILITY FACTORY ----------------------

        'Section Field Presentation Utilities
        DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules = New Global.TRANSYT.Presentation.FieldPresentationRulesTransyt
        DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules = New PresentationOverrides.PresentationOverride

        'File Validator
        ValidationResults.ValidatorRulesProvider.FileValidatorRules = New ValidationRunner.DataFileValidationRunner

        'File Updating
        DataFileRules.RuleRegistry.DataFileUpdater = New App.Transyt.Filters.TransytFlowRecalculator
        DataFileRules.RuleRegistry.AddRemoveRules = New App.Transyt.Filters.TransytElementFilter
        DataFileRules.RuleRegistry.OnValueChange = New CycleTimeChange.OverlappingGreenPeriodHandler

        'Totalisation
        Totalling.TotaliserHolder.DataTotaliser = New App.Results.LevelOfServiceValueProvider

        '------- GUI FACTORY ----------------------
        App.Base.UtilityRegistry.UtilGrid = New App.Presentation.ReportLayoutProvider
        App.Base.UtilityRegistry.UtilFormDisplayer = New App.Presentation.DataEditorDispatcher
        App.Base.UtilityRegistry.UtilDataGrid = New App.Presentation.NetworkFilterProvider
        App.Base.UtilityRegistry.UtilReport = New App.Presentation.TransytReportProvider
        App.Base.UtilityRegistry.UtilWindowLayout = New App.Presentation.TransytFormNameResolver
        App.Base.UtilityRegistry.UtilDataEditor = New App.Presentation.TransytLinkDataCollector
        App.Base.UtilityRegistry.UtilDataOutline = New App.Presentation.DataOutlineProvider
        App.Base.UtilityRegistry.UtilAuditTrail = New App.Presentation.ProjectStatusOptions

        'App Specific Translations
        Localisation.Translator.AppSpecificTranslations = New App.Presentation.PhaseStageTermTranslator

#End Region

        'App domain
        App.Common.AppHost.SettingsFramework = New TRANSYT_GUI.Utilities.App_Options_TRANSYT_GUI

        'ELVITRO application
        App.Common.AppHost.ElvitroApplication = New ElvitroApplicationInfo

        '------- UTILITY FACTORY ----------------------
        TransytImport.ImportUtilityHolder.UtilImport = New Dialogues.WinFormsDialogueService

        App.Common.AppState.ParseCommandLineFlags()
        ConfigFlags.StartupOptions.ReadDebugFlag()
        App.Managers.AppManagers.Initialize()
        AppGlobals.GlobalSettings.Initialize()
        ' Must follow the SettingsFramework assignment, because AppState.settings casts that
        ' object and hands it to the layout constructors.
        AppState.InitializeLayoutAndNetcon()

        ' Adds the support report sink to the log owned by ElvitroApplication, which exists only
        ' after the assignment above.
        App.Common.AppHost.ElvitroApplication.Log.AddSink(New App.Diagnostics.SupportReportProvider)

        'TRANSYT specific
        CheckFiles()

        'Usage tracking
        App.Base.UtilityRegistry.UtilUsageTracking = New TRANSYT_GUI.Utilities.UtilUsageTrackingTRANSYT
        ' The tracker is always registered but is started only when the settings allow it.
        ' ShutdownServices flushes it in either case.
        If AppState.settings.FeatureUsageTrackingEnabled Then App.Base.UtilityRegistry.UtilUsageTracking.Start()

        'Demo mode...
        If App.Common.AppHost.ElvitroApplication.Demo Then
            'A demo of this application has been requested?
            If demo Then
                'Exception will be dealt with by fail safe in form load
                Throw New Exception(Localisation.Translator.Translate("TRANSYT 16 is not registered."))
            Else
                ' Reached when the application reports Demo but the demo argument is False.
                ' Answering No stops the program through End, which ends the process immediately,
                ' so nothing after it in RunStartup runs.
                Dim Result As MsgBoxResult
                Result = MsgBox(Localisation.Translator.Translate("Would you like to run the TRANSYT 16 demo?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Localisation.Translator.Translate("Run Demo"))
                If Result = MsgBoxResult.No Then
                    'Quit
                    End
                End If
            End If
        End If

        ' The about box is shown only when translate is True, after every registry it relies on is
        ' in place.
        If translate Then DisplayAboutBox()

    End Sub

    ''' <summary>
    ''' ElvitroApplication is assigned after SettingsFramework in RunStartup, so SettingsFramework is
    ''' set whenever this check passes. If startup failed earlier, nothing is done.
    ''' </summary>
    Public Shared Sub ShutdownServices()
        If App.Common.AppHost.ElvitroApplication IsNot Nothing Then
            App.Common.AppHost.SettingsFramework.Save()
            App.Common.AppHost.ElvitroApplication.Licences.ReleaseLicences()
            App.Common.AppHost.ElvitroApplication.Log.Dispose()
            ' Usage tracking is assigned after ElvitroApplication, so it can still be Nothing if
            ' startup stopped in between.
            If App.Base.UtilityRegistry.UtilUsageTracking IsNot Nothing Then
                App.Base.UtilityRegistry.UtilUsageTracking.Flush()
            End If
        End If
    End Sub

#Region "Locale specific"

    ''' <summary>
    ''' Displays the initial TRANSYT GUI about box form
    ''' </summary>
    Private Shared Sub DisplayAboutBox()

        ' The form comes from the display utility registered in RunStartup, so that registration
        ' must already have run.
        Dim frmAbout As FrameworkGui.Forms.frmAboutBox = App.Base.UtilityRegistry.UtilFormDisplayer.CreateSplashBox()

        frmAbout.StartPosition = FormStartPosition.CenterScreen
        frmAbout.ShowDialog()
        ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is disposed
        ' here explicitly.
        frmAbout.Dispose()

    End Sub

#Region " Check DLLs "

    ''' <summary>
    ''' This only warns: a missing file shows a critical message box, and startup carries on.
    ''' </summary>
    Public Shared Sub CheckRequiredFile(ByVal filename As String)

        ' The file is looked up in the application's own folder, with a backslash joining the
        ' folder and the file name.
        If Not IO.File.Exists(App.Common.SharedHelpers.ApplicationLocation + "\" + filename) Then
            ' The two vbNewLine arguments fill {1} and {2}, leaving a blank line between the two
            ' sentences.
            MsgBox(String.Format(Localisation.Translator.Translate("A required file ({0}) is missing.{1}{2}Please check your installation; if this problem continues, please contact ELVITRO"), filename, vbNewLine, vbNewLine), MsgBoxStyle.Critical, "File Missing")
        End If

    End Sub

    Private Shared Sub CheckFiles()

        ' A pointer size of 8 bytes means a 64-bit process, which needs the _64 and _x64 builds of
        ' the native libraries.
        If IntPtr.Size = 8 Then
            'for 64 bit
            CheckRequiredFile("ERIS_Network_64.dll")
            CheckRequiredFile("ERIS_64.dll")

            CheckRequiredFile("OpenGL_x64.dll")
            CheckRequiredFile("OpenGLFont_x64.dll")
        Else
            'For 32 bit
            CheckRequiredFile("ERIS_Network.dll")
            CheckRequiredFile("ERIS.dll")

            CheckRequiredFile("OpenGL.dll")
            CheckRequiredFile("OpenGLFont.dll")
        End If

    End Sub

#End Region

#End Region

End Class
End Namespace
