' Copies user display and sorting options from a data file into process-wide static state held by
' AppState, GlobalSettings and SignalDefaultSettings. ApplyUserSettings first lets the settings
' framework push its values into globals. It then overwrites highlight alpha, the empty-value
' marker, comparer direction and strategy, link and source grouping modes and the driving side
' from the file. Each enum is translated through a Select Case, and any value outside the listed
' members throws, leaving the settings applied before that point in place.
' ApplyClearanceAndAmberTimes is independent and sets a single flag.
Imports System.Runtime.InteropServices
Imports TransytSorting
Imports Animation
Imports TRANSYT.DataFileNS
Imports App.SignalDefaults
Imports TransytResults
Imports App.Common
Imports AppGlobals
Imports Framework.Utilities.Sorting

Namespace Transyt.CycleTiming
Friend Class DisplaySettingsApplier
#Region "Public Shared Methods"


    ''' <summary>
    ''' The push into globals comes first, so the file values assigned below replace anything the
    ''' settings framework wrote for the same properties.
    ''' </summary>
    Public Shared Sub ApplyUserSettings(ByVal dataFile As DataFileTransyt)

        'Push all the settings into the global properties - there are performance optimisations that cannot be 
        ' done withint the GUI that have been applied to the settings form.
        AppHost.SettingsFramework.PushSettingsIntoGlobalsWhereRequired()

        ' Apply settings
        If AppState.KeyTextColor IsNot Nothing Then
            ' Both colours are optional globals, so each alpha is set only when its colour object
            ' exists.
            AppState.KeyTextColor.AlphaGdi = dataFile.TransytData.Netcon.Settings.SelectionHighlightAlpha.Value
        End If

        If GlobalSettings.DefaultColorSeven IsNot Nothing Then
            GlobalSettings.DefaultColorSeven.AlphaGdi = dataFile.TransytData.Netcon.Settings.SelectionHighlightAlpha.Value
        End If


        AppState.EmptyValueMarker = dataFile.TransytData.Options.Units.CostUnits.Value


        Dim utdfSort As SortingOptions = dataFile.TransytData.Options.Sorting
        Dim strSortDirection As SortingDirectionSetting.SortingDirection = utdfSort.SortingDirection.Value
        Dim sortingType As SortingTypeSetting.SortingType = utdfSort.SortingType.Value
        Dim ignorePrefixes As Boolean = utdfSort.IgnorePrefixesWhenSorting.Value
        Dim linkGrouping As LinkGroupingSetting.LinkGrouping = utdfSort.LinkGrouping.Value
        Dim sourceGrouping As SourceGroupingSetting.SourceGrouping = utdfSort.SourceGrouping.Value


        'Slight nuance to be handled - text sorting in TRANSYT uses a custom sorter, yet the NET framework has its own implementation. 
        'This causes slightly different sort results - annoying when regression testing so it must be addressed.
        'Some system settings may have the "use windows toe sort" option selected which could change results based on the users own windows settings
        '(canadian french, german ,english etc.)
        Select Case strSortDirection
            Case SortingDirectionSetting.SortingDirection.Descending
                AppState.Comparer.SortDirection = GenericComparer.SortingOrder.Descending
            Case SortingDirectionSetting.SortingDirection.Ascending
                AppState.Comparer.SortDirection = GenericComparer.SortingOrder.Ascending
            Case Else
                Throw New NotImplementedException("Unknown Sorting Type")
        End Select

        ' The settings enum and comparer strategies are paired as Numerical→Natural,
        ' Alphabetical→Numeric and FileOrder→Alphabetic. Adding a member to either enum means
        ' extending this table; otherwise the exception is hit.
        Select Case sortingType
            Case SortingTypeSetting.SortingType.Numerical
                AppState.Comparer.SortMode = GenericComparer.SortStrategy.Natural
            Case SortingTypeSetting.SortingType.Alphabetical
                AppState.Comparer.SortMode = GenericComparer.SortStrategy.Numeric
            Case SortingTypeSetting.SortingType.FileOrder
                AppState.Comparer.SortMode = GenericComparer.SortStrategy.Alphabetic
            Case Else
                Throw New NotImplementedException("Unknown Sorting Type")
        End Select

        AppState.Comparer.IgnorePrefix = ignorePrefixes

        ' Link grouping sets the link comparer mode on ModelDefaultsOne, while source grouping
        ' below sets the node comparer mode on ModelDefaultsThree.
        Select Case linkGrouping
            Case LinkGroupingSetting.LinkGrouping.Normal
                GlobalSettings.ModelDefaultsOne.SortMode = LinkSortComparer.LinkSortMode.[Default]
            Case LinkGroupingSetting.LinkGrouping.BySharedStopline
                GlobalSettings.ModelDefaultsOne.SortMode = LinkSortComparer.LinkSortMode.ByMajorLinkOwnFirst
            Case LinkGroupingSetting.LinkGrouping.BySignalsNode
                GlobalSettings.ModelDefaultsOne.SortMode = LinkSortComparer.LinkSortMode.ByControllerStream
            Case LinkGroupingSetting.LinkGrouping.ByTrafficNode
                GlobalSettings.ModelDefaultsOne.SortMode = LinkSortComparer.LinkSortMode.ByTrafficNode
            Case Else
                Throw New NotImplementedException("Unknown Links Sorting Type")
        End Select


        Select Case sourceGrouping
            Case SourceGroupingSetting.SourceGrouping.ByParentLink
                GlobalSettings.ModelDefaultsThree.SortMode = NodeIndexComparer.NodeSortMode.ByParentLink
            Case SourceGroupingSetting.SourceGrouping.Normal
                GlobalSettings.ModelDefaultsThree.SortMode = NodeIndexComparer.NodeSortMode.[Default]
            Case Else
                Throw New NotImplementedException("Unknown Sources Sorting Type")
        End Select

        ' Right-hand driving is recorded as Yes and left-hand driving as No. Any other value
        ' throws a plain Exception rather than NotImplementedException.
        Select Case dataFile.TransytData.FileDescription.DrivingSide.Value
            Case DrivingSideSetting.DrivingSide.Right
                GlobalSettings.DrivingSideChoice = YesNoChoice.Yes
            Case DrivingSideSetting.DrivingSide.Left
                GlobalSettings.DrivingSideChoice = YesNoChoice.No
            Case Else
                Throw New Exception("Unsupported Driving Side")
        End Select

        ' The grouping setting node is assigned itself, not its Value.
        GlobalSettings.ModelRecord = utdfSort.DataSetGrouping
    End Sub


#End Region

#Region "Public Shared Methods"

    ''' <summary>
    ''' Mirrors the mode's UseClearanceAndAmberTimes flag into SignalDefaultSettings; nothing else
    ''' is changed here.
    ''' </summary>
    Public Shared Sub ApplyClearanceAndAmberTimes(ByVal dataFile As DataFileTransyt)
        SignalDefaultSettings._debugEnabled = dataFile.TransytData.Mode.UseClearanceAndAmberTimes.Value
    End Sub

#End Region
End Class
End Namespace
