' Shows and edits the main data of a TRANSYT data file on a tabbed form: main options, analysis
' sets, demand sets and results. The constructor binds the two set grids to filtered item sets
' whose columns come from schema-derived default layouts, then runs a first refresh. Each refresh,
' whether from the base refresh path or a tab switch, goes through UpdateSectionVisibility. That
' method resizes the form, applies presentation and add/remove rules, re-points the grids at the
' current node lists and rebinds scalar fields. Link handlers put a node into the file's shared
' selection and then open its editor, so selection must always come before opening.
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS
Imports Framework.DataFileNS
Imports FrameworkGui.Forms
Imports FrameworkGui.Controls
Imports FrameworkGui.Controls.XmlFields
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataGridLayouts
Imports DataGridFiltering
Imports DataEditorFields
Imports DataFileRules
Imports App.Base
Imports App.Common
Imports App.Startup
Imports TransytResults

Namespace TRANSYT_GUI.Forms.DataEntry
Partial Friend Class frmMainData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    ''' <summary>
    ''' Besides holding the pages, it is indexed by tab page and assigned a Boolean from the
    ''' presentation rules to show or hide analysis and demand sets. Its Selected event triggers a
    ''' refresh.
    ''' </summary>
    Public WithEvents tabControlMain As FrameworkGui.Controls.HideableTabControl

    ''' <summary>
    ''' Typed view of the base data file; DirectCast throws if the form was built with a data file
    ''' that is not a DataFileTransyt.
    ''' </summary>
    Public Shadows ReadOnly Property dataFileTransyt() As DataFileTransyt
        Get
            Return DirectCast(dataFile, DataFileTransyt)
        End Get
    End Property

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)

        InitializeComponent()

        Text = "Main Data"

        ' Runs after InitializeComponent and after the title is set, so the designer controls and
        ' the title exist when translation runs.
        Localisation.Translator.TranslateFormAndComponents(Me, Me._components)

        ' The grid gets its item set and filter mode here, but its node list is assigned only in
        ' UpdateSectionVisibility, so rows appear after the first refresh.
        dgvAnalysisSets.Bind(dataFile, New FilteredGridItems(dataFile))
        dgvAnalysisSets.CurrentItemSet.Filter = FilterDefinition.ManualSelection
        ' The wildcard path finds the AnalysisSet schema element under any root; its default
        ' fields become the grid columns.
        Dim pathExp As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/AnalysisSets/AnalysisSet")
        Dim filterDataNode As New FieldLayout(dataFile, pathExp)
        filterDataNode.LoadDefaultFields()
        dgvAnalysisSets.SetDatagridFields(filterDataNode)

        ' Same setup as the analysis-set grid, driven by the DemandSet schema element.
        dgvDemandSets.Bind(dataFile, New FilteredGridItems(dataFile))
        dgvDemandSets.CurrentItemSet.Filter = FilterDefinition.ManualSelection
        Dim pathExp2 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/DemandSets/DemandSet")
        Dim filterDataNode2 As New FieldLayout(dataFile, pathExp2)
        filterDataNode2.LoadDefaultFields()
        dgvDemandSets.SetDatagridFields(filterDataNode2)

        tabControlMain.SelectedTab = tabMain

        ' The first refresh; its result depends on tabMain having just been selected.
        OnRefresh(True, Me)
    End Sub

    Protected Overrides Sub SetupControls()
        MyBase.SetupControls()
    End Sub


    ''' <summary>
    ''' -1 means "not yet measured"; a real DPI is never negative, so the first read of DpiY
    ''' measures and later reads reuse it.
    ''' </summary>
    Private _cachedDpiY As Double = -1
    Protected ReadOnly Property DpiY() As Double
        Get
            If _cachedDpiY < 0 Then
                ' Reading Me.Handle forces the window handle to exist, so DpiY can be read before
                ' the form is shown. The Graphics object is disposed straight after to release its
                ' device context.
                Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(Me.Handle)
                _cachedDpiY = g.DpiY
                g.Dispose()
            End If
            Return _cachedDpiY
        End Get
    End Property
    ''' <summary>
    ''' Recomputes layout and enablement from the current data. The order matters: the height is set
    ''' before the Chilean PDM check, which compares against the standard height to decide whether
    ''' to grow.
    ''' </summary>
    Private Sub UpdateSectionVisibility(ByVal tabPage As TabPage)
        ' Base heights at 96 DPI: dimHeight for advanced mode, stdHeight otherwise. At 96 DPI,
        ' advanced mode gives 490 and standard mode gives 380.
        Const dimHeight As Integer = 490
        Const stdHeight As Integer = 380

        Dim ScaleY As Single = 1
        ' Every DPI above 96 scales by DpiY / 96, so 120 DPI gives 380 -> 475 and 144 DPI gives
        ' 380 -> 570. The result is proportional to the real DPI.
        If DpiY > 96 Then
            ScaleY = CSng(DpiY / 96)
        End If

        ' The height is reassigned on every refresh, so any size the user dragged to is replaced
        ' whenever the data refreshes.
        If dataFileTransyt.Data.Mode.AdvancedMode.Value Then
            Me.Height = dimHeight * ScaleY
        Else
            Me.Height = stdHeight * ScaleY
        End If

        ' Each advanced link is shown only when the presentation rules mark its target node as
        ' visible for the current file.
        lnkAdvancedOptimisation.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced).VisibleInReport

        lnkSignalsAdvanced.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.SignalsOptions.Advanced).VisibleInReport

        lnkTrafficAdvanced.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced).VisibleInReport

        lnkDispersion.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters).VisibleInReport

        ' The set tabs follow the same rules. A hidden tab can still be requested by
        ' SyncSelection, but whether it shows is up to the tab control.
        tabControlMain(tabAnalysisSets) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, dataFileTransyt.TransytData.AnalysisSets).VisibleInReport
        tabControlMain(tabDemandSets) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, dataFileTransyt.TransytData.DemandSets).VisibleInReport

        ' Table mode and column width are re-applied on every refresh rather than once in the
        ' constructor.
        dgvAnalysisSets.TableMode = True
        dgvAnalysisSets._otherColumnWidth = 100

        dgvDemandSets.TableMode = True
        dgvDemandSets._otherColumnWidth = 100

        ' Reassigned each refresh so the grids always list the file's current set collections,
        ' even if those collections were replaced.
        dgvAnalysisSets.CurrentItemSet.FilterItemsNodeList = dataFileTransyt.TransytData.AnalysisSets.AnalysisSets
        dgvDemandSets.CurrentItemSet.FilterItemsNodeList = dataFileTransyt.TransytData.DemandSets.DemandSets

        ' The add and delete buttons follow the add/remove rules for the AnalysisSet and DemandSet
        ' child schema entries. For example, if the rules forbid removing the last set, Delete is
        ' disabled.
        btnCreateAnalysisSet.Enabled = RuleRegistry.AddRemoveRules.CanAddToNode(Me.dataFile, dataFileTransyt.TransytData.AnalysisSets, dataFileTransyt.TransytData.AnalysisSets.Schema.Children("AnalysisSet"))
        btnDeleteAnalysisSet.Enabled = RuleRegistry.AddRemoveRules.CanRemoveFromNode(Me.dataFile, dataFileTransyt.TransytData.AnalysisSets, dataFileTransyt.TransytData.AnalysisSets.Schema.Children("AnalysisSet"))
        btnCreateDemandSet.Enabled = RuleRegistry.AddRemoveRules.CanAddToNode(Me.dataFile, dataFileTransyt.TransytData.DemandSets, dataFileTransyt.TransytData.DemandSets.Schema.Children("DemandSet"))
        btnDeleteDemandSet.Enabled = RuleRegistry.AddRemoveRules.CanRemoveFromNode(Me.dataFile, dataFileTransyt.TransytData.DemandSets, dataFileTransyt.TransytData.DemandSets.Schema.Children("DemandSet"))

        ' The heading of the results node for the current time segment titles all five results
        ' groups. A refresh after the time segment changes updates every title.
        grpResults1.Text = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, dataFileTransyt.TransytData.Network.NetworkResultss(Me.dataFile.TimeSegmentManager.CurrentTimeSegment)).Heading
        grpVehicleSummaryResults1.Text = grpResults1.Text
        grpVehicleSummaryResults2.Text = grpResults1.Text
        grpPedestrianSummaryResults1.Text = grpResults1.Text
        grpPedestrianSummaryResults2.Text = grpResults1.Text


        ' The pedestrian results tab appears only when the file has pedestrian crossings or links.
        tabcontrolResults(tabResultsPed) = dataFileTransyt.HasPedestrianCrossingsOrLinks()

        ' The box is hidden only when both the application setting and the file's UseChileanPDM
        ' value are off. A file that already uses the option still shows the box with the setting
        ' off.
        If Not App.Startup.AppState.settings.EnableChileanPdmOption And Not dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value Then
            chkUseChileanPDM.Visible = False
        Else
            chkUseChileanPDM.Visible = True
            ' Grows the form only while it is at the standard height, which is never true in
            ' advanced mode. At 120 DPI that is CInt(380 * 1.25) = 475, and the extra CInt(35 *
            ' 1.25) = 44 gives 519. Any other height, such as a later refresh that has already
            ' grown it, is left as it is.
            If Me.Height = CInt(stdHeight * ScaleY) Then
                Me.Height += CInt(35 * ScaleY)
            End If
        End If

        ' When the results tab is the one selected, its binds are refreshed first, then the whole
        ' form's.
        If Not tabPage Is Nothing Then
            If tabPage.Name = tabResults.Name Then
                RefreshXmlScalarBinds(tabResults)
            End If
        End If

        RefreshXmlScalarBinds(Me)

    End Sub

    ''' <summary> handles the main refresh sub </summary>
    Protected Overrides Sub OnRefreshData()
        ' Passes the tab selected now, so results binds get the extra refresh only while the
        ' results tab is showing.
        UpdateSectionVisibility(tabControlMain.SelectedTab)
    End Sub

    ''' <summary> Click of an option on the tab controls also causes a refresh </summary>
    Private Sub OnMainTabSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabControlMain.Selected
        ' Every main tab switch refreshes with False, where the constructor passes True.
        OnRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' Every link handler follows the same two steps. SetActiveDataNode makes the node the file's
    ''' first selected element, and OpenItem then opens that element with the default editor
    ''' setting.
    ''' </summary>
    Private Sub OnOptimisationAdvancedClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkAdvancedOptimisation.LinkClicked
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub
    Private Sub OnSignalsAdvancedClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSignalsAdvanced.LinkClicked
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkOptions.SignalsOptions.Advanced)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

    Private Sub OnTrafficAdvancedClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkTrafficAdvanced.LinkClicked
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

    ''' <summary>
    ''' Besides the editor, opens the data outline form when none is open for this file. The
    ''' FindOpenForm check keeps repeated clicks from opening extra outlines.
    ''' </summary>
    Private Sub OnDispersionClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkDispersion.LinkClicked
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

        If frmTemplateMDIChild.FindOpenForm(dataFile, GetType(FrameworkGui.Forms.frmDataOutline)) Is Nothing Then
            frmTemplateMDIChild.LoadForm(dataFile, GetType(FrameworkGui.Forms.frmDataOutline), False, True, True)
        End If

    End Sub

    Private Sub OnAddAnalysisSet(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateAnalysisSet.Click
        ' Creates one node under the AnalysisSets parent using the schema of its list, with the
        ' translated "Analysis Set" label.
        DataModelUtilities.UtilDataModelModification.CreateSingleNode(dataFile, Localisation.Translator.Translate("Analysis Set"), dataFileTransyt.TransytData.AnalysisSets, dataFileTransyt.TransytData.AnalysisSets.AnalysisSets.Schema)
    End Sub
    ''' <summary>
    ''' Wired to the Delete button despite its name. It deletes the selected AnalysisSet, and does
    ''' nothing when the lookup yields Nothing.
    ''' </summary>
    Private Sub OnEditAnalysisSet(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAnalysisSet.Click
        Dim aSet As AnalysisSet = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of AnalysisSet)(dataFile)
        If Not (aSet Is Nothing) Then
            DataModelUtilities.UtilDataModelModification.DeleteNode(dataFile, Localisation.Translator.Translate("Analysis Set"), aSet, False, True)
        End If
    End Sub
    ''' <summary>
    ''' Same as adding an analysis set, for the DemandSets parent.
    ''' </summary>
    Private Sub OnAddDemandSet(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateDemandSet.Click
        DataModelUtilities.UtilDataModelModification.CreateSingleNode(dataFile, Localisation.Translator.Translate("Demand Set"), dataFileTransyt.TransytData.DemandSets, dataFileTransyt.TransytData.DemandSets.DemandSets.Schema)
    End Sub
    ''' <summary>
    ''' Wired to the demand-set Delete button; skipped when no DemandSet is selected.
    ''' </summary>
    Private Sub OnEditDemandSet(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDemandSet.Click
        Dim dSet As DemandSet = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of DemandSet)(dataFile)
        If Not (dSet Is Nothing) Then
            DataModelUtilities.UtilDataModelModification.DeleteNode(dataFile, Localisation.Translator.Translate("Demand Set"), dSet, False, True)
        End If
    End Sub

    ''' <summary>
    ''' The six results link handlers each open one subsection of the results node for the current
    ''' time segment, so the same link opens different data after the segment changes.
    ''' </summary>
    Private Sub OnFlowsAndSignalsClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkResultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub
    Private Sub OnStopsAndDelaysClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkResultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).StopsAndDelays)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub
    Private Sub OnQueuesAndBlockingClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkResultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).QueuesAndBlocking)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub
    Private Sub OnJourneyTimesClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkResultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).JourneyTimes)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub
    Private Sub OnFlareClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkResultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Flare)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub
    Private Sub OnAdvancedResultsClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.Network.NetworkResultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Advanced)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

    ''' <summary> handle the user request. </summary>
    Public Sub SyncSelection(ByVal sectionIn As IModelObject, ByVal uiHint As IXmlTextSerializable)

        ' Matches both the set collection node and a single set, so selecting either brings up the
        ' same tab.
        If TypeOf sectionIn Is AnalysisSetNode Or TypeOf sectionIn Is AnalysisSet Then
            tabControlMain.SelectedTab = tabAnalysisSets

        ElseIf TypeOf sectionIn Is DemandSetNode Or TypeOf sectionIn Is DemandSet Then
            tabControlMain.SelectedTab = tabDemandSets

        ElseIf Not (DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.NetworkResults)(sectionIn) Is Nothing) Then
            If TypeOf sectionIn Is TRANSYTDataModel.TRANSYTData.NetworkResultsVehicleSummary Then
                tabControlMain.SelectedTab = tabResults
                tabcontrolResults.SelectedTab = tabResultsVeh
            ElseIf TypeOf sectionIn Is TRANSYTDataModel.TRANSYTData.NetworkResultsPedestrianSummary Then
                tabControlMain.SelectedTab = tabResults
                tabcontrolResults.SelectedTab = tabResultsPed
            Else
                tabControlMain.SelectedTab = tabResults
                tabcontrolResults.SelectedTab = tabResultsSummary
            End If

        Else
            tabControlMain.SelectedTab = tabMain
        End If

    End Sub

    ''' <summary>
    ''' Always True, so the base can always route outline selections into SyncSelection.
    ''' </summary>
    Public Overrides ReadOnly Property CanSyncDataOutline() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens the file description in the data editor regardless of the default editor setting used
    ''' by the other links.
    ''' </summary>
    Private Sub OnFileDescriptionClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkFileDescription.LinkClicked
        dataFile.SelectedItems.SetActiveDataNode(Me, dataFileTransyt.TransytData.FileDescription)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

End Class
End Namespace
