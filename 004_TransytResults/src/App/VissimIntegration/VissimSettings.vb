' An editing form for the VISSIM traffic-model settings of a TRANSYT data file, which also shows
' one tab per VISSIM result-item group held under the run settings. The constructor binds the
' results grid, then builds the tabs, then binds the editors, and that order matters:
' setupResultItemGrid reads the selected tab, and populateTrabsysGrid finds tabs by schema name.
' Changing tabs or refreshing the form rebinds the filename and file-present editors and the grid
' columns to the selected group, and recounts the tab captions. The buttons discover result files,
' export signal settings, or check optimisation settings, run TRANSYT and then warn about
' journey-time sections that measured nothing.
Namespace App.VissimIntegration
Friend Class VissimSettings
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Sub New(ByVal dataFile As Framework.DataFileNS.DataFile)
        MyBase.New(dataFile)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Call redoTable()
        Call setupResultsForFname()
        Call setupControlDataBindings()
    End Sub

    ''' <summary>
    ''' A refresh rebinds every editor, recounts the tab captions and re-evaluates which buttons are
    ''' enabled, but it does not rebuild the tabs, so the set of groups stays as it was when the
    ''' form was built.
    ''' </summary>
    Protected Overrides Sub OnRefresh(ByVal fromChildForm As Boolean, ByVal formOfChange As Object)
        MyBase.OnRefresh(fromChildForm, formOfChange)
        Call setupControlDataBindings()

    End Sub

    ''' <summary>
    ''' Shortcut to the relevant part of the data model
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return CType(Me.dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property

    ''' <summary>
    ''' Validators connect each editor control to its data-model item, so editing a control reads
    ''' and writes that item. The cycle time and the optimisation items are network-wide; the rest
    ''' come from the VISSIM run and post-run settings.
    ''' </summary>
    Private Sub setupControlDataBindings()

        Dim NetworkOptions As TransytResults.LinkSourceNode = Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.VISSIM
        Dim runSettings As TransytResults.RunSettings = NetworkOptions.RunSettings
        Dim postRunSettings As TransytResults.PostRunSettings = NetworkOptions.PostRunSettings

        ' The grid and the captions are redone first, so they follow the currently selected tab.
        Call setupResultItemGrid()
        Call populateTrabsysGrid()

        Me.xmlCycletime.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, Me.dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime)
        Me.xmlOptimisationType.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, Me.dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationType)

        Me.xmlOptimisationLevel.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, Me.dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel)
        Me.xChkEnableOptimisation.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, Me.dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation)

        '...simulation settings
        Me.xmlTimePeriod.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, runSettings.TimePeriod)
        Me.xmlResolution.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, runSettings.Resolution)
        Me.xmlSpeed.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, runSettings.Speed)
        Me.xmlSeeds.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, runSettings.Seeds)
        Me.xmlVisualisation.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, runSettings.Visualisation)

        ' The post-run block mirrors the run block, except that it has a single seed item where
        ' the run block has a list of seeds.
        Me.xmlPTimePeriod.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, postRunSettings.TimePeriod)
        Me.xmlPResolution.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, postRunSettings.Resolution)
        Me.xmlPSpeed.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, postRunSettings.Speed)
        Me.xmlPSeed.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, postRunSettings.Seed)
        Me.xmlPVisualisation.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, postRunSettings.Visualisation)

        ' The discover, export and run buttons are usable only while the traffic model is VISSIM.
        ' Because this runs on every refresh, a change of traffic model elsewhere takes effect
        ' here.
        If Not Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM Then
            Me.cmdDiscover.Enabled = False

            'also disable export signal settings...
            Me.cmdExportSignalSettings.Enabled = False

            Me.cmdRunTRANSYT.Enabled = False
        Else
            Me.cmdDiscover.Enabled = True

            'also enable export signal settings...
            Me.cmdExportSignalSettings.Enabled = True
            Me.cmdRunTRANSYT.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Sets up the results tabs
    ''' </summary>
    Private Sub setupResultsForFname()


        ' Only children whose schema element type is "b:VISSIMResultItems" get a tab. Each tab's
        ' key is the schema name, which later lookups by name depend on, and its caption is the
        ' section's display style.
        Dim VResults As TransytResults.ErrorResultsContainer = Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings.VResults


        'first clear everything out
        Me.tabResults.TabPages.Clear()

        For Each xmlNode As Core.IModelObject In Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(VResults)

            If xmlNode.Schema.ElementType = "b:VISSIMResultItems" Then
                Me.tabResults.TabPages.Add(xmlNode.Schema.Name, Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(Me.dataFile, xmlNode, True))
            End If

        Next

        ' Selecting the first tab gives setupResultItemGrid, which runs next from
        ' setupControlDataBindings, a group to bind to.
        Me.tabResults.SelectedTab = Me.tabResults.TabPages(0)

    End Sub

    ''' <summary>
    ''' Populates the text of the tabs to indicate where Result Items are actually present.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub populateTrabsysGrid()
        ' This walks the same filtered children as setupResultsForFname, so every group it visits
        ' already has a tab under its schema name.
        Dim VResults As TransytResults.ErrorResultsContainer = Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings.VResults

        For Each xmlNode As Core.IModelObject In Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(VResults)

            If xmlNode.Schema.ElementType = "b:VISSIMResultItems" Then

                Dim vissimResults As TransytResults.IResultsFile = CType(xmlNode, TransytResults.IResultsFile)

                Dim maxNumber As Integer = 0
                Dim numberPresent As Integer = 0

                For Each eachVResults As TransytResults.IResultItem In vissimResults.ResultItem
                    maxNumber += 1

                    ' An item counts only when it is flagged present and its multiplier is
                    ' non-zero. Example: 5 items, of which 3 are present and one of those has
                    ' multiplier 0, give a caption such as "Name (2/5)".
                    If eachVResults.Present.Value And eachVResults.Multiplier.Value <> 0.0 Then
                        numberPresent += 1
                    End If

                Next

                Me.tabResults.TabPages.Item(xmlNode.Schema.Name).Text = String.Format("{0} ({1}/{2})", Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(Me.dataFile, xmlNode, True), numberPresent, maxNumber)


            End If

        Next
    End Sub

    ''' <summary>
    ''' Sets up some characteristics of the datagrid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub redoTable()
        ' This runs before the tabs exist; it only binds the grid to the data file with a filtered
        ' item source, and the columns are set later per group.
        Me.dgResults.DisplayBreadcrumb = False

        Me.dgResults.Bind(Me.dataFile, New DataGridFiltering.FilteredGridItems(Me.dataFile))


    End Sub
    ''' <summary>
    ''' The spare width is the grid width less 100 and less the current column total, split 70/30
    ''' between the name and result columns. Example: width 800 with columns totalling 500 gives
    ''' 200, so the name column gains 140 and the result column gains 60. If the columns already
    ''' overflow, the negative value shrinks both.
    ''' </summary>
    Private Sub dgResultsSpecialGridResize(ByVal dataGridView As System.Windows.Forms.DataGridView) Handles dgResults.GridSpecialResize


        Dim total As Integer = 0
        For Each dataGridColumn As DataGridViewColumn In dataGridView.Columns
            total += dataGridColumn.Width
        Next

        Dim width As Integer = dataGridView.Width - 100 - total
        For Each dataGridColumn As DataGridViewColumn In dataGridView.Columns

            ' Columns are matched by their header text, so renaming either header stops it from
            ' being resized.
            If dataGridColumn.HeaderText = "Result Item Name" Then
                dataGridColumn.Width += CInt(width * 0.7)
            End If


            If dataGridColumn.HeaderText = "Result" Then
                dataGridColumn.Width += CInt(width * 0.3)
            End If

        Next
    End Sub

    Private Sub dgResults_SetupCellStyle(ByVal dataGridViewCell As System.Windows.Forms.DataGridViewCell) Handles dgResults.SetupCellStyle

    End Sub

    ''' <summary>
    ''' Nothing is bound while no tab is selected. Otherwise the group node is found by the tab's
    ''' Name, which equals the schema name used as its key.
    ''' </summary>
    Private Sub setupResultItemGrid()

        If Me.tabResults.SelectedTab IsNot Nothing Then

            Dim groupName As String = Me.tabResults.SelectedTab.Name
            Dim VResults As TransytResults.ErrorResultsContainer = Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings.VResults
            Dim groupNode As Core.IModelObject = Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectNode(VResults, groupName)

            Me.xmlResFilename.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectKey(groupNode, "ResultsFilename"))
            Me.xmlResFilePresent.Validator = ItemEditors.DataItemEditorFactory.Create(Me.dataFile, Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectKey(groupNode, "FilePresent"))

            Me.xmlResFilename.Visible = True
            Me.xmlResFilePresent.Visible = True

            ' The grid columns come from the group's own "ResultItem" child schema, with default
            ' fields loaded, so each tab can show a different column set.
            Dim resultItemSchema As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.GetChildSchemaNodeByProvider(groupNode, "ResultItem")
            Dim gridControl As New DataGridLayouts.FieldLayout(Me.dataFile, resultItemSchema)
            gridControl.LoadDefaultFields()
            Me.dgResults.SetDatagridFields(gridControl)

        End If
    End Sub

    ''' <summary>
    ''' This disposes only the results grid.
    ''' </summary>
    Public Overloads Sub Dispose()

        dgResults.Dispose()

    End Sub

    ''' <summary>
    ''' Pairs a display string with an xname. ToString returns the display string, so a list control
    ''' that shows items through ToString shows that string.
    ''' </summary>
    Private Class NamedItem


        Public Sub New(ByVal displayNameIn As String, ByVal xnameIn As String)
            Me.m_displayName = displayNameIn
            Me.m_xname = xnameIn

        End Sub

        Private m_displayName As String = ""
        Public ReadOnly Property DisplayName() As String
            Get
                Return Me.m_displayName
            End Get
        End Property

        Private m_xname As String = ""
        Public ReadOnly Property xname() As String
            Get
                Return Me.m_xname
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.m_displayName
        End Function

    End Class


    Private Sub discoverVissimResults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDiscover.Click
        ' Without a connector the click does nothing.
        If Me.dataFileTransyt.VissimConnector IsNot Nothing Then

            Call App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Discovering VISSIM Result Files"), True)

            Try
                ' A failed discovery is reported with the exception text on a new line after the
                ' translated prefix, and it does not stop the refresh below.
                Call Me.dataFileTransyt.VissimConnector.ShowDiscoveredMessages(Me.dataFileTransyt.TransytData)
            Catch ex As Exception
                MessageBox.Show(String.Format(Localisation.Translator.Translate("Error Discovering VISSIM result items, {0}{1}"), vbNewLine, ex.Message), "TRANSYT-VISSIM", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' A refresh is raised after every discovery, failed or not, with this form as the
            ' source, so the views can show whatever the connector left in the model.
            Call Me.dataFile.RaiseRefresh(True, Me)
        End If


    End Sub

    Private Sub cmdExportSignalSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportSignalSettings.Click
        If Me.dataFileTransyt.VissimConnector IsNot Nothing Then

            ' The refresh is raised before the export runs, with no source form.
            Call Me.dataFile.RaiseRefresh(True, Nothing)

            VissimImporter.ExportSignalsToVissim(Me.dataFileTransyt)

        End If

    End Sub

    Private Sub cmdRunTRANSYT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRunTRANSYT.Click
        ' The run starts only when configureOptimisation returns True. That happens when the
        ' checks do not apply or the user accepts every warning.
        If Me.configureOptimisation Then
            Call CType(Global.App.Managers.AppManagers.MainForm, Global.TRANSYT_GUI.Forms.frmTRANSYT).RunCurrentFile()
            ' Runs after RunCurrentFile returns, reading the journey-time results that the run left in
            ' the model.
            Call messageCheck()
        End If

    End Sub

    ''' <summary>
    ''' Returns True at once when optimisation is disabled, or when it is hill-climb limited to
    ''' offsets only. Otherwise it gathers three lists: phases with minimum green 0, stages with
    ''' TRANSYT stage minimum 0, and controller streams with no intergreen set.
    ''' </summary>
    Private Function configureOptimisation() As Boolean
        Dim optimisationLevel As TransytResults.OptimisationLevelSetting.OptimisationLevel = Me.dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel.Value
        Dim optimisationType As TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType = Me.dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationType.Value

        If Not dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value Or (optimisationType = TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb And optimisationLevel = TransytResults.OptimisationLevelSetting.OptimisationLevel.OffsetsOnly) Then
            Return True
        Else
            'First check if minimum greens are set
            Dim zeroPhases As New App.Utilities.CommaSeparatedList(False)
            Dim zeroStages As New App.Utilities.CommaSeparatedList(False)
            For Each controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In Me.dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
                For Each phase As TRANSYTDataModel.TRANSYTData.SignalPhase In controllerStream.Phases.Phases
                    If phase.MinimumGreen.Value = 0 Then zeroPhases.Add(phase.UniqueID.Value)
                Next
                For Each stage As TRANSYTDataModel.TRANSYTData.ResultantStage In controllerStream.Stages.Stages
                    If stage.TRANSYTStageMinimum.Value = 0 Then
                        ' A stage is listed as "(stream-index)", for example "(3-2)" for stage 2
                        ' of controller stream 3.
                        zeroStages.Add(String.Format("({0}-{1})", controllerStream.UniqueID.Value, stage.Index.Value))
                    End If
                Next
            Next

            Dim zeroCSIntergreens As New App.Utilities.CommaSeparatedList(False)
            For Each controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
                Dim hasIGvalues As Boolean = False
                For Each intergreen As TRANSYTDataModel.TRANSYTData.IGelement In controllerStream.IntergreenMatrix.IGelements
                    ' An intergreen element counts as set when its value is anything other than
                    ' -1. A stream whose elements are all -1, or that has no elements, is listed.
                    If intergreen.Value.Value <> -1 Then hasIGvalues = True
                Next
                If Not hasIGvalues Then zeroCSIntergreens.Add(controllerStream.UniqueID.Value)
            Next

            ' The warnings are asked in turn: phases, then stages, then intergreens. A warning
            ' whose list is empty is skipped, answering Yes moves on to the next check, and the
            ' first No cancels the run.
            If zeroPhases.ToString <> "" AndAlso MsgBox(String.Format(Localisation.Translator.Translate("Phases ({0}) do not have a minimum green set.  This could lead to zero length stages.  Are you sure you wish to continue?"), zeroPhases.ToString), MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                Return False
            ElseIf zeroStages.ToString <> "" AndAlso MsgBox(String.Format(Localisation.Translator.Translate("Controller Stream, Stage ({0}) do not have a stage minimum set.  This could lead to zero length stages.  Are you sure you wish to continue?"), zeroStages.ToString), MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                Return False
            ElseIf zeroCSIntergreens.ToString <> "" AndAlso MsgBox(String.Format(Localisation.Translator.Translate("Controller Streams ({0}) do not have any phase intergreens set.  This could lead to zero length interstages.  Are you sure you wish to continue?"), zeroCSIntergreens.ToString), MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Each journey-time result item is checked separately, and every section found with a zero
    ''' gets its own warning box.
    ''' </summary>
    Private Sub messageCheck()
        For Each nodeResultItems As TransytResults.VissimJourneyTimeResultItem In Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings.VResults.VJourneyTimeResults.ResultItems

            'only worry if the multiplier is not 0
            If nodeResultItems.Multiplier.Value <> 0.0 Then
                Dim jtsName As String = nodeResultItems.Name.Value
                ' Every ':'-separated part of the result is tested. Example: "45.2:0:38" gives one
                ' warning for this section. An empty or non-numeric part counts as zero.
                Dim timeArray As Array = nodeResultItems.Result.Value.Split(":".ToCharArray)

                Dim zeroFound As Boolean = False
                For Each timeStr As String In timeArray
                    Dim timeValue As Double = 0
                    Double.TryParse(timeStr, timeValue)
                    If timeValue = 0 Then
                        zeroFound = True
                    End If
                Next

                If zeroFound Then
                    MessageBox.Show(String.Format("No vehicles were measured on Travel Time Section {0}.  Check that the modelled period is long enough for vehicles to complete this journey and that the travel time file has been configured correctly.", jtsName), "TRANSYT-VISSIM", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Changing tab rebinds the per-group editors and grid columns, and recounts every tab caption.
    ''' </summary>
    Private Sub tabResults_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabResults.SelectedIndexChanged
        Call setupResultItemGrid()
        Call populateTrabsysGrid()
    End Sub


End Class
End Namespace
