' Provides the MDI child form that holds the AIMSUN run settings and result-item selection for a
' TRANSYT data file. The constructor binds the results grid, builds one tab per AIMSUN result-item
' section, and then fills the grid, tab captions, field validators and button states. OnRefresh
' repeats that last step, so any data-file refresh (including those raised by the Discover and
' Export buttons) rebuilds the screen. Each tab's Name is the schema name of its section, and both
' the grid layout and the caption update look the section up again by that key. Run checks
' optimisation settings and may ask the user to confirm before the main form runs the file.
Namespace Aimsun
Partial Friend Class AIMSUN_settings
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Casts the base form's data file to the TRANSYT type; CType throws if the form was built with
    ''' any other data file.
    ''' </summary>
    Public ReadOnly Property dataFileTransyt() As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property

    ''' <summary>
    ''' The order matters: the grid is bound before tabs exist, and RefreshScreenData needs the tabs
    ''' so it can pick the selected section's fields and set each tab's counts.
    ''' </summary>
    Public Sub New(ByVal dataFile As Framework.DataFileNS.DataFile)
        MyBase.New(dataFile)

        InitializeComponent()

        ' Binds the grid once here; later refreshes change only its field layout, not its binding.
        RefreshResults()
        InitialiseAimsunResults()
        RefreshScreenData()
    End Sub

    Protected Overrides Sub OnRefresh(ByVal doneFirstShowing As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(doneFirstShowing, sender)
        ' Runs after the base refresh so that validators and button states reflect the data as it
        ' now stands.
        RefreshScreenData()
    End Sub

    ''' <summary>
    ''' Rebuilds everything that depends on current data: grid fields, tab captions, editor
    ''' validators and whether the AIMSUN buttons can be used.
    ''' </summary>
    Private Sub RefreshScreenData()
        Dim runSettings As TransytResults.AimsunRunSettings = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.AIMSUN.RunSettings


        PopulateResultGrid()
        PopulateTabResults()

        ' Each validator ties an on-screen editor to one network or AIMSUN run-setting data item;
        ' they are recreated on every refresh.
        xmlCycletime.Validator = ItemEditors.DataItemEditorFactory.Create(dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime)
        xmlOptimisationType.Validator = ItemEditors.DataItemEditorFactory.Create(dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationType)
        xmlOptimisationLevel.Validator = ItemEditors.DataItemEditorFactory.Create(dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel)
        xmlResolution.Validator = ItemEditors.DataItemEditorFactory.Create(dataFile, runSettings.Resolution)
        xmlSeeds.Validator = ItemEditors.DataItemEditorFactory.Create(dataFile, runSettings.Seeds)
        xmlVisualisation.Validator = ItemEditors.DataItemEditorFactory.Create(dataFile, runSettings.Visualisation)
        xmlEnableOptimisation.Validator = ItemEditors.DataItemEditorFactory.Create(dataFile, dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation)

        'Enable or disable buttons depending on if TRANSYT is connected to Aimsun at the moment.
        Dim thisTrafficModel As TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value

        ' The buttons are enabled only when both tests pass: a connector exists and the traffic
        ' model is AIMSUN. Failing either test disables all three.
        Dim enableButtons As Boolean = True

        If dataFileTransyt.AimsunConnector Is Nothing Then enableButtons = False
        If Not (thisTrafficModel = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN) Then enableButtons = False

        If Not enableButtons Then
            EnableAimsunButtons(False)
            Exit Sub
        Else
            EnableAimsunButtons(True)
        End If

    End Sub

    ''' <summary>
    ''' Keeps Discover, Export and Run in step, so they are always enabled or disabled together.
    ''' </summary>
    Private Sub EnableAimsunButtons(ByVal enable As Boolean)

        If Not enable Then
            cmdDiscover.Enabled = False
            cmdExportSignalSettings.Enabled = False
            cmdRunTRANSYT.Enabled = False
        Else
            cmdDiscover.Enabled = True
            cmdExportSignalSettings.Enabled = True
            cmdRunTRANSYT.Enabled = True
        End If

    End Sub

    'Results tabs
    Private Sub InitialiseAimsunResults()

        ' Only children whose schema element type is AIMSUNResultItems become tabs; the schema
        ' name is used as the tab key and the presentation style as the first caption.
        Dim list As TransytResults.ResultsSection = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.AIMSUN.RunSettings.AResults

        ' Clears old pages first, so a repeated call does not leave duplicate or stale tabs.
        tabResults.TabPages.Clear()

        'Find out what measures are mentioned in the original network.
        For Each node As Core.IModelObject In Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(list)

            If node.Schema.ElementType = "b:AIMSUNResultItems" Then

                'Create a data page
                tabResults.TabPages.Add(node.Schema.Name, Utilities.DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, node, True))

            End If

        Next

        ' Selects the first tab so that PopulateResultGrid has a section to show.
        tabResults.SelectedTab = tabResults.TabPages(0)

    End Sub

    ''' <summary>
    ''' Rewrites each tab caption as "caption (included/total)". An item counts as included when its
    ''' Multiplier is non-zero. For example, five items, two of them with non-zero multipliers,
    ''' gives "Queues (2/5)".
    ''' </summary>
    Private Sub PopulateTabResults()

        Dim resultsList As TransytResults.ResultsSection = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.AIMSUN.RunSettings.AResults

        For Each node As Core.IModelObject In Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(resultsList)

            If node.Schema.ElementType = "b:AIMSUNResultItems" Then

                Dim resultItems As TransytResults.IResultItemCollection = CType(node, TransytResults.IResultItemCollection)

                Dim totalTabs As Integer = 0
                Dim includedTabs As Integer = 0

                For Each resultItem As TransytResults.IResultItemBasic In resultItems.ResultItem

                    totalTabs += 1
                    If resultItem.Multiplier.Value <> 0 Then includedTabs += 1

                Next

                Dim tabText As String = String.Format("{0} ({1}/{2})", Utilities.DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, node, True), includedTabs, totalTabs)

                ' Finds the page by the schema-name key set in InitialiseAimsunResults, so the two
                ' methods must use the same key.
                tabResults.TabPages(node.Schema.Name).Text = tabText
            End If
        Next

    End Sub

    Private Sub RefreshResults()
        dgResults.DisplayBreadcrumb = False
        ' Binds the grid through a filtered item source for this data file; the columns are set
        ' later by PopulateResultGrid.
        dgResults.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
    End Sub

    ''' <summary>
    ''' Shares the spare width, after a 32-pixel allowance, between the name and result columns at
    ''' 70% and 30%. For example, a 500-pixel grid whose columns total 300 gives a difference of
    ''' 168. The name column gains CInt(117.6) = 118 and the result column gains CInt(50.4) = 50. A
    ''' negative difference shrinks both columns.
    ''' </summary>
    Private Sub dgResults_GridSpecialResize(ByVal dataGridView As System.Windows.Forms.DataGridView) Handles dgResults.GridSpecialResize

        Dim currentWidth As Integer = 0

        For Each col As System.Windows.Forms.DataGridViewColumn In dataGridView.Columns
            currentWidth += col.Width
        Next

        Dim difference As Integer = dataGridView.Width - 32 - currentWidth

        For Each col As System.Windows.Forms.DataGridViewColumn In dataGridView.Columns
            ' Columns are matched by exact header text, so renaming a header stops it from
            ' resizing.
            If col.HeaderText = "Result Item Name" Then
                col.Width = col.Width + CInt(difference * 0.7)
            End If

            If col.HeaderText = "Result" Then
                col.Width = col.Width + CInt(difference * 0.3)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Does nothing when there is no selected tab; otherwise it rebuilds the grid columns from the
    ''' default fields of the selected section's ResultItem schema.
    ''' </summary>
    Private Sub PopulateResultGrid()
        If tabResults.SelectedTab Is Nothing = False Then
            Dim selectedTabName As String = tabResults.SelectedTab.Name
            Dim resultsList As TransytResults.ResultsSection = Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.AIMSUN.RunSettings.AResults

            ' The tab Name, which is the section's schema name, is used as the selection path
            ' under the results section.
            Dim resultItems As Core.IModelObject = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectNode(resultsList, selectedTabName)
            Dim resultItemSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.GetChildSchemaNodeByProvider(resultItems, "ResultItem")

            Dim layout As New DataGridLayouts.FieldLayout(dataFile, resultItemSchema)
            layout.LoadDefaultFields()

            dgResults.SetDatagridFields(layout)

        End If
    End Sub

    '--------------------------------------------------------------------------------------
    ''' <summary>
    ''' Typical disposal on the gui
    ''' </summary>
    '--------------------------------------------------------------------------------------
    Public Overloads Sub Dispose()
        'If your form is inherited by say a plot form then you must include a base.DataFile.Dispose() to remove handlers

        'Unless your form is inherited dont remove handlers here, only remove handlers to objects that are NOT being disposed ie framework objects
        dgResults.Dispose()

    End Sub

    Private Sub xmlAddVehicleGroups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub cmdGotoVehicleGroups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Leaves at once if there is no connector. Otherwise it shows a status message and runs
    ''' discovery against the TRANSYT data.
    ''' </summary>
    Private Sub cmdDiscover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDiscover.Click

        If dataFileTransyt.AimsunConnector Is Nothing Then
            Return
        End If

        App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Discovering Aimsun Result Items"), True)

        Try
            dataFileTransyt.AimsunConnector.Discover(dataFileTransyt.TransytData)
        Catch ex As Exception
            ' A failed discovery is reported in a message box, with the exception text on a new
            ' line, instead of propagating.
            MessageBox.Show(String.Format(Localisation.Translator.Translate("Error Discovering Aimsun result items, {0}{1}"), "" & vbCrLf & "", ex.Message), "TRANSYT-AIMSUN", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Raises a refresh whether or not discovery succeeded, so the tabs, counts and buttons are
        ' redrawn from the current data.
        dataFile.RaiseRefresh(True, Me)
    End Sub

    Private Sub cmdExportSignalSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportSignalSettings.Click

        If dataFileTransyt.AimsunConnector Is Nothing Then Exit Sub

        ' The refresh is raised before export, with no sender, and only then does AimsunImporter
        ' export the signals.
        dataFile.RaiseRefresh(True, Nothing)

        AimsunImporter.ExportSignals(dataFileTransyt)

    End Sub

    ''' <summary>
    ''' The run goes ahead only after the pre-run checks pass; it is then handed to the main TRANSYT
    ''' form, which this cast requires the main form to be.
    ''' </summary>
    Private Sub cmdRunTRANSYT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRunTRANSYT.Click

        If Not CheckInitialSolutionOptimisable() Then
            Exit Sub
        End If
        CType(Global.App.Managers.AppManagers.MainForm, Global.TRANSYT_GUI.Forms.frmTRANSYT).RunCurrentFile()
    End Sub

    ''' <summary>
    ''' Returns True without checks when optimisation is off, or when it is a hill climb limited to
    ''' offsets. Otherwise it collects phases with zero minimum green, stages with zero stage
    ''' minimum, and streams with no set intergreen, and asks about each non-empty group in turn.
    ''' </summary>
    Private Function CheckInitialSolutionOptimisable() As Boolean
        Dim optimisationLevel As TransytResults.OptimisationLevelSetting.OptimisationLevel = dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel.Value
        Dim optimisationType As TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType = dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationType.Value

        If Not dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value Or
           ((optimisationType = TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb) And (optimisationLevel = TransytResults.OptimisationLevelSetting.OptimisationLevel.OffsetsOnly)) Then
            Return True
        End If

        Dim lstPhasesWithoutMinimums As New App.Utilities.CommaSeparatedList(False) 'phase
        For Each stream As TRANSYTDataModel.TRANSYTData.ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            For Each phase As TRANSYTDataModel.TRANSYTData.SignalPhase In stream.Phases.Phases
                If phase.MinimumGreen.Value = 0 Then lstPhasesWithoutMinimums.Add(phase.UniqueID.Value)
            Next
        Next

        Dim lstStagesWithoutMinimums As New App.Utilities.CommaSeparatedList(False)    'controller stream,stage
        For Each stream As TRANSYTDataModel.TRANSYTData.ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            For Each stage As TRANSYTDataModel.TRANSYTData.ResultantStage In stream.Stages.Stages
                ' Stage entries read "(stream-stage)"; for example, stream 2, stage 3 gives
                ' "(2-3)".
                If stage.TRANSYTStageMinimum.Value = 0 Then lstStagesWithoutMinimums.Add(System.String.Format("({0}-{1})", stream.UniqueID.Value, stage.Index.Value))
            Next
        Next

        Dim lstStreamsWithoutIntergreens As New App.Utilities.CommaSeparatedList(False)    'controller stream
        For Each stream As TRANSYTDataModel.TRANSYTData.ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            Dim hasIntergreen As Boolean = False
            For Each intergreen As TRANSYTDataModel.TRANSYTData.IGelement In stream.IntergreenMatrix.IGelements
                ' An intergreen value of -1 counts as unset. A stream with no elements, or with
                ' every element at -1, is listed.
                If intergreen.Value.Value <> -1 Then hasIntergreen = True
            Next
            If Not hasIntergreen Then lstStreamsWithoutIntergreens.Add(stream.UniqueID.Value)
        Next

        ' The warnings come one after another: answering Yes moves on to the next non-empty list,
        ' the first No returns False, and the method returns True once every shown warning has
        ' been accepted.
        If lstPhasesWithoutMinimums.ToString <> "" AndAlso MsgBox(String.Format(Localisation.Translator.Translate("Phases ({0}) do not have a phase minimum green set.  This could lead to zero length stages.  Are you sure you wish to continue?"), lstPhasesWithoutMinimums.ToString), MsgBoxStyle.YesNo, Localisation.Translator.Translate("Warning")) = MsgBoxResult.No Then
            Return False
        ElseIf lstStagesWithoutMinimums.ToString <> "" AndAlso MsgBox(String.Format(Localisation.Translator.Translate("Controller Stream, Stage ({0}) do not have a stage minimum set.  This could lead to zero length stages.  Are you sure you wish to continue?"), lstStagesWithoutMinimums.ToString), MsgBoxStyle.YesNo, Localisation.Translator.Translate("Warning")) = MsgBoxResult.No Then
            Return False
        ElseIf lstStreamsWithoutIntergreens.ToString <> "" AndAlso MsgBox(String.Format(Localisation.Translator.Translate("Controller Streams ({0}) do not have any phase intergreens set.  This could lead to zero length interstages.  Are you sure you wish to continue?"), lstStreamsWithoutIntergreens.ToString), MsgBoxStyle.YesNo, Localisation.Translator.Translate("Warning")) = MsgBoxResult.No Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Switching tabs rebuilds the grid for the new section and refreshes all tab counts.
    ''' </summary>
    Private Sub tabResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabResults.SelectedIndexChanged
        PopulateResultGrid()
        PopulateTabResults()
    End Sub

End Class
End Namespace
