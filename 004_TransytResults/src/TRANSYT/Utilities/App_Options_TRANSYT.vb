' Holds the program's user-scoped options as typed properties over the keyed settings store
' inherited from Framework.Utilities.App_Options. Attributes on each property supply a default
' value, decide whether it appears in a property grid, and give a localised name, description and
' category. Getters read the stored Object by key and convert it implicitly to the property's
' type. Setters write the value straight back, except MaxAutoGeneratedStages, which clamps it
' first. PushSettingsIntoGlobalsWhereRequired copies colours, display modes and other values into
' AppGlobals.GlobalSettings and App.SignalDefaults, so those globals see a change made here only
' after it runs again.
Namespace TRANSYT.Utilities
''' <summary>
''' Every accessor below goes through the inherited default indexer with a key spelled exactly like
''' its property name. Renaming a property therefore means renaming its key string too, or the two
''' stop matching.
''' </summary>
Public Class App_Options_TRANSYT
    Inherits Framework.Utilities.App_Options

    ''' <summary>
    ''' Each category string starts with a digit and a dot, so sorting category names as text gives
    ''' the order 0 to 9 shown here, e.g. "0. Appearance" sorts before "1. General".
    ''' </summary>
    Private Const catagoryAppearance As String = "0. Appearance"
    Private Const CatagoryGeneral As String = "1. General"
    Private Const CatagoryLocalisation As String = "2. Localisation"
    Private Const CatagoryReports As String = "3. Reports"
    Private Const CatagoryNetcon As String = "4. Junction/Network diagram"
    Private Const CatagoryColours As String = "5. Colours"
    Private Const CatagorySignals As String = "6. Signals"
    Private Const CatagoryDiagrams As String = "7. Diagrams"
    Private Const CatagoryComparison As String = "8. Comparison Tool"
    Private Const CatagoryAimsun As String = "9. Aimsun Plugin"
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Exhaustive Data Outline"),
     Annotations.LocalisedDescription("If ticked, the Data Outline will always show sections for links, local matrices, etc, even if the file contains no such items.  Otherwise, these sections will only be shown if the file contains at least one object of the relevant type."),
     Annotations.LocalisedCategory(catagoryAppearance)>
    Public Property ExhaustiveDataOutline As Boolean
        Get
            ' The indexer returns Object, and Return converts it to Boolean implicitly. That
            ' narrowing from Object needs late binding to be permitted in this file, and every
            ' getter in the class uses the same pattern.
            Return Me("ExhaustiveDataOutline")
        End Get
        Set(value As Boolean)
            Me("ExhaustiveDataOutline") = value
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) keeps this counter out of the options grid, so users cannot edit it there.
    ''' It starts from the default 0 and changes only when code assigns it.
    ''' </summary>
    <System.Configuration.UserScopedSetting(),
    System.Configuration.DefaultSettingValue("0"),
    System.ComponentModel.Browsable(False),
    Annotations.LocalisedDisplayName("TRANSYT run count"),
    Annotations.LocalisedDescription("Tracks the number of times the program has been run to determine usage tracking opt-in point."),
    Annotations.LocalisedCategory(CatagoryGeneral)>
    Public Property UsageTrackingRunCount As Integer
        Get
            Return Me("UsageTrackingRunCount")
        End Get
        Set(value As Integer)
            Me("UsageTrackingRunCount") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
    System.Configuration.DefaultSettingValue("False"),
    System.ComponentModel.Browsable(True),
    Annotations.LocalisedDisplayName("Customer Improvement Programme enabled"),
    Annotations.LocalisedDescription("If True then anonymous statistics about how TRANSYT is used are collected and sent to ELVITRO to help improve the program."),
    Annotations.LocalisedCategory(CatagoryGeneral)>
    Public Property FeatureUsageTrackingEnabled As Boolean
        Get
            ' Defaults to False, so collection stays off until the value is set to True; it sits
            ' in the General category next to the hidden run count.
            Return Me("FeatureUsageTrackingEnabled")
        End Get
        Set(value As Boolean)
            Me("FeatureUsageTrackingEnabled") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("PhaseToPhaseAndStageToStage"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Phase/Stage Display Names"),
     Annotations.LocalisedDescription("Select the type of Phase and Stage names you would like for TRANSYT. Note: Changes will take effect on reloading TRANSYT. (Some changes will be immediate)"),
     Annotations.LocalisedCategory(CatagoryLocalisation)>
    Public Property PhaseStageNames As EnumPhaseStageNames
        Get
            ' The default string "PhaseToPhaseAndStageToStage" is parsed by member name, so it
            ' must stay the name of an EnumPhaseStageNames member; here it names member 0.
            ' PushSettingsIntoGlobalsWhereRequired copies this value into the globals.
            Return Me("PhaseStageNames")
        End Get
        Set(value As EnumPhaseStageNames)
            Me("PhaseStageNames") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("SCATS split time"),
     Annotations.LocalisedDescription("Select an option to display SCATS split time"),
     Annotations.LocalisedCategory(CatagoryLocalisation)>
    Public Property SCATSSplitTime As Boolean
        Get
            ' Plain Boolean flag in the Localisation category with a default of False; nothing in
            ' this class reads it beyond the accessor.
            Return Me("SCATSSplitTime")
        End Get
        Set(value As Boolean)
            Me("SCATSSplitTime") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Use Triangular PDM option and defaults"),
     Annotations.LocalisedDescription("This determines if the Triangular PDM option is used for new files or is available as a setting for existing files. The setting can be found in Traffic options in the Data Outline. Bus PDM parameter defaults are different if this option is set."),
     Annotations.LocalisedCategory(CatagoryLocalisation)>
    Public Property EnableChileanPdmOption As Boolean
        Get
            ' Code refers to this option as EnableChileanPdmOption, while the grid shows the
            ' localised Triangular PDM wording. Its key must keep the code name, whatever the
            ' display text says.
            Return Me("EnableChileanPdmOption")
        End Get
        Set(value As Boolean)
            Me("EnableChileanPdmOption") = value
        End Set
    End Property

    'Phases and Stages

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("Numbers"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Format of Stage ID"),
     Annotations.LocalisedDescription("Identify Stages by letters (i.e. A,B,C,...) or numbers (1,2,3,...) by default."),
     Annotations.LocalisedCategory(CatagorySignals)>
    Public Property StageIDFormat As PhaseStageDisplayFormat
        Get
            ' The default "Numbers" is parsed into PhaseStageDisplayFormat by name, so it must
            ' match a member of that enum. Phase IDs below default to "Letters", so out of the box
            ' stages and phases use different ID formats.
            Return Me("StageIDFormat")
        End Get
        Set(value As PhaseStageDisplayFormat)
            Me("StageIDFormat") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("Letters"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Format of Phase ID"),
     Annotations.LocalisedDescription("Identify Phases by letters (i.e. A,B,C,...) or numbers (1,2,3,...) by default."),
     Annotations.LocalisedCategory(CatagorySignals)>
    Public Property PhaseIDFormat As PhaseStageDisplayFormat
        Get
            Return Me("PhaseIDFormat")
        End Get
        Set(value As PhaseStageDisplayFormat)
            Me("PhaseIDFormat") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("30"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Maximum number of auto-generated stages"),
     Annotations.LocalisedDescription("Specifies the maximum number of stages that should be generated by the OSCADY Pro-style stage generation algorithm."),
     Annotations.LocalisedCategory(CatagorySignals)>
    Public Property MaxAutoGeneratedStages As Integer
        Get
            Return Me("MaxAutoGeneratedStages")
        End Get
        Set(value As Integer)
            ' Clamps the value into 10 to 1000 before storing it. For example, 5 gives Max(10,
            ' Min(5, 1000)) = 10, 2000 gives Max(10, 1000) = 1000, and the default 30 is kept. The
            ' getter does no clamping, so a value that reaches the store without passing through
            ' this setter is returned unchanged.
            Me("MaxAutoGeneratedStages") = Math.Max(10, Math.Min(value, 1000))
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Show Tx Values"),
     Annotations.LocalisedDescription("Specifies whether Tx values should be shown (for Dutch 'halfstarre' applications)."),
     Annotations.LocalisedCategory(CatagorySignals)>
    Public Property ShowTxValues As Boolean
        Get
            ' Default False; a plain flag with no conversion beyond the implicit Boolean cast
            ' shared by all getters.
            Return Me("ShowTxValues")
        End Get
        Set(value As Boolean)
            Me("ShowTxValues") = value
        End Set
    End Property

    'Colours and Shading
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("LimeGreen"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Signals: Actual Green Colour"),
     Annotations.LocalisedDescription("Select the colour for green signals"),
     Annotations.LocalisedCategory(CatagoryColours)>
    Public Property SignalsActualGreenColour As Color
        Get
            ' The stored value is read as Object so it can be tested for Nothing before
            ' conversion. Color is a value type, so in that branch Return Nothing yields the
            ' default structure, Color.Empty, not a null reference.
            Dim temp As Object = Me("SignalsActualGreenColour")
            If temp Is Nothing Then
                Return Nothing
            Else
                ' Otherwise the Object is converted implicitly to Color. Every Color property
                ' below repeats this Nothing check and conversion.
                Return temp
            End If
        End Get
        Set(value As Color)
            Me("SignalsActualGreenColour") = value
        End Set
    End Property

    ''' <summary>
    ''' The default "LightGreen" is a named System.Drawing colour, parsed from its string when the
    ''' user has stored no value. Any default given to a Color property must be a name or format
    ''' that Color's converter accepts.
    ''' </summary>
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("LightGreen"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Signals: Effective Green Colour"),
     Annotations.LocalisedDescription("Select the colour for green signals"),
     Annotations.LocalisedCategory(CatagoryColours)>
    Public Property SignalsEffectiveGreenColour As Color
        Get
            Dim temp As Object = Me("SignalsEffectiveGreenColour")
            If temp Is Nothing Then
                Return Nothing
            Else
                Return temp
            End If
        End Get
        Set(value As Color)
            Me("SignalsEffectiveGreenColour") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("Red"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Signals: Red Colour"),
     Annotations.LocalisedDescription("Select the colour for red signals"),
     Annotations.LocalisedCategory(CatagoryColours)>
    Public Property SignalsRedColour As Color
        Get
            ' Default "Red". PushSettingsIntoGlobalsWhereRequired places this colour third in the
            ' numbered global colour slots.
            Dim temp As Object = Me("SignalsRedColour")
            If temp Is Nothing Then
                Return Nothing
            Else
                Return temp
            End If
        End Get
        Set(value As Color)
            Me("SignalsRedColour") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("Black"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Signals: Blackout Colour"),
     Annotations.LocalisedDescription("Select the colour for signal Blackout"),
     Annotations.LocalisedCategory(CatagoryColours)>
    Public Property SignalsBlackoutColour As Color
        Get
            ' The blackout colour defaults to "Black" and becomes DefaultColorFour in the globals.
            Dim temp As Object = Me("SignalsBlackoutColour")
            If temp Is Nothing Then
                Return Nothing
            Else
                Return temp
            End If
        End Get
        Set(value As Color)
            Me("SignalsBlackoutColour") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("Orange"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Signals: Amber"),
     Annotations.LocalisedDescription("Select the colour for signal Amber"),
     Annotations.LocalisedCategory(CatagoryColours)>
    Public Property SignalsAmberColour As Color
        Get
            ' Amber signals default to the named colour "Orange", which is also the default for
            ' Netcon_BendSelection. This value fills DefaultColorFive.
            Dim temp As Object = Me("SignalsAmberColour")
            If temp Is Nothing Then
                Return Nothing
            Else
                Return temp
            End If
        End Get
        Set(value As Color)
            Me("SignalsAmberColour") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Use phase colours in timing diagram."),
     Annotations.LocalisedDescription("Select an option to use phase colours in timing diagram."),
     Annotations.LocalisedCategory(CatagoryColours)>
    Public Property UsePhaseColours As Boolean
        Get
            ' Default False. The description of PhaseTimingsDiagramShowPhaseKey refers to this
            ' option, but nothing in this class ties the two values together.
            Return Me("UsePhaseColours")
        End Get
        Set(value As Boolean)
            Me("UsePhaseColours") = value
        End Set
    End Property

    'Netcon options

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("true"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Show Overlapping Links"),
     Annotations.LocalisedDescription("Select if overlapping links should be highlighted in NetCon."),
     Annotations.LocalisedCategory(CatagoryNetcon)>
    Public Property ShowOverlappingLinks As Boolean
        Get
            ' The lowercase default "true" parses the same as "True", because Boolean parsing
            ' ignores case, so this flag starts on.
            Return Me("ShowOverlappingLinks")
        End Get
        Set(value As Boolean)
            Me("ShowOverlappingLinks") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("LightBlue"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Overlapping Links Colour"),
     Annotations.LocalisedDescription("Select the colour for overlapping links in Netcon"),
     Annotations.LocalisedCategory(CatagoryNetcon)>
    Public Property Netcon_OverlappingLinks As Color
        Get
            ' Same Nothing-to-Color.Empty handling as the signal colours. The default "LightBlue"
            ' ends up in DefaultColorSix.
            Dim temp As Object = Me("Netcon_OverlappingLinks")
            If temp Is Nothing Then
                Return Nothing
            Else
                Return temp
            End If
        End Get
        Set(value As Color)
            Me("Netcon_OverlappingLinks") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("Orange"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Bend Selection Colour"),
     Annotations.LocalisedDescription("Select the colour used for bend handle selection in Netcon"),
     Annotations.LocalisedCategory(CatagoryNetcon)>
    Public Property Netcon_BendSelection As Color
        Get
            ' Default "Orange". This colour feeds DefaultColorSeven, the last numbered colour slot
            ' that PushSettingsIntoGlobalsWhereRequired fills.
            Dim temp As Object = Me("Netcon_BendSelection")
            If temp Is Nothing Then
                Return Nothing
            Else
                Return temp
            End If
        End Get
        Set(value As Color)
            Me("Netcon_BendSelection") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Prompt for IDs"),
     Annotations.LocalisedDescription("If ticked, Netcon will ask you for an ID for newly created streams etc.  Otherwise, they will be automatically set."),
     Annotations.LocalisedCategory(CatagoryNetcon)>
    Public Property NetCon_PromptForIDs As Boolean
        Get
            ' Default False. When it is off, the description says IDs for new items are assigned
            ' automatically.
            Return Me("NetCon_PromptForIDs")
        End Get
        Set(value As Boolean)
            Me("NetCon_PromptForIDs") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("True"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("No bend points for newly created items"),
     Annotations.LocalisedDescription("If ticked, then streams etc can be added by simply clicking to set the start and end position.  (Use the middle mouse button to add bend points.)  Otherwise, each click sets a bend point and right-clicking sets the end position, as in previous versions of TRANSYT."),
     Annotations.LocalisedCategory(CatagoryNetcon)>
    Public Property NoBendPointsForNewlyCreatedItems As Boolean
        Get
            ' Defaults to True, the reverse of the other Netcon flags. The click-based creation
            ' mode is therefore the starting behaviour.
            Return Me("NoBendPointsForNewlyCreatedItems")
        End Get
        Set(value As Boolean)
            Me("NoBendPointsForNewlyCreatedItems") = value
        End Set
    End Property

    'Diagram settings

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Use Effective Greens in Graphs"),
     Annotations.LocalisedDescription("Tick if graphs should show effective greens rather than actual greens."),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property UseEffectiveGreensInGraphs As Boolean
        Get
            ' Default False, meaning graphs start from actual greens; a plain flag in the Diagrams
            ' category.
            Return Me("UseEffectiveGreensInGraphs")
        End Get
        Set(value As Boolean)
            Me("UseEffectiveGreensInGraphs") = value
        End Set
    End Property

    ''' <summary>
    ''' Members take the implicit values 0 and 1. The FlowGraphUnits default names FlowPerHour by
    ''' string, so renaming a member also means changing that DefaultSettingValue.
    ''' </summary>
    Public Enum EnumFlowGraphUnits
        FlowPerHour
        FlowPerStep
    End Enum
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("FlowPerHour"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Flow units for Flow graphs"),
     Annotations.LocalisedDescription("Select how the vertical axis of flow profile graphs should be scaled."),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property FlowGraphUnits As EnumFlowGraphUnits
        Get
            ' Returns the stored value converted to EnumFlowGraphUnits; a fresh store gives
            ' FlowPerHour from the default string.
            Return Me("FlowGraphUnits")
        End Get
        Set(value As EnumFlowGraphUnits)
            Me("FlowGraphUnits") = value
        End Set
    End Property

    ''' <summary> Selection of spatial graph units. </summary>
    Public Enum EnumSpatialGraphUnits
        ''' <summary>
        ''' Implicit value 0, which is also the member named by the SpatialGraphUnits default
        ''' "Distance".
        ''' </summary>
        Distance
        PCU
    End Enum
    ''' <summary> Selects if graphs use distance/PCU flows for the vertical axis. </summary>
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("Distance"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Flow units for Spatial graphs"),
     Annotations.LocalisedDescription("Select how the vertical axis of spatial graphs should be scaled."),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property SpatialGraphUnits As EnumSpatialGraphUnits
        Get
            ' Converted implicitly to EnumSpatialGraphUnits. Renaming Distance or PCU would also
            ' require editing the default string above.
            Return Me("SpatialGraphUnits")
        End Get
        Set(value As EnumSpatialGraphUnits)
            Me("SpatialGraphUnits") = value
        End Set
    End Property

    'Phase Timings Diagram

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show Effective Greens in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then effective greens will also be shown in the phase timings diagram alongside the actual timings"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowEffectiveGreens As Boolean
        Get
            ' This and the following phase timings diagram flags are all Browsable(False), so they
            ' never appear in the options grid. Their defaults are mixed: ShowPhaseDelays,
            ' ShowZeroLengthIntergreens and IndicatePhasesOnMinimum start True, and the rest start
            ' False.
            Return Me("PhaseTimingsDiagramShowEffectiveGreens")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowEffectiveGreens") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show Link / Traffic Stream ID's in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then Link and Traffic Stream ID's will appear down the right hand side of the phase timings diagram"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowLinkTrafficStreamIDs As Boolean
        Get
            ' Default False, so no IDs are shown on a fresh store.
            Return Me("PhaseTimingsDiagramShowLinkTrafficStreamIDs")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowLinkTrafficStreamIDs") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("True"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show Losing / Gaining Delays in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then Losing and Gaining delays will be shown in the phase timings diagram"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowPhaseDelays As Boolean
        Get
            ' Default True, one of the three phase timings flags that start on.
            Return Me("PhaseTimingsDiagramShowPhaseDelays")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowPhaseDelays") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show Preceeding Interstages in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then preceeding interstages will be shown in the phase timings diagram"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowPrecedingInterstages As Boolean
        Get
            ' The key and property use the spelling PrecedingInterstages. Only that key string
            ' matters for lookup, not the display text.
            Return Me("PhaseTimingsDiagramShowPrecedingInterstages")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowPrecedingInterstages") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show Stage Minimums in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then stage minimums will be shown in the phase timings diagram"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowStageMinimums As Boolean
        Get
            Return Me("PhaseTimingsDiagramShowStageMinimums")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowStageMinimums") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show All Intergreens in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then all intergreens even ones to phases not running in the next stage will be shown in the phase timings diagram"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowAllIntergreens As Boolean
        Get
            ' Default False. The description says turning it on also shows intergreens to phases
            ' that do not run in the next stage.
            Return Me("PhaseTimingsDiagramShowAllIntergreens")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowAllIntergreens") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("True"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show Zero Length Intergreens in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then Zero Length Intergreens will be shown in the phase timings diagram"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowZeroLengthIntergreens As Boolean
        Get
            ' Default True, so zero-length intergreens are drawn unless the user turns this off.
            Return Me("PhaseTimingsDiagramShowZeroLengthIntergreens")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowZeroLengthIntergreens") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("False"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Show Phase Key in Phase Timings Diagram"),
     Annotations.LocalisedDescription("If enabled then the phase key will be shown in the phase timings diagram if the phase colours option is on"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramShowPhaseKey As Boolean
        Get
            ' Default False. Its description links its effect to UsePhaseColours, which is a
            ' separate key.
            Return Me("PhaseTimingsDiagramShowPhaseKey")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramShowPhaseKey") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("True"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("Indicate Phases on Minimum"),
     Annotations.LocalisedDescription("If enabled then phases on their minimum will be underlined in orange"),
     Annotations.LocalisedCategory(CatagoryDiagrams)>
    Public Property PhaseTimingsDiagramIndicatePhasesOnMinimum As Boolean
        Get
            ' Default True; a hidden flag converted like the others.
            Return Me("PhaseTimingsDiagramIndicatePhasesOnMinimum")
        End Get
        Set(value As Boolean)
            Me("PhaseTimingsDiagramIndicatePhasesOnMinimum") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("9050"),
     System.ComponentModel.Browsable(False),
     Annotations.LocalisedDisplayName("TRANSYT-Aimsun Link port number"),
     Annotations.LocalisedDescription("Select the port number to use for the TCP connection to Aimsun. You should only need to change this on the advice of your network administrator. Make sure to set the same port number in Aimsun."),
     Annotations.LocalisedCategory(CatagoryAimsun)>
    Public Property Port_number As Integer
        Get
            ' Hidden from the grid despite its localised text. It defaults to 9050, and the setter
            ' stores any Integer with no range check, unlike MaxAutoGeneratedStages.
            Return Me("Port_number")
        End Get
        Set(value As Integer)
            Me("Port_number") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
    System.Configuration.DefaultSettingValue("False"),
    System.ComponentModel.Browsable(True),
    Annotations.LocalisedDisplayName("Include Fuel Consumption figures"),
    Annotations.LocalisedDescription("Use this mode if reports should include Fuel Consumption figures"),
    Framework.Utilities.App_Options.ImportFromExternal(),
    Annotations.LocalisedCategory(CatagoryReports)>
    Public Property ReportIncludeFuelConsumption As Boolean
        Get
            ' This is the only property in the class that also carries the base class's
            ' ImportFromExternal attribute; otherwise it is a plain Boolean defaulting to False.
            Return Me("ReportIncludeFuelConsumption")
        End Get
        Set(value As Boolean)
            Me("ReportIncludeFuelConsumption") = value
        End Set
    End Property

    Protected Overridable Sub ReloadLayouts()
    End Sub

    ''' <summary>
    ''' Copies option values into shared globals. The base version runs first, so any globals it
    ''' sets are in place before the values specific to this class are written.
    ''' </summary>
    Public Overrides Sub PushSettingsIntoGlobalsWhereRequired()
        MyBase.PushSettingsIntoGlobalsWhereRequired()

        ' This value is taken from GlobalSettings.settings, not from a property of this class, so
        ' each call refreshes it from that other store.
        AppGlobals.GlobalSettings.LinkArrowStyle = AppGlobals.GlobalSettings.settings.LinkConnectorArrowType

        ' Each Color is wrapped in a new App.Utilities.Colour built from the value read now, so
        ' the global slot holds its own object. A colour changed later reaches the globals only on
        ' the next call. The numbered slots run actual green, effective green, red, blackout,
        ' amber.
        AppGlobals.GlobalSettings.DefaultColorOne = New App.Utilities.Colour(SignalsActualGreenColour)
        AppGlobals.GlobalSettings.DefaultColorTwo = New App.Utilities.Colour(SignalsEffectiveGreenColour)
        AppGlobals.GlobalSettings.DefaultColorThree = New App.Utilities.Colour(SignalsRedColour)
        AppGlobals.GlobalSettings.DefaultColorFour = New App.Utilities.Colour(SignalsBlackoutColour)
        AppGlobals.GlobalSettings.DefaultColorFive = New App.Utilities.Colour(SignalsAmberColour)

        AppGlobals.GlobalSettings.ShowLinkArrows = ShowOverlappingLinks
        ' Slots six and seven take the two Netcon colours, read through the same Nothing-checked
        ' getters as the signal colours.
        AppGlobals.GlobalSettings.DefaultColorSix = New App.Utilities.Colour(Netcon_OverlappingLinks)
        AppGlobals.GlobalSettings.DefaultColorSeven = New App.Utilities.Colour(Netcon_BendSelection)

        AppGlobals.GlobalSettings.ShowNodeLabels = NetCon_PromptForIDs

        ' The enum value is copied directly each call, which lets the globals pick up a new
        ' phase/stage naming mode as soon as this runs.
        AppGlobals.GlobalSettings.PhaseStageNameMode = PhaseStageNames

        App.SignalDefaults.SignalDefaultSettings._defaultStageMinimum = MaxAutoGeneratedStages
    End Sub

#Region "Menu Settings Groupings"
    'These settings groupings appear on their own pages and should not be visibile from 
    <System.Configuration.UserScopedSetting()>
    <System.Configuration.DefaultSettingValue("<Layouts/>")>
    <System.ComponentModel.Browsable(False)>
    Public Property ReportConfigurator_Layouts() As String
        Get
            ' Defaults to an empty Layouts element, so a fresh store holds markup with a root but
            ' no layouts. The string is stored and returned without parsing or validation here.
            Return Me("ReportConfigurator_Layouts")
        End Get
        Set(value As String)
            Me("ReportConfigurator_Layouts") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting()>
    <System.Configuration.DefaultSettingValue("<Layouts/>")>
    <System.ComponentModel.Browsable(False)>
    Public Property ReportConfigurator_Layouts_External() As String
        Get
            ' Uses a separate key with the same empty-Layouts default, so this layout set is
            ' stored independently of ReportConfigurator_Layouts.
            Return Me("ReportConfigurator_Layouts_External")
        End Get
        Set(value As String)
            Me("ReportConfigurator_Layouts_External") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValue("£"),
     System.ComponentModel.Browsable(True),
     Annotations.LocalisedDisplayName("Cost Unit for new files"),
     Annotations.LocalisedDescription("This option will setup a cost unit."),
     Annotations.LocalisedCategory(CatagoryLocalisation)>
    Public Property CostUnit As String
        Get
            ' The default "£" is a plain string with no conversion. Although it sits in this
            ' region, it is Browsable(True) and so appears in the grid under Localisation.
            Return Me("CostUnit")
        End Get
        Set(value As String)
            Me("CostUnit") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting()>
    <System.Configuration.DefaultSettingValue("<Layouts/>")>
    <System.ComponentModel.Browsable(False)>
    Public Property Netcon_Text_Layouts() As String
        Get
            ' A third independent layout string, hidden from the grid, with the same empty-Layouts
            ' default as the report layouts.
            Return Me("Netcon_Text_Layouts")
        End Get
        Set(value As String)
            Me("Netcon_Text_Layouts") = value
        End Set
    End Property
#End Region

#Region " Purposefully Reduced Settings menu "

    ''' <summary>
    ''' Members take the implicit values 0, 1 and 2. PhaseStageNames stores one of these and
    ''' defaults to member 0 by name, so member names must stay in step with that default string.
    ''' </summary>
    Public Enum EnumPhaseStageNames
        PhaseToPhaseAndStageToStage ' Phase:Phase ===> Stage:Stage
        PhaseToSignalGroupAndStageToPhase ' Phase:SignalGroup ==> Stage:Phase
        PhaseToSignalGroup ' Phase:SignalGroup ==> Stage:Stage

    End Enum

#End Region

End Class

End Namespace
