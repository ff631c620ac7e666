' Base for editors that bind one data item of a data file to display text and a user edit.
' Subclasses supply the item, its display strings, ParseAndSet and SetDefaultValue. Their
' ApplyValue methods call OnUserChange before storing a new value and NotifyValueChanged after it,
' so logging and the before-change rule see the old value, while the after-change rule and the
' data-change and node-change events see the new one. The info icon is chosen in stages:
' GetCurrentInfoIconBase picks a category, GetCurrentInfoIcon refines it to a state, and the
' tooltip and clickable properties read that state.
Namespace ItemEditors
''' <summary> Binds to a particular DataItem, displaying information about the value and default value of the DataItem. </summary>
Public MustInherit Class DataItemEditor

    ''' <summary>
    ''' The data file whose set managers, time segment manager, event log manager and change events
    ''' the members here use.
    ''' </summary>
    Protected _dataFile As Framework.DataFileNS.DataFile = Nothing
    Public ReadOnly Property State() As DataEditorFields.FieldDisplayState
        Get
            ' Nothing is cached, so every read calls BuildFieldFromItem again.
            ' DisplayValueWithUnits, DisplayTooltip, ResetToDefault and the clickable check each
            ' build a fresh field state from the current file and item.
            Return DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(Me._dataFile, Me.DataItem)
        End Get
    End Property
    Public ReadOnly Property [DataFile]() As Framework.DataFileNS.DataFile
        Get
            Return Me._dataFile
        End Get
    End Property
    Public Overridable ReadOnly Property DisplayFormat As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property DisplayValueWithUnits() As String
        Get
            ' State.Value is appended as a unit suffix after one space, so "45" with "s" gives "45
            ' s". When State.Value is empty the bare display value is returned.
            Dim str As String = Me.State.Value

            If str.Length = 0 Then
                Return Me.DisplayValue
            Else
                Return String.Format("{0} {1}", Me.DisplayValue, str)
            End If
        End Get
    End Property
    Public Enum InfoIconBase
        AnalysisSet
        DemandSet
        TimeSegment
        None
    End Enum
    ' Ordered by importance.

    Public ReadOnly Property GetCurrentInfoIconBase() As InfoIconBase
        Get
            ' Categories are tried in the order AnalysisSet, DemandSet, TimeSegment. An item
            ' flagged for both set icons shows only the analysis-set icon when the file holds two
            ' or more analysis sets. With only one set of a kind, that category is skipped and the
            ' next one is tried. The plain And evaluates both operands, so the set count is read
            ' even when the schema flag is off.
            If Me.DataItem.Schema.ShowAnalysisSetIcon And Me.[DataFile].Data.AnalysisSets.AnalysisSet.Count > 1 Then

                Return InfoIconBase.AnalysisSet

            ElseIf Me.DataItem.Schema.ShowDemandSetIcon And Me.[DataFile].Data.DemandSets.DemandSet.Count > 1 Then

                Return InfoIconBase.DemandSet

            ElseIf Me.DataItem.Schema.InTimesegment And (Not (Me.DataItem.Parent Is Nothing) AndAlso Not Me.DataItem.Parent.Schema.InTimesegment) Then

                Return InfoIconBase.TimeSegment

            Else

                Return InfoIconBase.None

            End If
        End Get
    End Property
    Public Enum InfoIconState
        ' For Analysis Set related icons.
        ' --------------------------------
        ' Analysis Set no lock.
        AnalysisInherited
        ' Always identical.
        AnalysisUniform
        ' Independent.
        AnalysisIndependent
        AnalysisLockedIndependent

        ' For Demand Set related icons.
        ' --------------------------------
        ' Demand Set no lock.
        DemandInherited
        ' Always identical.
        DemandUniform
        ' Independent.
        DemandIndependent
        DemandLockedIndependent

        ' For time segment icon.
        ' -----------------------
        TimeSegmentAvailable
        NoIcon
    End Enum
    Public ReadOnly Property GetCurrentInfoIcon() As InfoIconState
        Get
            Select Case Me.GetCurrentInfoIconBase

                ' The schema lock is checked first, so a locked item reports
                ' AnalysisLockedIndependent whatever its set membership. Otherwise an override in
                ' the current set means Independent, an override only in other sets means
                ' Inherited, and no override at all means Uniform.
                Case InfoIconBase.AnalysisSet
                    ' Analysis Set stuff.
                    ' ----------------------

                    If Me.DataItem.Schema.InAnalysisSetLockedOn Then
                        Return InfoIconState.AnalysisLockedIndependent
                    ElseIf Me._dataFile.AnalysisSetManager.IsItemInCurrentAnalysisSet(Me.DataItem) Then
                        Return InfoIconState.AnalysisIndependent
                    ElseIf Me._dataFile.AnalysisSetManager.IsItemInAnySet(Me.DataItem) Then
                        Return InfoIconState.AnalysisInherited
                    Else
                        Return InfoIconState.AnalysisUniform
                    End If

                ' Same order as the analysis-set branch, using the demand set manager.
                Case InfoIconBase.DemandSet
                    ' Demand Set stuff.
                    ' -----------------

                    If Me.DataItem.Schema.InDemandSetLockedOn Then
                        Return InfoIconState.DemandLockedIndependent
                    ElseIf Me._dataFile.DemandSetManager.IsItemInCurrentDemandSet(Me.DataItem) Then
                        Return InfoIconState.DemandIndependent
                    ElseIf Me._dataFile.DemandSetManager.IsItemInAnySet(Me.DataItem) Then
                        Return InfoIconState.DemandInherited
                    Else
                        Return InfoIconState.DemandUniform
                    End If

                Case InfoIconBase.TimeSegment
                    ' The value of this DataItem is independent per Time Segment.
                    ' --------------------------------------------------------

                    Return InfoIconState.TimeSegmentAvailable

                Case InfoIconBase.None
                    ' Nothing.
                    ' --------

                    Return InfoIconState.NoIcon

                ' Reached only if GetCurrentInfoIconBase returns a value outside the four enum
                ' members.
                Case Else
                    Throw New Exception("Unknown Type")

            End Select
        End Get
    End Property
    Public ReadOnly Property GetCurrentInfoIconTooltip() As String
        Get
            ' Both set headings are built before the state is known. The current analysis and
            ' demand sets are therefore looked up on every call, even for the time segment and
            ' no-icon states.
            Dim str_AnalysisSetName As String = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.DataFile, Me.DataFile.AnalysisSetManager.CurrentDataSet).Heading
            Dim str_DemandSetName As String = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.DataFile, Me.DataFile.DemandSetManager.CurrentDataSet).Heading

            Select Case Me.GetCurrentInfoIcon

                Case InfoIconState.AnalysisInherited
                    Return String.Format(Localisation.Translator.Translate("{0}The currently active Analysis Set (""{1}"") uses the global value for this data item;  some other Analysis Sets use different values."), vbCrLf, str_AnalysisSetName)

                Case InfoIconState.AnalysisUniform
                    Return String.Format(Localisation.Translator.Translate("{0}All Analysis Sets use the same value for this data item."), vbCrLf)

                Case InfoIconState.AnalysisIndependent, InfoIconState.AnalysisLockedIndependent
                    Return String.Format(Localisation.Translator.Translate("{0}The value of this data item for the currently active Analysis Set (""{1}"") is independent of the value for any other Analysis Set."), vbCrLf, str_AnalysisSetName)

                Case InfoIconState.DemandInherited
                    Return String.Format(Localisation.Translator.Translate("{0}The currently active Demand Set (""{1}"") uses the global value for this data item;  some other Demand Sets use different values."), vbCrLf, str_DemandSetName)

                Case InfoIconState.DemandUniform
                    Return String.Format(Localisation.Translator.Translate("{0}All Demand Sets use the same value for this data item."), vbCrLf)

                Case InfoIconState.DemandIndependent, InfoIconState.DemandLockedIndependent
                    Return String.Format(Localisation.Translator.Translate("{0}The value of this data item for the currently active Demand Set (""{1}"") is independent of the value for any other Demand Set."), vbCrLf, str_DemandSetName)

                Case InfoIconState.TimeSegmentAvailable
                    Dim str_TimeSegmentName As String = Me.DataFile.TimeSegmentManager.FormatTimeSegment(Me.DataFile.TimeSegmentManager.CurrentTimeSegment, False)

                    ' Placeholder {0} receives a blank line, {1} a single line break and {2} the
                    ' current time segment name.
                    Return String.Format(Localisation.Translator.Translate("This data item is available for each Time Segment.{0}Currently selected Time Segment: {1}{2}"), vbCrLf & vbCrLf, vbCrLf, str_TimeSegmentName)

                Case InfoIconState.NoIcon
                    ' NoIcon gives an empty tooltip.
                    Return ""

                Case Else
                    Throw New Exception("Unknown Icon State")

            End Select
        End Get
    End Property
    Public Sub AddToAnalysisSet()
        ' Passes this editor to the set manager together with the item; AddToDemandSet does the
        ' same for demand sets.
        Me.DataFile.AnalysisSetManager.ToggleAnalysisSetOverride(Me.DataItem, Me)
    End Sub
    Public Sub AddToDemandSet()
        Me.DataFile.DemandSetManager.ToggleDemandSetOverride(Me.DataItem, Me)
    End Sub
    Public ReadOnly Property GetCurrentInfoIconClickable() As Boolean
        Get
            ' A field whose state is not editable is never clickable, whatever its icon.
            If Me.State.IsEditable = False Then Return False ' readonly or hidden

            Select Case Me.GetCurrentInfoIcon

                Case InfoIconState.AnalysisInherited, InfoIconState.AnalysisUniform, InfoIconState.AnalysisIndependent
                    Return True

                Case InfoIconState.DemandInherited, InfoIconState.DemandUniform, InfoIconState.DemandIndependent
                    Return True

                ' Locked states are not clickable; the Else case covers TimeSegmentAvailable and
                ' NoIcon.
                Case InfoIconState.AnalysisLockedIndependent, InfoIconState.DemandLockedIndependent
                    Return False

                Case Else
                    Return False

            End Select
        End Get
    End Property
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        ' Throws a plain Exception on Nothing, so no editor is created without a data file.
        If dataFileIn Is Nothing Then Throw New Exception("Missing Data File")
        Me._dataFile = dataFileIn
    End Sub
    ''' <summary>
    ''' The shown subclasses return False when input is rejected, and True when the value was stored
    ''' or was already equal. None of them reads bNeverAllowSetToDefault.
    ''' </summary>
    Public MustOverride Function ParseAndSet(ByVal strIn As String, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, Optional ByVal logModeIn As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal bNeverAllowSetToDefault As Boolean = False) As Boolean
    Public MustOverride ReadOnly Property DataItem() As Core.IDataItem
    Public MustOverride ReadOnly Property DisplayValue() As String
    Public MustOverride ReadOnly Property DisplayDefaultValue() As String
    Public MustOverride ReadOnly Property DisplayRange() As String

    ''' <summary>
    ''' A hook for the text written to the logs only. The base class returns the value unchanged,
    ''' and the stored value is never affected.
    ''' </summary>
    Protected Overridable Function FormatForDisplay(ByVal strValue As String) As String
        Return strValue
    End Function
    ''' <summary>
    ''' Runs before the new value is stored. The plain-text log line is written on every call
    ''' whatever the mode; only the event log entry depends on logModeIn. The before-change rule is
    ''' called last, with the old and new text.
    ''' </summary>
    Protected Overridable Sub OnUserChange(ByVal strOld As String, ByRef strNew As String, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal logModeIn As ChangeLogMode)

        Dim str_OldToLog As String = Me.FormatForDisplay(strOld)
        Dim str_NewToLog As String = Me.FormatForDisplay(strNew)

        ' --------------------------------------
        ' Log in text log (always log - for now).
        ' --------------------------------------

        App.Common.AppHost.ElvitroApplication.Log.LogDataNodeXPath(String.Format("User Change Item: {0} From: {1} To: {2}", Me.DataItem.Schema.Name, str_OldToLog, str_NewToLog), App.Common.AppHost.ElvitroApplication.Schema, Me.DataItem.Parent, True)

        ' --------------------
        ' Log in the EventLog.
        ' --------------------

        Dim eventData_Narrative As String = String.Format(Localisation.Translator.Translate("Change '{0}' from: {1} to: {2}"), Me.DataItem.Schema.DisplayName, str_OldToLog, str_NewToLog)
        Dim eventData_Generic As String = String.Format(Localisation.Translator.Translate("'{0}': ""{1}"" --> ""{2}"""), Me.DataItem.Schema.DisplayName, str_OldToLog, str_NewToLog)

        ' Automatic is resolved from the flags. Neither flag set gives LogOnly, bNoAsk gives
        ' LogAndDisplay, and bIgnoreErrors alone gives Silent. For example, the subclasses'
        ' SetDefaultValue passes both flags as True, which resolves to LogAndDisplay.
        If logModeIn = ChangeLogMode.Automatic Then

            ' Figure out the LogMode automatically.
            ' ------------------------------------

            If bIgnoreErrors = False And bNoAsk = False Then
                logModeIn = ChangeLogMode.LogOnly
            ElseIf bNoAsk Then
                logModeIn = ChangeLogMode.LogAndDisplay
            Else
                logModeIn = ChangeLogMode.Silent
            End If
        End If

        ' With no event log manager the event log is skipped entirely. LogOnly records both the
        ' narrative and the generic text, LogAndDisplay records only the generic text with event
        ' type None, and Silent records nothing.
        If Not Me._dataFile.EventLogManager Is Nothing Then
            Select Case logModeIn
                Case ChangeLogMode.LogOnly

                    AuditTrail.EventLogHelper.LogEventWithoutLineBreaks(Me._dataFile, eventData_Narrative, eventData_Generic, Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(Me._dataFile, Me.DataItem.Parent, True, False))

                Case ChangeLogMode.LogAndDisplay

                    AuditTrail.EventLogHelper.LogEventOnly(Me._dataFile, eventData_Generic, Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(Me._dataFile, Me.DataItem.Parent, True, False), Framework.DataFileNS.EventLogging.EnumEventType.None)

                Case ChangeLogMode.Silent
                Case Else
            End Select
        End If
        ' ---------------------
        ' Trigger communication
        ' ---------------------

        DataFileRules.RuleRegistry.OnValueChange.OnBeforeChange(Me._dataFile, Me.DataItem, strOld, strNew, False)

    End Sub
    ''' <summary>
    ''' Call this after the new value is stored. The after-change rule runs first. OnDataChanged
    ''' fires only when bNoAsk is False, while OnNodeChanged always fires. The shown subclasses
    ''' never pass bUpdateSisterItem, so it stays False.
    ''' </summary>
    Protected Sub NotifyValueChanged(ByVal strOld As String, ByVal strNew As String, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, Optional ByVal bUpdateSisterItem As Boolean = False)

        ' Trigger on value change - for recalculations and updates to sister items.
        ' -------------------------------------------------------------------------

        DataFileRules.RuleRegistry.OnValueChange.OnAfterChange(Me._dataFile, Me.DataItem, strOld, strNew, bUpdateSisterItem)

        ' Notify parent of tree selection we have been updated.
        ' -------------------------------------------------------

        If bNoAsk = False Then
            Me.DataFile.OnDataChanged(Me.DataItem, Me)
        End If

        Me.DataFile.OnNodeChanged(Me.DataItem, Me)

    End Sub
    ''' <summary>
    ''' Chooses how OnUserChange writes the event log entry; there, Automatic is replaced by one of
    ''' the other three modes.
    ''' </summary>
    Public Enum ChangeLogMode
        ' Modes for logging events.
        LogOnly ' Prompt user for value and log the event also.
        LogAndDisplay ' Don't ask for value in the event log, but otherwise log the event.
        Silent ' Don't log an event (nothing) - used for bulk changes when each item is logged separately.
        Automatic ' Figure out the LogMode automatically.
    End Enum
    Public Enum EditOption
        Option0
        Option1
        Option2
        Option3
    End Enum
    ''' <summary>
    ''' With the default bForceValue of True, read-only fields are reset too; passing False skips
    ''' fields whose state is not editable. Result fields are never reset either way.
    ''' </summary>
    Public Sub ResetToDefault(Optional ByVal bForceValue As Boolean = True)
        If bForceValue = False Then
            If Me.State.IsEditable = False Then Return
        End If
        If Me.State.IsResult = True Then Return
        Me.SetDefaultValue()
    End Sub
    Public ReadOnly Property DisplayTooltip() As String
        Get
            ' The field tooltip, then a line break, then the subclass's range text.
            Return Me.State.Tooltip & vbCrLf & Me.DisplayRange
        End Get
    End Property
    ''' <summary>
    ''' Each shown subclass applies its stored default with both bIgnoreErrors and bNoAsk set to
    ''' True.
    ''' </summary>
    Protected MustOverride Sub SetDefaultValue()
End Class
End Namespace
