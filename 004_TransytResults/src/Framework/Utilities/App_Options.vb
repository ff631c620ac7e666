' Defines the program's per-user settings on top of ApplicationSettingsBase, with each property
' reading and writing a named entry through the base indexer so that values persist between
' sessions. Attributes decide how each entry appears in a property grid: Browsable(False) entries
' are stored but hidden, and the category constants group the visible ones. When an instance is
' constructed, it upgrades earlier stored settings once, guarded by the Call_Upgrade flag. Every
' save first reassigns all values so that each one is written. Some accessors reshape values on
' the way through: undo points are clamped, an empty library path falls back to a default, and the
' stored text "Custom" maps to Special. PushSettingsIntoGlobalsWhereRequired copies selected
' values into AppState when it is called.
Imports System.ComponentModel
Imports System.Configuration
Imports Annotations
Imports App.Common
Imports App.Utilities

Namespace Framework.Utilities

    ''' <summary>
    ''' Each property's name must equal the string key it passes to Me(...). The base class builds
    ''' its Properties collection from the attributed properties by name, so a mismatch makes the
    ''' indexer look up a setting that was never declared, and that lookup throws.
    ''' </summary>
    Public Class App_Options
        Inherits System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Call_Upgrade defaults to True, so it is True when the stored user settings have never
        ''' passed through this block. In that case ApplicationSettingsBase.Upgrade copies over
        ''' values saved under an earlier application version.
        ''' </summary>
        Public Sub New()
            If Call_Upgrade Then
                Upgrade()
                ' The flag is set explicitly because when there is nothing to upgrade from,
                ' Upgrade leaves the default True in place, and this block would then run on every
                ' construction.
                Call_Upgrade = False
                ' Saving straight away persists the False flag so that later instances skip the
                ' upgrade. This Save also passes through OnSettingsSaving below.
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Mono saves a setting that was never assigned as empty text, which then reads back as an
        ''' empty string or not at all; assigning each setting its current value first keeps it.
        ''' </summary>
        Protected Overrides Sub OnSettingsSaving(sender As Object, e As CancelEventArgs)
            ' Properties holds every declared setting, including the hidden ones, so the
            ' self-assignment touches each of them, not only the ones the program changed during
            ' the session.
            For Each setting As System.Configuration.SettingsProperty In Properties
                Me(setting.Name) = Me(setting.Name)
            Next
            ' The base call comes after the loop, so SettingsSaving handlers, which may set
            ' e.Cancel, see every value already assigned.
            MyBase.OnSettingsSaving(sender, e)
        End Sub

        ''' <summary>
        ''' The numeric prefixes make the property grid's alphabetical category order follow 0 to 8.
        ''' Changing a prefix reorders the grouped sections the user sees.
        ''' </summary>
        Const catagoryAppearance As String = "0. Appearance"
        Const catagoryGeneral As String = "1. General"
        Const catagoryLocalisation As String = "2. Localisation"
        Const catagoryReports As String = "3. Reports"
        Const catagoryNetcon As String = "4. Junction/Network diagram"
        Const catagoryColours As String = "5. Colours"
        Const catagorySignals As String = "6. Signals"
        Const catagoryDiagrams As String = "7. Diagrams"
        ''' <summary>
        ''' Only Compare_show_only_differences uses this category, and that property is hidden from
        ''' the grid, so no visible entry falls under it.
        ''' </summary>
        Const catagoryComparison As String = "8. Comparison Tool"


        'A) USER SETTINGS
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("True")>
        Public Property Call_Upgrade() As Boolean
            Get
                ' Hidden from the grid. Within this class it is read and cleared only by the
                ' constructor's one-time upgrade block.
                Return Me("Call_Upgrade")
            End Get
            Set(value As Boolean)
                Me("Call_Upgrade") = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike its neighbours, this setting uses the plain DisplayName, Description and Category
        ''' attributes rather than the Localised ones, so its grid text is taken verbatim from these
        ''' strings.
        ''' </summary>
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("True")>
        <DisplayName("Use rotated data grids by default")>
        <Description("If ticked, then all data grids will appear with data fields as rows rather than columns when the datagrid is first shown.")>
        <Category(catagoryAppearance)>
        Public Property DataGridRotatedByDefault() As Boolean
            Get
                ' Me(...) returns Object. The implicit narrowing to the property type here and in
                ' the other getters needs Option Strict off, and it throws if the stored value
                ' cannot convert.
                Return Me("DataGridRotatedByDefault")
            End Get
            Set(value As Boolean)
                Me("DataGridRotatedByDefault") = value
            End Set
        End Property

        ''' <summary>
        ''' There is no DefaultSettingValue, so a fresh store holds no text for this setting and the
        ''' getter supplies the folder instead.
        ''' </summary>
        <Browsable(True)>
        <UserScopedSetting()>
        <LocalisedDisplayName("Library File folder path")>
        <Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
        <LocalisedDescription("Enter the path of the user library files directory")>
        <LocalisedCategory(catagoryGeneral)>
        Public Property LibraryFileFolderPath() As String
            Get
                Dim rv As String = CType(Me("LibraryFileFolderPath"), String)
                ' Nothing and the empty string both compare equal to "" in Visual Basic. An unset
                ' or cleared value therefore yields the UserLibraryFiles folder beside the
                ' executable: for an application folder X, the result is X\UserLibraryFiles. This
                ' fallback is recomputed on every read and is never stored.
                If rv = "" Then rv = My.Application.Info.DirectoryPath & "\UserLibraryFiles"
                Return rv
            End Get
            Set(value As String)
                ' Stored as given without checks. Assigning "" makes later reads fall back to the
                ' default folder again.
                Me("LibraryFileFolderPath") = value
            End Set
        End Property

        ''' <summary>
        ''' These hidden string settings hold markup. Each default is an empty element with no
        ''' entries rather than empty text, so the first read on a fresh store returns that element.
        ''' </summary>
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("<Filenames/>")>
        Public Property Last_Files() As String
            Get
                Return Me("Last_Files")
            End Get
            Set(value As String)
                Me("Last_Files") = value
            End Set
        End Property
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("<Layouts/>")>
        Public Property Window_Layouts() As String
            Get
                Return Me("Window_Layouts")
            End Get
            Set(value As String)
                Me("Window_Layouts") = value
            End Set
        End Property
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("<Layouts/>")>
        Public Property Grid_Layouts() As String
            Get
                Return Me("Grid_Layouts")
            End Get
            Set(value As String)
                Me("Grid_Layouts") = value
            End Set
        End Property
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("<Layouts/>")>
        Public Property Grid_Layouts_External() As String
            Get
                Return Me("Grid_Layouts_External")
            End Get
            Set(value As String)
                Me("Grid_Layouts_External") = value
            End Set
        End Property
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("<Registration />")>
        Public Property Registration_Settings() As String
            Get
                ' The default is an empty Registration element, in the same way the layout and
                ' file-list settings above default to empty elements.
                Return Me("Registration_Settings")
            End Get
            Set(value As String)
                Me("Registration_Settings") = value
            End Set
        End Property

        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <LocalisedDisplayName("Use Advanced Mode by default for new files")>
        <LocalisedDescription("This determines whether Advanced Mode should be switched on by default for new files.")>
        <LocalisedCategory(catagoryGeneral)>
        Public Property AdvancedModeByDefault As Boolean
            Get
                Return Me("AdvancedModeByDefault")
            End Get
            Set(value As Boolean)
                Me("AdvancedModeByDefault") = value
            End Set
        End Property

        <Browsable(True)>
        <LocalisedDescription("Tick to use a bold font in Data Editor and Data Grid screens. (Requires windows to be reopened)")>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <LocalisedDisplayName("Window Font Bold")>
        <LocalisedCategory(catagoryAppearance)>
        Public Property WindowFontBold As Boolean
            Get
                Return Me("WindowFontBold")
            End Get
            Set(value As Boolean)
                Me("WindowFontBold") = value
            End Set
        End Property

        ''' <summary>
        ''' The default "Small" is converted into EnumWindowFontScheme by member name.
        ''' </summary>
        <Browsable(True)>
        <LocalisedDescription("Select a font sizing scheme. (Requires windows to be reopened)")>
        <UserScopedSetting()>
        <DefaultSettingValue("Small")>
        <LocalisedDisplayName("Window Font Scheme")>
        <LocalisedCategory(catagoryAppearance)>
        Public Property WindowFontScheme As EnumWindowFontScheme
            Get
                Return Me("WindowFontScheme")
            End Get
            Set(value As EnumWindowFontScheme)
                Me("WindowFontScheme") = value
            End Set
        End Property

        ''' <summary>
        ''' Stored values and the DefaultSettingValue strings refer to members by name. Renaming a
        ''' member makes previously saved values, and any default naming it, fail to convert.
        ''' </summary>
        Public Enum EnumWindowFontScheme
            Small
            Medium
        End Enum

        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("20")>
        <LocalisedDisplayName("Number of Undo points")>
        <LocalisedDescription("Enter the number of Undo Points you would like stored in memory.  Allowing more undo points will increase memory usage. (Note: This setting applies to files on load or creation)")>
        <LocalisedCategory(catagoryGeneral)>
        Public Property MaxUndoPoints() As Integer
            Get
                ' The getter enforces only the lower bound, because the setter already caps new
                ' values at 50. A stored 0 or negative number reads as 1, while a value above 50
                ' that reached the store without going through the setter is returned unchanged.
                Return Math.Max(CInt(Me("MaxUndoPoints")), 1)
            End Get
            Set(value As Integer)
                ' Clamps to the range 1 to 50 before storing: 0 becomes 1, 80 becomes 50, and 20
                ' stays 20.
                value = Math.Min(Math.Max(value, 1), 50)
                Me("MaxUndoPoints") = value
            End Set
        End Property

        <Browsable(True)> <UserScopedSetting()> <DefaultSettingValue("False")>
        <LocalisedDisplayName("US Terminology")>
        <LocalisedDescription("Tick to use North American terminology for certain words and phrases.  Some changes will only take effect after restarting the program.")>
        <LocalisedCategory(catagoryLocalisation)>
        Public Property USTerminology() As Boolean
            Get
                Return Me("USTerminology")
            End Get
            Set(value As Boolean)
                Me("USTerminology") = value
            End Set
        End Property

        <Browsable(True)> <UserScopedSetting()> <DefaultSettingValue("DataEditor")>
        <LocalisedDisplayName("Default Editor")>
        <LocalisedDescription("Select which screen should be shown by default when editing an item (for example when double clicking in the Data Outline).")>
        <LocalisedCategory(catagoryAppearance)>
        Public Property DefaultEditor As EnumShowDataEditorOrGrid
            Get
                ' EnumShowDataEditorOrGrid has no Custom member, so a stored value that reads as
                ' the text "Custom" is reported as Special instead of going through the enum
                ' conversion.
                If CStr(Me("DefaultEditor")) = "Custom" Then
                    Return EnumShowDataEditorOrGrid.Special
                Else
                    ' Any other value goes through the implicit conversion to the enum. The setter
                    ' always writes an enum value, so once it has run, a stored "Custom" text is
                    ' replaced.
                    Return Me("DefaultEditor")
                End If
            End Get
            Set(value As EnumShowDataEditorOrGrid)
                Me("DefaultEditor") = value
            End Set
        End Property

        <Browsable(True)> <UserScopedSetting()> <DefaultSettingValue("Special")>
        <LocalisedDisplayName("Default Editor In Netcon")>
        <LocalisedDescription("Select what should be opened when going to edit an item from Netcon (For example double clicking on a Controller Stream)")>
        <LocalisedCategory(catagoryAppearance)>
        Public Property DefaultEditorNetcon As EnumShowDataEditorOrGrid
            Get
                ' Same Custom-to-Special mapping as DefaultEditor. Here the declared default is
                ' already Special.
                If CStr(Me("DefaultEditorNetcon")) = "Custom" Then
                    Return EnumShowDataEditorOrGrid.Special
                Else
                    Return Me("DefaultEditorNetcon")
                End If
            End Get
            Set(value As EnumShowDataEditorOrGrid)
                Me("DefaultEditorNetcon") = value
            End Set
        End Property


        <Browsable(True)> <UserScopedSetting()> <DefaultSettingValue("DriveOnLeft")>
        <LocalisedDisplayName("Default Driving Side")>
        <LocalisedDescription("Select the driving side to use for new files")>
        <LocalisedCategory(catagoryLocalisation)>
        Public Property DefaultDrivingSide() As EnumDefaultDrivingSide
            Get
                Return Me("DefaultDrivingSide")
            End Get
            Set(value As EnumDefaultDrivingSide)
                Me("DefaultDrivingSide") = value
            End Set
        End Property


        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("Small")>
        <LocalisedDisplayName("Font Size for reports")>
        <LocalisedDescription("Select the font size to be used in reports.")>
        <LocalisedCategory(catagoryReports)>
        Public Property ReportsFontSize() As EnumReportFontScheme
            Get
                Return Me("ReportsFontSize")
            End Get
            Set(value As EnumReportFontScheme)
                Me("ReportsFontSize") = value
            End Set
        End Property
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("UseSameLocationAsInputFile")>
        <LocalisedDisplayName("Reports Location Mode")>
        <LocalisedDescription("Select the type of location where generated reports should be saved")>
        <LocalisedCategory(catagoryReports)>
        Public Property ReportsLocationsMode() As EnumReportsLocationModes
            Get
                Return Me("ReportsLocationsMode")
            End Get
            Set(value As EnumReportsLocationModes)
                Me("ReportsLocationsMode") = value
            End Set
        End Property
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("")>
        <LocalisedDisplayName("Reports Folder")>
        <LocalisedDescription("Select the folder where generated reports should be saved, if appropriate")>
        <LocalisedCategory(catagoryReports)>
        <Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property ReportsFolder() As String
            Get
                ' When reports go beside the input file, the folder has no use, so the placeholder
                ' "(N/A)" is returned instead. The stored enum is compared as its integer, which
                ' is 0 for UseSameLocationAsInputFile. The stored folder is left untouched and is
                ' returned again once the mode becomes UseSpecifiedFolder.
                If CInt(Me("ReportsLocationsMode")) = EnumReportsLocationModes.UseSameLocationAsInputFile Then Return "(N/A)"
                Return Me("ReportsFolder")
            End Get
            Set(value As String)
                ' Empty input is ignored, so the folder cannot be cleared through this setter. Any
                ' non-empty text, including "(N/A)", is stored as it is.
                If value <> "" Then Me("ReportsFolder") = value
            End Set
        End Property
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <LocalisedDisplayName("Run all Analysis/Demand Sets")>
        <LocalisedDescription("Use this mode to include all Analysis/Demand sets when generating reports.  Individual sets can be included/excluded if necessary by editing the properties of individual sets.")>
        <LocalisedCategory(catagoryReports)>
        Public Property ReportRunAllSets() As Boolean
            Get
                Return Me("ReportRunAllSets")
            End Get
            Set(value As Boolean)
                Me("ReportRunAllSets") = value
            End Set
        End Property

        ''' <summary>
        ''' The lowercase "true" converts the same way as "True" elsewhere, because Boolean parsing
        ''' ignores case.
        ''' </summary>
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("true")>
        <LocalisedDisplayName("Colour Analysis/Demand Sets in new files")>
        <LocalisedDescription("If ticked, you can assign a colour to Analysis and Demand Sets.  Can also be set per-file in Data Outline>Options>Sorting and Display.")>
        <LocalisedCategory(catagoryColours)>
        Public Property UseColourForDataSets() As Boolean
            Get
                Return Me("UseColourForDataSets")
            End Get
            Set(value As Boolean)
                Me("UseColourForDataSets") = value
            End Set
        End Property

        ''' <summary>
        ''' The colour converter reads "230,255,230" as its red, green and blue components. The
        ''' status colours below use named colours such as Red and Gold instead.
        ''' </summary>
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("230,255,230")>
        <LocalisedDisplayName("Results Colour")>
        <LocalisedDescription("Select the colour used as the background for result items (to distinguish them from input items)")>
        <LocalisedCategory(catagoryColours)>
        Public Property ResultsColour() As System.Drawing.Color
            Get
                Return Me("ResultsColour")
            End Get
            Set(value As System.Drawing.Color)
                Me("ResultsColour") = value
            End Set
        End Property

        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("Red")>
        <LocalisedDisplayName("Status Error Colour")>
        <LocalisedDescription("Select the colour for errors")>
        <LocalisedCategory(catagoryColours)>
        Public Property StatusErrorColour As System.Drawing.Color
            Get
                Return Me("StatusErrorColour")
            End Get
            Set(ByVal Value As Drawing.Color)
                Me("StatusErrorColour") = Value
            End Set
        End Property
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("Gold")>
        <LocalisedDisplayName("Status Warning Colour")>
        <LocalisedDescription("Select the colour for warnings")>
        <LocalisedCategory(catagoryColours)>
        Public Property StatusWarningColour As System.Drawing.Color
            Get
                Return Me("StatusWarningColour")
            End Get
            Set(ByVal Value As Drawing.Color)
                Me("StatusWarningColour") = Value
            End Set
        End Property
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("LightGray")>
        <LocalisedDisplayName("Status Info Colour")>
        <LocalisedDescription("Select the colour for info")>
        <LocalisedCategory(catagoryColours)>
        Public Property StatusInfoColour As System.Drawing.Color
            Get
                Return Me("StatusInfoColour")
            End Get
            Set(ByVal Value As Drawing.Color)
                Me("StatusInfoColour") = Value
            End Set
        End Property
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("Green")>
        <LocalisedDisplayName("Status Good Colour")>
        <LocalisedDescription("Select the colour for good")>
        <LocalisedCategory(catagoryColours)>
        Public Property StatusGoodColour As System.Drawing.Color
            Get
                Return Me("StatusGoodColour")
            End Get
            Set(ByVal Value As Drawing.Color)
                Me("StatusGoodColour") = Value
            End Set
        End Property

        ''' <summary>
        ''' Hidden markup string that defaults to an empty Dialogs element holding no entries.
        ''' </summary>
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("<Dialogs></Dialogs>")>
        Public Property DialogBoxStates As String
            Get
                Return Me("DialogBoxStates")
            End Get
            Set(ByVal Value As String)
                Me("DialogBoxStates") = Value
            End Set
        End Property


        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("false")>
        <LocalisedDisplayName("Safe Mode")>
        <LocalisedDescription("Select this option if you experience text corruption or other graphics problems in the junction/network diagram.")>
        <LocalisedCategory(catagoryNetcon)>
        Public Property NetCon_SafeMode As Boolean
            Get
                Return Me("NetCon_SafeMode")
            End Get
            Set(value As Boolean)
                Me("NetCon_SafeMode") = value
            End Set
        End Property
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("true")>
        <LocalisedDisplayName("Use hardware acceleration")>
        <LocalisedDescription("Disable this option if you experience problems opening the junction/network diagram.")>
        <LocalisedCategory(catagoryNetcon)>
        Public Property OpenGlHardwareAcceleration As Boolean
            Get
                Return Me("OpenGlHardwareAcceleration")
            End Get
            Set(ByVal Value As Boolean)
                Me("OpenGlHardwareAcceleration") = Value
            End Set
        End Property
        ''' <summary>
        ''' There is no default and no fallback in the getter, so unlike LibraryFileFolderPath this
        ''' can read back as Nothing or empty text.
        ''' </summary>
        <Browsable(True)>
        <UserScopedSetting()>
        <LocalisedDisplayName("3D models folder")>
        <Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
        <LocalisedDescription("Enter the path of folder where 3D model files are stored.")>
        <LocalisedCategory(catagoryNetcon)>
        Public Property FolderFor3DModels As String
            Get
                Return Me("FolderFor3DModels")
            End Get
            Set(value As String)
                Me("FolderFor3DModels") = value
            End Set
        End Property

        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("Orange")>
        <LocalisedDisplayName("Selection Colour")>
        <LocalisedDescription("Select the colour used for selection highlighting in the junction/network diagram.")>
        <LocalisedCategory(catagoryNetcon)>
        Public Property Netcon_Selection As Drawing.Color
            Get
                Return Me("Netcon_Selection")
            End Get
            Set(ByVal Value As Drawing.Color)
                Me("Netcon_Selection") = Value
            End Set
        End Property

        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("True")>
        <LocalisedDisplayName("Start junction/network diagram inside main window")>
        <LocalisedDescription("If unticked, then the junction/network diagram will appear outside the main program window by default.  Can also be set by right-clicking the diagram.")>
        <LocalisedCategory(catagoryNetcon)>
        Public Property Netcon_StartInMDI As Boolean
            Get
                Return Me("Netcon_StartInMDI")
            End Get
            Set(value As Boolean)
                Me("Netcon_StartInMDI") = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid, so its display name, description and category are not shown there.
        ''' The value is still stored and saved like the others.
        ''' </summary>
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <LocalisedDisplayName("Show Only Differences")>
        <LocalisedDescription("Configure the comparison tool to show only differneces between files")>
        <LocalisedCategory(catagoryComparison)>
        Public Property Compare_show_only_differences As Boolean
            Get
                Return Me("Compare_show_only_differences")
            End Get
            Set(value As Boolean)
                Me("Compare_show_only_differences") = value
            End Set
        End Property

        ''' <summary>
        ''' Values are read from AppHost.SettingsFramework, not from this instance, and copied into
        ''' AppState at the time of the call. AppState does not follow later changes to these
        ''' settings until this runs again. Each colour is wrapped in a new Colour object on every
        ''' call.
        ''' </summary>
        Public Overridable Sub PushSettingsIntoGlobalsWhereRequired()
            AppState.TitleTextColor = New Colour(AppHost.SettingsFramework.StatusErrorColour)
            AppState.LabelTextColor = New Colour(AppHost.SettingsFramework.StatusWarningColour)
            AppState.HeaderTextColor = New Colour(AppHost.SettingsFramework.StatusInfoColour)
            AppState.DefaultTextColor = New Colour(AppHost.SettingsFramework.StatusGoodColour)
            ' Boolean and string values are copied directly without conversion. FolderFor3DModels
            ' has no default, so LastMessage can receive Nothing.
            AppState.ShowMarkers = AppHost.SettingsFramework.NetCon_SafeMode
            AppState.KeyTextColor = New Colour(AppHost.SettingsFramework.Netcon_Selection)
            AppState.LastMessage = AppHost.SettingsFramework.FolderFor3DModels
            AppState.IsRendering = AppHost.SettingsFramework.USTerminology
        End Sub

        ''' <summary>
        ''' Empty in this class, so calling it does nothing unless a derived class overrides it.
        ''' </summary>
        Public Overridable Sub ChooseWhichSettingsUserShouldSee()
        End Sub

