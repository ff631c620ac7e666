' Edits the signal controller streams of a TRANSYT data file: one stream is active at a time, and
' six file-bound grids show its library stages, phases, delays, stage sequences, resultant stages
' and green periods. The constructor binds each grid to a schema element and the stream list to
' the data file, then asks for the first refresh. OnRefreshData resolves the active stream through
' the padlock-aware selection utility and calls either ShowControllerStream, which points every
' grid at that stream's collections and sets button states, or ShowNoControllerStreams. The button
' and link handlers read the shared _activeController field, so they act on whatever stream the
' last refresh chose. The generate and optimise actions return early in demo mode and write an
' audit log entry before they run.
Option Strict Off

Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT

Namespace TRANSYT_GUI.Forms.DataEntry
Partial Friend Class frmControllerStreamData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate


    ''' <summary>
    ''' The data file as a TRANSYT data file.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dataFileTransyt() As TRANSYT.DataFileNS.DataFileTransyt
        Get
            ' DirectCast throws InvalidCastException if the file is not a DataFileTransyt; every
            ' use of TransytData in this form depends on this cast.
            Return DirectCast(dataFile, TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property



    ''' <summary>
    ''' The element chosen by the last OnRefreshData. It is passed back into ResolveSelection so
    ''' that a refresh can keep the previous choice, and every handler reads its DataNode. It is
    ''' Nothing when no stream could be resolved.
    ''' </summary>
    Private _activeController As ActiveDataNavigation.ActiveElement
    ''' <summary>
    ''' Grids whose column widths RefreshGridOnce has already recalculated; a grid is added on the
    ''' first visit to its tab and never removed.
    ''' </summary>
    Private _initialisedGrids As New List(Of FrameworkGui.Controls.DataGridFileBound.DataGridFileBound)

    ''' <summary>
    ''' When the form is created.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)

        InitializeComponent()

        ' Runs after InitializeComponent because translation walks the controls and components
        ' that the designer code has just created.
        Localisation.Translator.TranslateFormAndComponents(Me, components)

        'Initialise stage library.
        With Me.dgvStageLibrary
            ' Each grid gets its own FilteredGridItems over the same data file. The
            ' ManualSelection filter is set here, but the node list itself comes later from
            ' ShowControllerStream through FilterItemsNodeList.
            .Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            .CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection

            ' The schema path starts with a "*" segment and ends at LibraryStage; the grid columns
            ' are that element's default fields, loaded through FieldLayout.LoadDefaultFields.
            Dim stageSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/StageLibrary/LibraryStage")
            Dim _DataFilterSchema As DataGridLayouts.FieldLayout = New DataGridLayouts.FieldLayout(dataFile, stageSchema)
            _DataFilterSchema.LoadDefaultFields()
            .SetDatagridFields(_DataFilterSchema)
            ' Depth 1 is used by five grids; the green period grid uses 2 because its element sits
            ' one level deeper, under Phase/GreenPeriods.
            .DisplayBreadcrumbDepth = 1
            ._otherColumnWidth = 80
        End With

        'Initialise phases
        With Me.dgvPhases
            ' Same binding pattern as the stage library grid, but for Phase nodes.
            .Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            .CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection

            Dim _DataFilterSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Phases/Phase")
            Dim _DataFilterSet As DataGridLayouts.FieldLayout = New DataGridLayouts.FieldLayout(dataFile, _DataFilterSchema)
            _DataFilterSet.LoadDefaultFields()
            .SetDatagridFields(_DataFilterSet)
            .DisplayBreadcrumbDepth = 1
            ' This width of 20 only lasts until the first ShowControllerStream, which sets the
            ' phase grid to 75 and turns on TableMode on every call.
            ._otherColumnWidth = 20
        End With

        'initialise delay grid
        With Me.dgvDelays
            ' Delay grid: columns come from the Delay element under ControllerStream/Delays.
            .Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            .CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection

            Dim _DataFilterSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Delays/Delay")
            Dim _DataFilterSet As DataGridLayouts.FieldLayout = New DataGridLayouts.FieldLayout(dataFile, _DataFilterSchema)
            _DataFilterSet.LoadDefaultFields()
            .SetDatagridFields(_DataFilterSet)
            .DisplayBreadcrumbDepth = 1
            ._otherColumnWidth = 80
        End With

        'initialise sequences grid
        With Me.dgvSequences
            ' Sequence grid: columns come from the StageSequence element under
            ' ControllerStream/StageSequences.
            .Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            .CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection

            Dim _DataFilterSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/StageSequences/StageSequence")
            Dim _DataFilterSet As DataGridLayouts.FieldLayout = New DataGridLayouts.FieldLayout(dataFile, _DataFilterSchema)
            _DataFilterSet.LoadDefaultFields()
            .SetDatagridFields(_DataFilterSet)
            .DisplayBreadcrumbDepth = 1
            ._otherColumnWidth = 80
        End With

        'initialise resultant stages grid
        With Me.dgvResultantStages
            ' Resultant stage grid: columns come from Stage under ControllerStream/Stages, which
            ' is a different element from the LibraryStage used by the stage library grid.
            .Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            .CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection

            Dim _DataFilterSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Stages/Stage")
            Dim _DataFilterSet As DataGridLayouts.FieldLayout = New DataGridLayouts.FieldLayout(dataFile, _DataFilterSchema)
            _DataFilterSet.LoadDefaultFields()
            .SetDatagridFields(_DataFilterSet)
            .DisplayBreadcrumbDepth = 1
            ._otherColumnWidth = 80
        End With

        'initialise green period grid
        With Me.dgvResultantGreenPeriods
            .Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            .CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection

            ' GreenPeriod is nested inside Phase, so the path passes through Phases/Phase;
            ' ShowControllerStream fills this grid from getGreenPeriodsObj, not from a single
            ' phase.
            Dim _DataFilterSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Phases/Phase/GreenPeriods/GreenPeriod")
            Dim _DataFilterSet As DataGridLayouts.FieldLayout = New DataGridLayouts.FieldLayout(dataFile, _DataFilterSchema)
            _DataFilterSet.LoadDefaultFields()
            .SetDatagridFields(_DataFilterSet)
            .DisplayBreadcrumbDepth = 2
            ._otherColumnWidth = 80
        End With

        'Initialise stream list
        Me.lstControllerStreams.SetDataFile(Me.dataFile)


        ' The same ControllerStream type goes into _ignoredItemType on all six grids before the
        ' first refresh below.
        Dim wantedNodeType As Type = GetType(TRANSYTDataModel.TRANSYTData.ControllerStream)
        Me.dgvStageLibrary._ignoredItemType = wantedNodeType
        Me.dgvPhases._ignoredItemType = wantedNodeType
        Me.dgvDelays._ignoredItemType = wantedNodeType
        Me.dgvSequences._ignoredItemType = wantedNodeType
        Me.dgvResultantStages._ignoredItemType = wantedNodeType
        Me.dgvResultantGreenPeriods._ignoredItemType = wantedNodeType

        ' The first refresh is requested only after every grid and the stream list are configured,
        ' so the initial stream view or no-stream view is built on fully set-up controls.
        Me.OnRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' Set up the form details
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetupControls()
        ' Adds nothing of its own; all control setup for this form happens in the constructor and
        ' in ShowControllerStream.
        MyBase.SetupControls()

    End Sub

    ''' <summary>
    ''' Rebuilds the whole view from the data file. It resolves the active element, maps it to its
    ''' ControllerStream, reloads the stream list with that stream selected, and then shows either
    ''' the stream or the empty state. The padlock handler calls it directly, and it is the form's
    ''' override of the base refresh.
    ''' </summary>
    Protected Overrides Sub OnRefreshData()

        'Update selected controller
        _activeController = App.Base.UtilityRegistry.UtilSelection.ResolveSelection(dataFile, _activeController, padlockControllerStream, New List(Of App.FileLoading.DataItemKind)(New App.FileLoading.DataItemKind() {App.FileLoading.DataItemKind.ControllerStream}))

        ' Stays Nothing when ResolveSelection returns Nothing, which leads to
        ' ShowNoControllerStreams below. Otherwise FindAncestorByType finds the ControllerStream
        ' for the resolved node.
        Dim controllerStream As ControllerStream = Nothing
        If Not _activeController Is Nothing Then controllerStream = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of ControllerStream)(_activeController.DataNode)

        ' Lists every stream in the network with the resolved one selected; GetNodeName supplies
        ' each label.
        Me.lstControllerStreams.LoadItems(Me.dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams, controllerStream, AddressOf GetNodeName)
        ' While the padlock is locked the list is disabled, so the user cannot pick another
        ' stream; the padlock is also passed to ResolveSelection above.
        Me.lstControllerStreams.Enabled = Not (Me.padlockControllerStream.Locked)
        ' Records the stream, or Nothing, under the "CONTROLLERSTREAM" key before the panels are
        ' rebuilt.
        Me.SetSelectedItem("CONTROLLERSTREAM", controllerStream)

        If Not controllerStream Is Nothing Then
            Me.ShowControllerStream(controllerStream)
        Else
            ShowNoControllerStreams()
        End If


    End Sub

    ''' <summary>
    ''' Empty state: hides the tab control, shows the message label, and disables eight buttons and
    ''' all six grids. ShowControllerStream enables the same eight buttons and six grids again, so
    ''' any control added to one list must also be added to the other.
    ''' </summary>
    Protected Sub ShowNoControllerStreams()

        Me.lblNoControllerStreams.Visible = True

        Me.tabControlMain.Visible = False

        Me.btnGenerateOSC.Enabled = False
        Me.btnRunOSC.Enabled = False

        Me.btnAutoGenerateStages.Enabled = False
        Me.btnAutoGenerateSequences.Enabled = False
        Me.btnAddPhases.Enabled = False
        Me.btnAddStage.Enabled = False
        Me.btnDelDelay.Enabled = False
        Me.btnRemoveAllDelays.Enabled = False

        Me.dgvStageLibrary.Enabled = False
        Me.dgvPhases.Enabled = False
        Me.dgvDelays.Enabled = False
        Me.dgvSequences.Enabled = False
        Me.dgvResultantStages.Enabled = False
        Me.dgvResultantGreenPeriods.Enabled = False

    End Sub

    ''' <summary>
    ''' Returns true to show this form as the help form.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property CanSyncDataOutline() As Boolean
        Get
            ' Always True for this form, whatever stream is shown.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property PadLocked() As Boolean
        Get
            ' Reflects the padlock control directly, so the lock state reported outside the form
            ' matches the one used in OnRefreshData.
            Return Me.padlockControllerStream.Locked
        End Get
    End Property


    ''' <summary>
    ''' Selects the resultant stages tab.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowResultantStages()
        ' The outer tab is selected first so that the resultant tab page is showing when its inner
        ' tab is chosen.
        Me.tabControlMain.SelectedTab = Me.tabResultant
        Me.tabControlResultant.SelectedTab = Me.tabResultantStages
    End Sub

    ''' <summary>
    ''' Selects the resultant greenperiod tab.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowResultantGreenPeriods()
        Me.tabControlMain.SelectedTab = Me.tabResultant
        Me.tabControlResultant.SelectedTab = Me.tabResultantGreenperiods
    End Sub

    ''' <summary>
    ''' The widget argument is ignored; the label is the report section's Subheading. It serves as
    ''' the naming callback for lstControllerStreams.LoadItems.
    ''' </summary>
    Private Function GetNodeName(ByVal widget As Core.IModelObject, ByVal section As DataEditorFields.ReportSection) As String
        Return section.Subheading
    End Function

    ''' <summary>
    ''' Shows one stream. It sets visibility from presentation rules and the advanced-mode flag,
    ''' sets the title from UniqueID, points each grid at the stream's own collections, sets the
    ''' edit buttons from the data set lock, and finally reloads every grid.
    ''' </summary>
    Protected Sub ShowControllerStream(ByVal controllerStream As ControllerStream)


        ' The properties link is shown only when the presentation rules mark the stream's
        ' Properties section as visible in the report.
        Me.lnkControllerProperties.Visible = (DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, controllerStream.Properties)).VisibleInReport

        ' The offset and cycle time groups depend on the file's AdvancedMode value and are checked
        ' again on every refresh.
        Me.grpOffsets.Visible = Me.dataFileTransyt.TransytData.Mode.AdvancedMode.Value
        Me.grpCycletime.Visible = Me.dataFileTransyt.TransytData.Mode.AdvancedMode.Value


        Me.dgvStageLibrary.Enabled = True
        Me.dgvPhases.Enabled = True
        Me.dgvDelays.Enabled = True
        Me.dgvSequences.Enabled = True
        Me.dgvResultantStages.Enabled = True
        Me.dgvResultantGreenPeriods.Enabled = True

        Me.lblNoControllerStreams.Visible = False
        Me.tabControlMain.Visible = True
        ' The title shows the stream's UniqueID; the locked wording is used only while the padlock
        ' is locked.
        If Me.padlockControllerStream.Locked Then
            Me.Text = String.Format(Localisation.Translator.Translate("Controller Streams - Locked to Controller Stream {0}"), controllerStream.UniqueID.Value)
        Else
            Me.Text = String.Format(Localisation.Translator.Translate("Controller Streams - Controller Stream {0}"), controllerStream.UniqueID.Value)
        End If

        ' The tab control's default indexed property is set for the offsets tab page, using the
        ' VisibleInReport value of the stream's Offsets section.
        Me.tabControlResultant(Me.tabResultantOffsets) = (DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, controllerStream.Offsets)).VisibleInReport


        'update sequence optimisation items.
        Me.btnGenerateOSC.Enabled = True
        Me.btnRunOSC.Enabled = True

        ' Each grid gets the node list of the current stream. Switching streams only replaces
        ' these lists; the bindings made in the constructor stay in place.
        Me.dgvStageLibrary.CurrentItemSet.FilterItemsNodeList = controllerStream.StageLibrary.LibraryStages
        Me.dgvPhases.TableMode = True
        Me.dgvPhases._otherColumnWidth = 75
        Me.dgvPhases.CurrentItemSet.FilterItemsNodeList = controllerStream.Phases.Phases
        Me.dgvDelays.CurrentItemSet.FilterItemsNodeList = controllerStream.Delays.Delays
        Me.dgvSequences.CurrentItemSet.FilterItemsNodeList = controllerStream.StageSequences.StageSequences


        Me.dgvResultantStages.CurrentItemSet.FilterItemsNodeList = controllerStream.Stages.Stages
        ' Green periods come from getGreenPeriodsObj on the stream rather than from a single
        ' phase's collection.
        Me.dgvResultantGreenPeriods.CurrentItemSet.FilterItemsNodeList = controllerStream.getGreenPeriodsObj

        'Set the updatable status
        Dim canUpdate As Boolean = Not dataFile.AnalysisSetManager.CurrentDataSet.Locked.Value

        ' canUpdate is the inverse of the current data set's Locked value. For example, with
        ' Locked = True all eight edit, generate and optimise buttons are disabled, including the
        ' two optimiser buttons enabled a few lines above.
        Me.btnAutoGenerateStages.Enabled = canUpdate
        Me.btnAutoGenerateSequences.Enabled = canUpdate
        Me.btnAddPhases.Enabled = canUpdate
        Me.btnAddStage.Enabled = canUpdate
        Me.btnDelDelay.Enabled = canUpdate
        Me.btnRemoveAllDelays.Enabled = canUpdate
        Me.btnGenerateOSC.Enabled = canUpdate
        Me.btnRunOSC.Enabled = canUpdate

        'Updates the datagrids
        Me.dgvStageLibrary.SelectItems(False)
        ' The grids reload only after all their FilterItemsNodeList values have been set above, so
        ' each grid shows the new stream's rows.
        Me.dgvPhases.SelectItems(False) 'Update the datagrid.
        Me.dgvDelays.SelectItems(False)
        Me.dgvSequences.SelectItems(False)
        Me.dgvResultantStages.SelectItems(False)
        Me.dgvResultantGreenPeriods.SelectItems(False)


    End Sub

    ''' <summary>
    ''' Locking or unlocking runs the full refresh, which resolves the stream again and enables or
    ''' disables the stream list.
    ''' </summary>
    Private Sub padlockControllerStream_StateChanged() Handles padlockControllerStream.StateChanged
        Me.OnRefreshData()
    End Sub

    ''' <summary>
    ''' If no new ID is returned, nothing is changed. With Nothing a new stream is created;
    ''' otherwise CopyNode is applied to the given stream. Either way the result gets the new ID and
    ''' is saved.
    ''' </summary>
    Private Sub UpdateControllerStreamID(ByVal controllerStream As ControllerStream)

        ' The ID prompt checks the new ID against this container and the ControllerStream schema;
        ' a Nothing result means no ID was entered, and nothing is created.
        Dim controllerStreams As TransytResults.ControllerStreamContainer = Me.dataFileTransyt.TransytData.Network.ControllerStreams

        Dim controllerStreamSchema As SchemaModel.SchemaElement = controllerStreams.ControllerStreams.Schema
        Dim controllerStreamId As String = Global.Utilities.DataModelUtilities.UtilDataModelId.PromptForNewId(controllerStreams, controllerStreamSchema)

        If Not (controllerStreamId Is Nothing) Then

            Dim newUniquesignalController As ControllerStream = Nothing
            If (controllerStream Is Nothing) Then
                ' CreateChildNode makes a new stream under the container. CopyNode duplicates the
                ' given stream, and the new ID written on the next line replaces the copied ID, so
                ' the copy does not share the source's ID.
                newUniquesignalController = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of ControllerStream)(controllerStreams)
            Else
                newUniquesignalController = Global.Utilities.DataModelUtilities.UtilDataModelModification.CopyNode(Of ControllerStream)(controllerStream)
            End If

            newUniquesignalController.UniqueID.Value = controllerStreamId

            ' The new or copied stream is attached to the data file only after its ID is set,
            ' using the four Boolean options shown.
            Global.Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of ControllerStream)(Me.dataFile, newUniquesignalController, False, False, True, True)

        End If
    End Sub

    Private Sub lnkSelectedControllerStreamProperties_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' Passing Nothing makes UpdateControllerStreamID create a fresh stream instead of copying
        ' one.
        Me.UpdateControllerStreamID(Nothing)
    End Sub

    Private Sub lnkSelectedControllerStreamProperties_LinkClicked1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If Not Me._activeController Is Nothing Then
            ' The cast assumes the active element's node is a ControllerStream; it throws
            ' InvalidCastException for any other node type.
            Dim controllerStream = DirectCast(_activeController.DataNode, ControllerStream)
            Me.UpdateControllerStreamID(controllerStream)
        End If
    End Sub

    Private Sub lnkDeleteControllerStream_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If Not Me._activeController Is Nothing Then
            ' Removes the active node from the data file; this handler asks for no confirmation.
            Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, _activeController.DataNode, False)
        End If
    End Sub

    Private Sub btnAutoGenerateStages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoGenerateStages.Click
        ' In demo mode only the demo message is shown, and the handler returns before any prompt,
        ' log entry or change to the data.
        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Exit Sub
        End If

        If Not Me._activeController Is Nothing Then
            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
            ' Cancel exits before the audit log entry, so a declined generation leaves no log
            ' record.
            If (MsgBox(Localisation.Translator.Translate("This will remove all Library Stages and Delays and generate a new set of Library Stages."), MsgBoxStyle.Information + MsgBoxStyle.OkCancel, Localisation.Translator.Translate("Auto Generate Library Stages"))) = MsgBoxResult.Cancel Then
                Exit Sub
            End If
            ' The log entry is written before generation, so it is recorded even if
            ' UpdateControllerStages throws.
            AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Auto Generate Library Stages"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            Try
                ' Any exception is reported with its message in a dialog and is not rethrown, so
                ' the refresh below runs whether or not generation succeeded.
                App.SignalStages.SignalStageBuilder.UpdateControllerStages(dataFileTransyt, controllerStream)
            Catch ex As Exception
                MsgBox(String.Format(Localisation.Translator.Translate("Error running Library Stage Generation:{0}{0}{1}"), vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Localisation.Translator.Translate("Auto Generate Library Stages"))
            End Try
            ' Refreshes with True and Nothing so that the regenerated stages appear in the grids.
            Me.dataFile.RaiseRefresh(True, Nothing)
        End If

    End Sub

    Private Sub btnAutoGenerateSequences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoGenerateSequences.Click
        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Exit Sub
        End If


        If Not Me._activeController Is Nothing Then
            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

            ' Same order as stage generation: confirm, then log, then generate inside Try, then
            ' refresh.
            If (MsgBox(Localisation.Translator.Translate("This will remove all Stage Sequences and generate the 10 shortest Stage Sequences."), MsgBoxStyle.Information + MsgBoxStyle.OkCancel, Localisation.Translator.Translate("Auto Generate Stage Sequences"))) = MsgBoxResult.Cancel Then
                Exit Sub
            End If

            AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Auto Generate Stage Sequences"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            Try
                App.SignalStages.StageSequenceWriter.WriteStageSequences(Me.dataFile, controllerStream)
            Catch ex As Exception
                MsgBox(String.Format(Localisation.Translator.Translate("Error running Stage Sequence Generation:{0}{0}{1}"), vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Localisation.Translator.Translate("Auto Generate Stage Sequences"))
            End Try

            'default to minimum cycle sequence
            controllerStream.UseMinimumCycleSequence.Value = True
            ' UseMinimumCycleSequence is set to True even when WriteStageSequences threw; the
            ' refresh then shows both the new sequences and the flag.
            Me.dataFile.RaiseRefresh(True, Nothing) 'update

        End If

    End Sub

    Private Sub btnViewIGMatrix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewIGMatrix.Click
        ' Opens the intergreen matrix form for this data file; btnShowInterstageMatrix opens the
        ' same form type.
        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(dataFile, GetType(TRANSYT_GUI.Forms.frmIntergreenMatrix), True, True, True)
    End Sub

    Private Sub btnViewSignalTimings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewSignalTimings.Click

        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(Me.dataFile, GetType(TRANSYT_GUI.Forms.frmPhaseTimingsDiagram), True, True, True)

    End Sub

    Private Sub btnViewStageSequence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewStageSequence.Click
        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(Me.dataFile, GetType(TRANSYT_GUI.Forms.StageSequenceDiagram.frmStageSequenceDiagram), True, True, True)

    End Sub

    Private Sub tabControlMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabControlMain.SelectedIndexChanged

        ' Every tab change first requests a non-forced refresh, and then makes sure the grid on
        ' the newly selected tab has its column widths set.
        Me.OnRefresh(False, Me)

        'updates the grid if not already updated.
        If Me.tabControlMain.SelectedTab Is Me.tabPhases Then Me.RefreshGridOnce(Me.dgvPhases)
        ' Only five grids are handled here. The resultant tab triggers dgvResultantStages, and
        ' dgvResultantGreenPeriods is never passed to RefreshGridOnce.
        If Me.tabControlMain.SelectedTab Is Me.tabStageLibrary Then Me.RefreshGridOnce(Me.dgvStageLibrary)
        If Me.tabControlMain.SelectedTab Is Me.tabPhaseDelays Then Me.RefreshGridOnce(Me.dgvDelays)
        If Me.tabControlMain.SelectedTab Is Me.tabResultant Then Me.RefreshGridOnce(Me.dgvResultantStages)
        If Me.tabControlMain.SelectedTab Is Me.tabStageSequences Then Me.RefreshGridOnce(Me.dgvSequences)

    End Sub

    ''' <summary>
    ''' Recalculates a grid's column widths only on its first call. For example, opening the phases
    ''' tab twice calls RefreshColumnWidths once, because the second call finds dgvPhases already in
    ''' _initialisedGrids.
    ''' </summary>
    Private Sub RefreshGridOnce(ByVal grid As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound)


        If Not Me._initialisedGrids.Contains(grid) Then
            Me._initialisedGrids.Add(grid)
            grid.RefreshColumnWidths()
        End If
    End Sub

    ''' <summary>
    ''' Runs the phase optimiser to generate an optimal sequence for the current controller stream.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnGenerateOSC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerateOSC.Click
        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Exit Sub
        End If
        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

            Dim controllerStreamIDs As New List(Of String)
            ' The optimiser takes a list of stream IDs; here it holds only the active stream's
            ' UniqueID.
            controllerStreamIDs.Add(controllerStream.UniqueID.Value)

            AuditTrail.EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Run Phase Optimiser to generate optimal sequence on Controller Stream {0}"), controllerStream.UniqueID.Value), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            ' The status message is shown before RunOptimiser and cleared after it returns. The
            ' False argument is the only difference from btnRunOSC_Click, which passes True.
            App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Running Phase Optimiser"), True)

            PerformanceCalculation.PhaseOptimiser.RunOptimiser(Me.dataFileTransyt, controllerStreamIDs, False)

            App.Common.AppState.StatusManager.ResetStatus()
        End If
    End Sub

    ''' <summary>
    ''' Runs the phase optimiser with the current sequence of the current controller stream.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnRunOSC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRunOSC.Click
        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Exit Sub
        End If

        If Not Me._activeController Is Nothing Then
            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

            Dim controllerStreamIDs As New List(Of String)
            controllerStreamIDs.Add(controllerStream.UniqueID.Value)

            AuditTrail.EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Run Phase Optimiser on Current Sequence on Controller Stream {0}"), controllerStream.UniqueID.Value), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Running Phase Optimiser"), True)

            ' True is passed here; btnGenerateOSC_Click runs the same optimiser with False.
            PerformanceCalculation.PhaseOptimiser.RunOptimiser(Me.dataFileTransyt, controllerStreamIDs, True)

            App.Common.AppState.StatusManager.ResetStatus()
        End If

    End Sub

    Private Sub btnRemoveAllDelays_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAllDelays.Click
        If Not Me._activeController Is Nothing Then
            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
            ' Deletes every delay of the active stream through its Delays container and the Delay
            ' schema, with no confirmation prompt in this handler.
            Global.Utilities.DataModelUtilities.UtilDataModelModification.DeleteAllOfType(Me.dataFile, "Delays", controllerStream.Delays, controllerStream.Delays.Delays.Schema, False, True)
        End If
    End Sub

    Private Sub btnShowInterstageMatrix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowInterstageMatrix.Click
        ' Opens the same intergreen matrix form as btnViewIGMatrix, then calls ShowInterstageMatrix on it.
        ' The cast assumes LoadForm returns that form type.
        DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(dataFile, GetType(TRANSYT_GUI.Forms.frmIntergreenMatrix), True, True, True), TRANSYT_GUI.Forms.frmIntergreenMatrix).ShowInterstageMatrix()
    End Sub

    ''' <summary>
    ''' Sets the controller stream properties to be the selected items.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lnkControllerProperties_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkControllerProperties.LinkClicked
        If Not Me._activeController Is Nothing Then
            ' The node is made the active selection first, and OpenItem then opens the first
            ' selected element, which is expected to be that Properties node.
            Dim controllerStream = DirectCast(Me._activeController.DataNode, ControllerStream)

            If Not controllerStream Is Nothing Then
                Me.dataFile.SelectedItems.SetActiveDataNode(Me, controllerStream.Properties)
                App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, App.Common.AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the controller stream optmisation options to be the selected items.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lnkStageConstraints_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkStageConstraints.LinkClicked
        If Not Me._activeController Is Nothing Then
            Dim controllerStream = DirectCast(Me._activeController.DataNode, ControllerStream)

            If Not controllerStream Is Nothing Then
                ' Same pattern as the properties link, but it selects and opens the stream's
                ' Optimisation node.
                Me.dataFile.SelectedItems.SetActiveDataNode(Me, controllerStream.Optimisation)
                App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, App.Common.AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End If
    End Sub

    Private Sub btnAddPhases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPhases.Click

        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
            ' Creation works through the Phases container and the Phase schema of the active
            ' stream, with the prompt handled by CreateNodesWithPrompt.
            Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(Me.dataFile, Localisation.Translator.Translate("Phases"), controllerStream.Phases, controllerStream.Phases.Phases.Schema)
        End If
    End Sub

    Private Sub btnDelPhase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelPhase.Click
        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

            ' GetSelectedNode gives the selected phase, or Nothing when there is none.
            Dim tmpPhase As TRANSYTDataModel.TRANSYTData.SignalPhase = Global.Utilities.DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(Me.dataFile)
            ' The selected phase is deleted only if its grandparent is the active stream. Its
            ' parent is the Phases container, and that container's parent is the stream, so a
            ' phase selected from another stream is left untouched.
            If Not tmpPhase Is Nothing Then

                If tmpPhase.Parent.Parent.Equals(controllerStream) Then
                    Global.Utilities.DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Localisation.Translator.Translate("Phase"), tmpPhase, False, True)
                End If
            End If
        End If
    End Sub

    Private Sub btnAddStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddStage.Click
        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
            ' Library stages are added to the StageLibrary container, using the schema of its
            ' LibraryStages list.
            Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(Me.dataFile, Localisation.Translator.Translate("Library Stages"), controllerStream.StageLibrary, controllerStream.StageLibrary.LibraryStages.Schema)
        End If
    End Sub

    Private Sub btnDelStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelStage.Click

        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

            Dim tmpNode As TRANSYTDataModel.TRANSYTData.LibraryStage = Global.Utilities.DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(Me.dataFile)
            If Not tmpNode Is Nothing Then

                ' The same grandparent check as for phases: the parent is the StageLibrary
                ' container, so a selection in another stream is not deleted.
                If tmpNode.Parent.Parent.Equals(controllerStream) Then
                    Global.Utilities.DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Localisation.Translator.Translate("Library Stage"), tmpNode, False, True)
                End If
            End If
        End If
    End Sub

    Private Sub btnAddDelay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDelay.Click
        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
            ' Delays are added under the active stream's Delays container, using the Delay schema.
            Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(Me.dataFile, Localisation.Translator.Translate("Delays"), controllerStream.Delays, controllerStream.Delays.Delays.Schema)
        End If
    End Sub

    Private Sub btnDelDelay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelDelay.Click
        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

            Dim tmpNode As TRANSYTDataModel.TRANSYTData.PhaseDelay = Global.Utilities.DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(Me.dataFile)
            If Not tmpNode Is Nothing Then
                ' Deletes only a delay whose container belongs to the active stream; otherwise the
                ' click does nothing.
                If tmpNode.Parent.Parent.Equals(controllerStream) Then

                    Global.Utilities.DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Localisation.Translator.Translate("Delay"), tmpNode, False, True)

                End If
            End If
        End If
    End Sub

    Private Sub btnAddStageSequence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddStageSequence.Click
        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
            ' Stage sequences are added under the StageSequences container of the active stream.
            Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(Me.dataFile, Localisation.Translator.Translate("Stage Sequences"), controllerStream.StageSequences, controllerStream.StageSequences.StageSequences.Schema)

        End If
    End Sub

    Private Sub btnDelStageSequence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelStageSequence.Click
        If Not Me._activeController Is Nothing Then

            Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

            Dim tmpNode As TRANSYTDataModel.TRANSYTData.StageSequence = Global.Utilities.DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TRANSYTDataModel.TRANSYTData.StageSequence)(Me.dataFile)
            If Not tmpNode Is Nothing Then
                ' Deletes only a sequence whose container belongs to the active stream.
                If tmpNode.Parent.Parent.Equals(controllerStream) Then
                    Global.Utilities.DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Localisation.Translator.Translate("Stage Sequence"), tmpNode, False, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the tab that shows the given data node.
    ''' </summary>
    ''' <param name="widget"></param>
    ''' <param name="item"></param>
    ''' <remarks></remarks>
    Public Sub NavigateToDataNode(ByVal widget As Core.IModelObject, ByVal item As Core.IXmlTextSerializable)
        ' Each branch accepts either a collection node or one of its items and selects the
        ' matching tab. For example, a GreenPeriod selects the resultant tab and then its green
        ' periods sub-tab. Any other node type falls through to the controller stream tab.
        If TypeOf widget Is TransytResults.ControllerPhases Or TypeOf widget Is SignalPhase Then
            Dim tmpTabControlMain As TabControl = Me.tabControlMain
            tmpTabControlMain.SelectedTab = Me.tabPhases
            Return
        ElseIf TypeOf widget Is TransytResults.StageLibraryCollection Or TypeOf widget Is LibraryStage Then
            Dim tmpTabControlMain As TabControl = Me.tabControlMain
            tmpTabControlMain.SelectedTab = Me.tabStageLibrary
            Return
        ElseIf TypeOf widget Is TransytResults.StageSequenceSet Or TypeOf widget Is StageSequence Then
            Dim tmpTabControlMain As TabControl = Me.tabControlMain
            tmpTabControlMain.SelectedTab = Me.tabStageSequences
            Return
        ElseIf TypeOf widget Is TransytResults.PhaseDelayCollection Or TypeOf widget Is PhaseDelay Then
            Dim tmpTabControlMain As TabControl = Me.tabControlMain
            tmpTabControlMain.SelectedTab = Me.tabPhaseDelays
            Return
        ElseIf TypeOf widget Is TransytResults.GreenPeriodCollection Or TypeOf widget Is GreenPeriod Then
            Dim tmpTabControlMain As TabControl = Me.tabControlMain
            tmpTabControlMain.SelectedTab = Me.tabResultant
            Me.tabControlResultant.SelectedTab = Me.tabResultantGreenperiods
            Return
        ElseIf TypeOf widget Is TransytResults.StageGroup Or TypeOf widget Is ResultantStage Then
            Dim tmpTabControlMain As TabControl = Me.tabControlMain
            tmpTabControlMain.SelectedTab = Me.tabResultant
            Me.tabControlResultant.SelectedTab = Me.tabResultantStages
        Else
            Me.tabControlMain.SelectedTab = Me.tabControllerStream
        End If
    End Sub

    Private Sub btnRunAllSequences_Click(sender As Object, e As EventArgs) Handles btnRunAllSequences.Click
        ' The run-type menu opens just below the button: x offset 0 and y offset equal to the
        ' button's height, relative to the button.
        cmsChooseRunType.Show(btnRunAllSequences, 0, btnRunAllSequences.Height)
    End Sub

    ''' <summary>
    ''' Shared by both run-type menu items. The demo check returns first, and then the stage
    ''' sequence run form is loaded for the active stream.
    ''' </summary>
    Private Sub RunAllSequences(ByVal runType As Animation.ModelRunner.RunMode)

        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Exit Sub
        End If


        ' The form is loaded without showing it. ActiveControllerStream is set before Show and
        ' RunAllSequences, so both see the selected stream.
        Dim frmRunAllStageSequences = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(Me.dataFileTransyt, GetType(TRANSYT_GUI.Forms.frmRunAllStageSequences), False, True, True), TRANSYT_GUI.Forms.frmRunAllStageSequences)
        ' The cast assumes an active controller exists and that its node is a ControllerStream.
        Dim controllerStream = DirectCast(Me._activeController.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)

        frmRunAllStageSequences.ActiveControllerStream = controllerStream

        frmRunAllStageSequences.Show()
        ' Runs only after ActiveControllerStream is set and the form is shown, so the run uses the
        ' selected stream.
        frmRunAllStageSequences.RunAllSequences(runType)


    End Sub

    Private Sub RunAllSequencesEvaluate_Click(sender As Object, e As EventArgs) Handles RunAllSequencesEvaluate.Click
        ' The evaluate menu item runs with RunMode.Background.
        RunAllSequences(Animation.ModelRunner.RunMode.Background)
    End Sub

    Private Sub RunAllSequencesOptimise_Click(sender As Object, e As EventArgs) Handles RunAllSequencesOptimise.Click
        ' The optimise menu item runs with RunMode.Interactive.
        RunAllSequences(Animation.ModelRunner.RunMode.Interactive)
    End Sub

    ''' <summary>
    ''' Draws a small down-pointing triangle near the button's right edge to mark it as a drop-down.
    ''' For a 100 by 30 button, w = 86 and ym = 14, giving the points (86,14), (93,14) and (89,18).
    ''' </summary>
    Private Sub btnRunAllSequences_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnRunAllSequences.Paint
        'add triangle to button

        Dim d As Button = DirectCast(sender, Button)


        Dim w As Integer = d.Width - 14
        Dim ym As Single = d.Height / 2 - 1


        ' A disabled button gets the ButtonShadow brush, so the triangle greys out along with the
        ' button text.
        Dim b As Brush = If(d.Enabled, SystemBrushes.ControlText, SystemBrushes.ButtonShadow)

        Dim p() As PointF = {New PointF(w, ym), New PointF(w + 7, ym), New PointF(w + 3, ym + 4)}
        e.Graphics.FillPolygon(b, p)

    End Sub
End Class

End Namespace