#Region "Attributes"
        Public Enum EnumDefaultDrivingSide
            DriveOnLeft
            DriveOnRight
        End Enum
        Public Enum enumStageSequenceMinorLinks
            Same_as_Major
            Hidden
        End Enum
        ''' <summary>
        ''' Special is the member that the DefaultEditor and DefaultEditorNetcon getters return for
        ''' stored "Custom" text. The square brackets only escape the identifier.
        ''' </summary>
        Public Enum EnumShowDataEditorOrGrid
            DataGrid
            DataEditor
            DataEditorAndDataGrid
            [Special]
        End Enum
        Public Enum EnumStageSequenceDiagramShowIDMode
            LinksTrafficStreams
            Phases
        End Enum
        Public Enum enumStageSequenceDepictionOfLinksOnRed
            Stoplines
            Arrows
            Hidden
            Faded
        End Enum
        Public Enum enumStageSequenceDepictionOfConnectors
            RedsAndGreens
            GreensOnly
            Faded
            None
        End Enum
        Public Enum EnumLinkConnectorArrowType
            Movements
            Downstream_Link_Direction
        End Enum

        Public Enum EnumReportFontScheme
            Small
            Medium
        End Enum
        Public Enum EnumReportsLocationModes
            UseSameLocationAsInputFile
            UseSpecifiedFolder
        End Enum


        Public Enum EnumWindowColourScheme
            Light
            Dark
        End Enum


        ''' <summary>
        ''' A marker attribute with no members, allowed only on properties. None of the properties
        ''' in this class carry it.
        ''' </summary>
        <AttributeUsage(AttributeTargets.Property)>
        Public Class ImportFromExternal
            Inherits System.Attribute
        End Class
#End Region

        ''' <summary>
        ''' Like the other general settings, both audit-trail options are visible in the grid, store
        ''' a Boolean, and default to False.
        ''' </summary>
        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <LocalisedDisplayName("Audit Trail: Prompt to save status for new files")>
        <LocalisedDescription("If ticked, new files will be set up so that you will be prompted to enter an Audit Trail status every time you save the file.")>
        <LocalisedCategory(catagoryGeneral)>
        Public Property PromptAuditTrailStatusForNewFile() As Boolean
            Get
                Return Me("PromptAuditTrailStatusForNewFile")
            End Get
            Set(ByVal Value As Boolean)
                Me("PromptAuditTrailStatusForNewFile") = Value
            End Set
        End Property

        <Browsable(True)>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <LocalisedDisplayName("Audit Trail: Log everything for new files")>
        <LocalisedDescription("Tick if you would like to automatically turn on 'log everything' Audit Trail mode for new files.")>
        <LocalisedCategory(catagoryGeneral)>
        Public Property UseEventLogForNewFile() As Boolean
            Get
                Return Me("UseEventLogForNewFile")
            End Get
            Set(ByVal Value As Boolean)
                Me("UseEventLogForNewFile") = Value
            End Set
        End Property

        ''' <summary>
        ''' The stage-sequence diagram settings from here to the end are hidden from the grid. They
        ''' are still read and saved through the same indexer, and each default string must match a
        ''' member name of its enum exactly, underscores included.
        ''' </summary>
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("Arrows")>
        <LocalisedDisplayName("Depiction of Links on Red")>
        <LocalisedDescription("Select the style that will be used for links on red")>
        <LocalisedCategory(catagoryDiagrams)>
        Public Property StageSequenceDiagramDepictionOfLinksOnRed As enumStageSequenceDepictionOfLinksOnRed
            Get
                Return Me("StageSequenceDiagramDepictionOfLinksOnRed")
            End Get
            Set(value As enumStageSequenceDepictionOfLinksOnRed)
                Me("StageSequenceDiagramDepictionOfLinksOnRed") = value
            End Set
        End Property
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("Hidden")>
        <LocalisedDisplayName("Minor Links")>
        <LocalisedDescription("Select the style that will be used for minor links.")>
        <LocalisedCategory(catagoryDiagrams)>
        Public Property StageSequenceDiagramMinorLinks As enumStageSequenceMinorLinks
            Get
                Return Me("StageSequenceDiagramMinorLinks")
            End Get
            Set(ByVal value As enumStageSequenceMinorLinks)
                Me("StageSequenceDiagramMinorLinks") = value
            End Set
        End Property
        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("None")>
        <LocalisedDisplayName("Depiction of Connectors")>
        <LocalisedDescription("Select the style that will be used for connectors")>
        <LocalisedCategory(catagoryDiagrams)>
        Public Property StageSequenceDiagramDepictionOfConnectors As enumStageSequenceDepictionOfConnectors
            Get
                Return Me("StageSequenceDiagramDepictionOfConnectors")
            End Get
            Set(value As enumStageSequenceDepictionOfConnectors)
                Me("StageSequenceDiagramDepictionOfConnectors") = value
            End Set
        End Property

        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("Phases")>
        <LocalisedDisplayName("Stage Sequence Diagram ID Mode")>
        <LocalisedDescription("Select the style that will be used for showing IDs in the stage sequence diagram.")>
        <LocalisedCategory(catagoryDiagrams)>
        Public Property ShowIDMode As EnumStageSequenceDiagramShowIDMode
            Get
                Return Me("ShowIDMode")
            End Get
            Set(ByVal value As EnumStageSequenceDiagramShowIDMode)
                Me("ShowIDMode") = value
            End Set
        End Property

        <Browsable(False)>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <LocalisedDisplayName("Stage Sequence Diagram Include Phase Diagram")>
        <LocalisedDescription("Select whether the stage sequence diagram will include a phase diagram.")>
        <LocalisedCategory(catagoryDiagrams)>
        Public Property StageSequenceDiagramIncludePhaseDiagram As Boolean
            Get
                Return Me("StageSequenceDiagramIncludePhaseDiagram")
            End Get
            Set(value As Boolean)
                Me("StageSequenceDiagramIncludePhaseDiagram") = value
            End Set
        End Property

        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <Browsable(False)>
        <LocalisedDescription("Select whether the stage sequence diagram will include a diagram showing the permitted stage changes.")>
        <LocalisedDisplayName("Stage Sequence Diagram Permitted Stage Changes Diagram")>
        <LocalisedCategory(catagoryDiagrams)>
        Public Property StageSequenceDiagramIncludePermittedStageChangesDiagram As Boolean
            Get
                Return Me("StageSequenceDiagramIncludePermittedStageChangesDiagram")
            End Get
            Set(value As Boolean)
                Me("StageSequenceDiagramIncludePermittedStageChangesDiagram") = value
            End Set
        End Property

        ''' <summary>
        ''' The default "Movements" names a member of EnumLinkConnectorArrowType. The other member,
        ''' Downstream_Link_Direction, is the only alternative the converter accepts for this
        ''' setting.
        ''' </summary>
        <UserScopedSetting()>
        <DefaultSettingValue("Movements")>
        <Browsable(False)>
        <LocalisedDescription("Select the style of link connectors used, TRANSYT 12 Style or Directional")>
        <LocalisedDisplayName("Link Connector Arrow Type")>
        <LocalisedCategory(catagoryDiagrams)>
        Public Property LinkConnectorArrowType As EnumLinkConnectorArrowType
            Get
                Return Me("LinkConnectorArrowType")
            End Get
            Set(value As EnumLinkConnectorArrowType)
                Me("LinkConnectorArrowType") = value
            End Set
        End Property
    End Class
End Namespace
