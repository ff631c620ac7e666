Imports System.Diagnostics
Imports System.Reflection
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

' The program's services and its settings file are shared, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window with the program's starter network (File > New) plus a link and a pedestrian
''' crossing, so that every data screen has an item to show.
''' </summary>
Public Class MainWindowFixture

    Public ReadOnly MainWindow As TRANSYT_GUI.Forms.frmTRANSYT
    Public ReadOnly File As DataFileTransyt

    Public Sub New()
        ProgramServices.Start()
        File = New DataFileTransyt(True)
        Dim network As Network = File.TransytData.Network
        Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of Link)(File, network.Links, True)
        Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of PedestrianCrossing)(File, network.PedestrianCrossings, True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(File, True)
        ' The program's one main window (closing it would leave the program's windows a closed parent).
        MainWindow = ProgramServices.MainWindow()
        App.Common.AppState.FileManager.SetCurrentFile(File, True, True)
        Application.DoEvents()
    End Sub
End Class

''' <summary>
''' Each data screen opens from the main window on the file, and an edit typed into one of its
''' bound fields (or pasted into its grid) reaches the data file.
''' </summary>
Public Class DataScreenTests
    Implements IClassFixture(Of MainWindowFixture)

    Private ReadOnly _main As TRANSYT_GUI.Forms.frmTRANSYT
    Private ReadOnly _file As DataFileTransyt
    Private ReadOnly _network As Network

    Public Sub New(ByVal fixture As MainWindowFixture)
        _main = fixture.MainWindow
        _file = fixture.File
        _network = _file.TransytData.Network
    End Sub

#Region "Helpers"

    ''' <summary>A toolbar button or menu item of the main window, by name (some are protected).</summary>
    Private Function MainItem(ByVal name As String) As ToolStripItem
        Dim type As Type = _main.GetType()
        While type IsNot Nothing
            Dim member As PropertyInfo = type.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If member IsNot Nothing Then Return CType(member.GetValue(_main), ToolStripItem)
            type = type.BaseType
        End While
        Throw New ArgumentException(name)
    End Function

    ''' <summary>Clicks a main window item and returns the newest window of the type for the file.</summary>
    Private Function Open(Of T As Form)(ByVal itemName As String) As T
        MainItem(itemName).PerformClick()
        Application.DoEvents()
        Return OpenWindow(Of T)()
    End Function

    Private Function OpenWindow(Of T As Form)() As T
        Return App.Managers.AppManagers.WindowManagerManager.GetWindowManager(_file).windows.OfType(Of T)().Last()
    End Function

    Friend Shared Iterator Function Fields(ByVal container As System.Windows.Forms.Control) As IEnumerable(Of FrameworkGui.Controls.XmlFields.XMLControl)
        For Each child As System.Windows.Forms.Control In container.Controls
            If TypeOf child Is FrameworkGui.Controls.XmlFields.XMLControl Then
                Yield CType(child, FrameworkGui.Controls.XmlFields.XMLControl)
            Else
                For Each field In Fields(child)
                    Yield field
                Next
            End If
        Next
    End Function

    ''' <summary>Types into the text field with the Tag path, as the user does, and leaves it.</summary>
    Friend Shared Sub TypeInto(ByVal screen As Form, ByVal tag As String, ByVal text As String)
        TypeInto(Fields(screen).Single(Function(field) tag.Equals(field.Tag)), text)
    End Sub

    Private Shared Sub TypeInto(ByVal field As FrameworkGui.Controls.XmlFields.XMLControl, ByVal text As String)
        Dim box As FrameworkGui.Controls.XmlFields.XMLTextbox = CType(field, FrameworkGui.Controls.XmlFields.XMLTextbox)
        Assert.NotNull(box.Validator)
        Assert.True(box.InputBox.Enabled)
        box.InputBox.Text = text
        Assert.True(box.ValidateValue())
    End Sub

    ''' <summary>The text field of the data editor that shows the data item.</summary>
    Private Shared Function FieldOf(ByVal screen As Form, ByVal item As Core.IHierarchyNode) As FrameworkGui.Controls.XmlFields.XMLControl
        Return Fields(screen).Single(Function(field) field.Validator IsNot Nothing AndAlso field.Validator.DataItem Is item)
    End Function

    ''' <summary>Pastes text into a grid cell, at the column with the heading and the row.</summary>
    Private Shared Sub PasteInto(ByVal grid As FrameworkGui.Controls.DataGrid.DataGrid, ByVal heading As String, ByVal row As Integer, ByVal text As String)
        Dim view As DataGridView = grid.Controls.OfType(Of DataGridView)().Single()
        ' The grid shows a new state on its refresh timer's tick.
        Dim waited As Stopwatch = Stopwatch.StartNew()
        While view.Columns.Count = 0 AndAlso waited.ElapsedMilliseconds < 5000
            Application.DoEvents()
        End While
        Dim headings As List(Of String) = view.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToList()
        Assert.True(headings.Contains(heading), heading & " not in " & String.Join("|", headings) & " rows " & view.Rows.Count)
        Dim column As Integer = headings.IndexOf(heading)
        grid.PasteFromText(text, True, column, row)
    End Sub

    ''' <summary>A left-button release on a main window toolbar button, as the mouse gives it.</summary>
    Private Sub LeftClick(ByVal itemName As String)
        Dim item As ToolStripItem = MainItem(itemName)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        GetType(ToolStripItem).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(item, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>The intergreen from one phase to another in the first controller stream.</summary>
    Private Function Intergreen(ByVal fromPhase As String, ByVal toPhase As String) As IGelement
        Return _network.ControllerStreams.ControllerStreams.First().IntergreenMatrix.IGelements.Single(Function(element) element.FromPhase.Value = fromPhase AndAlso element.ToPhase.Value = toPhase)
    End Function

    ''' <summary>The first controller stream, made the file's selected item.</summary>
    Private Function SelectFirstControllerStream() As ControllerStream
        Dim controllerStream As ControllerStream = _network.ControllerStreams.ControllerStreams.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, controllerStream)
        Application.DoEvents()
        Return controllerStream
    End Function

    ''' <summary>The first traffic stream, made the file's selected item.</summary>
    Private Function SelectFirstStream() As TrafficStream
        Dim stream As TrafficStream = _network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, stream)
        Application.DoEvents()
        Return stream
    End Function

#End Region

    <Fact>
    Public Sub MainData()
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmMainData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmMainData)("cmdCommonData")
        TypeInto(screen, "*/FileDescription/Title", "Town centre")
        Assert.Equal("Town centre", _file.TransytData.FileDescription.Title.Value)
    End Sub

    <Fact>
    Public Sub ControllerStreamData()
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData)("cmdSignalsData")
        TypeInto(screen, "LIST:CONTROLLERSTREAM/Name", "High St junction")
        Assert.Contains(_network.ControllerStreams.ControllerStreams, Function(stream) stream.Name.Value = "High St junction")
    End Sub

    <Fact>
    Public Sub LinkData()
        Dim link As Link = _network.Links.Links.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, link)
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmLinkData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmLinkData)("cmdLinksData")
        TypeInto(screen, "LIST:LINK/Name", "Station Rd")
        Assert.Equal("Station Rd", link.Name.Value)
    End Sub

    <Fact>
    Public Sub PedestrianData()
        Dim crossing As PedestrianCrossing = _network.PedestrianCrossings.PedestrianCrossings.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, crossing)
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmPedestrianData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)("cmdPedcrossingData")
        TypeInto(screen, "LIST:LINK/Name", "School crossing")
        Assert.Equal("School crossing", crossing.Name.Value)
        ' The Side 2 tab's saturation flow (in the file's flow unit) and share of pedestrians under 18.
        Dim side As Side = crossing.Sides.ElementAt(1)
        TypeInto(screen, "LIST:LINK/Side[ID='2']/SaturationFlow", "1500")
        TypeInto(screen, "LIST:LINK/Side[ID='2']/PedestrianUnder18s", "20")
        Assert.Equal(_file.UnitManager.FlowPcu.ToBaseValue(side.SaturationFlow, _file, 1500), side.SaturationFlow.Value.hour, 3)
        Assert.Equal(20.0, side.PedestrianUnder18s.Value)
    End Sub

    <Fact>
    Public Sub PedestrianDataAddsConnectorsListedOnItsConnectorsTab()
        _file.SelectedItems.SetActiveDataNode(Nothing, _network.PedestrianCrossings.PedestrianCrossings.First())
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmPedestrianData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)("cmdPedcrossingData")
        screen.tabControlMain.SelectedTab = screen.tabConnectors
        Dim connectors = _network.PedestrianCrossingConnectors.PedestrianCrossingConnectors
        Dim count As Integer = connectors.Count

        ' Two clicks: each new connector takes the next index.
        screen.btnAddConnector.PerformClick()
        screen.btnAddConnector.PerformClick()

        Assert.Equal(count + 2, connectors.Count)
        Dim view As DataGridView = screen.dgvConnectors.Controls.OfType(Of DataGridView)().Single()
        WaitForRows(view)
        Assert.Equal(count + 2, view.Rows.Count)
    End Sub

    <Fact>
    Public Sub PedestrianDataDropDownListShowsItsRowsAndTakesAClickedRow()
        Dim crossing As PedestrianCrossing = _network.PedestrianCrossings.PedestrianCrossings.First()
        Dim side As Side = crossing.Sides.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, crossing)
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmPedestrianData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)("cmdPedcrossingData")
        screen.tabControlMain.SelectedTab = screen.tabSide1
        Application.DoEvents()
        Dim combo As ComboBox = CType(Fields(screen).Single(Function(field) "LIST:LINK/Side[ID='1']/PedestrianCrossingStyle".Equals(field.Tag)), FrameworkGui.Controls.XmlFields.XMLDropdown)._combo
        ' Mono draws the open list's rows ItemHeight high and leaves out a name that does not fit its row.
        Assert.True(combo.ItemHeight >= combo.Font.Height, combo.ItemHeight & " px rows for a " & combo.Font.Height & " px font")

        ' Island clicked in the open list, as the mouse releases it there.
        Assert.NotEqual(TransytResults.PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island, side.PedestrianCrossingStyle.Value)
        combo.DroppedDown = True
        Dim list As System.Windows.Forms.Control = CType(GetType(ComboBox).GetField("listbox_ctrl", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(combo), System.Windows.Forms.Control)
        Dim row As Integer = combo.Items.IndexOf("Island")
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 5, row * combo.ItemHeight + combo.ItemHeight \ 2, 0)
        GetType(System.Windows.Forms.Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {args})
        Application.DoEvents()
        Assert.False(combo.DroppedDown)
        Assert.Equal(TransytResults.PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island, side.PedestrianCrossingStyle.Value)
    End Sub

    <Fact>
    Public Sub LeftBarButtonsBringTheirOpenScreensForward()
        Dim screens As New Dictionary(Of String, Type) From {
            {"cmdCommonData", GetType(TRANSYT_GUI.Forms.DataEntry.frmMainData)}, {"cmdOdmatrixData", GetType(TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)},
            {"cmdTrafficstreamsData", GetType(TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData)}, {"cmdLinksData", GetType(TRANSYT_GUI.Forms.DataEntry.frmLinkData)},
            {"cmdPedcrossingData", GetType(TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)}, {"cmdSignalsData", GetType(TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData)}}
        ' Each data screen opened in turn, each over the last.
        For Each button As String In screens.Keys
            MainItem(button).PerformClick()
            Application.DoEvents()
        Next
        ' Each button again, the first first: its screen, behind the others, comes to the front and
        ' shows the item it showed.
        For Each button As String In screens.Keys
            Dim screen As Form = FrameworkGui.Forms.frmTemplateMDIChild.FindOpenForm(_file, screens(button))
            Dim title As String = screen.Text
            MainItem(button).PerformClick()
            Application.DoEvents()
            Assert.Same(screen, _main.ActiveMdiChild)
            Assert.Equal(title, screen.Text)
        Next
    End Sub

    ''' <summary>
    ''' The toolbar's labelled run and report buttons are tall enough for their image and label and lie above the set
    ''' row, and the screens' area starts under that row.
    ''' </summary>
    <Fact>
    Public Sub ToolbarLabelsLieAboveTheSetRow()
        Dim setRow = CType(GetType(FrameworkGui.Forms.frmMain).GetProperty("pnlAnalysisSets", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_main), Panel)
        Dim setRowTop As Integer = setRow.PointToScreen(System.Drawing.Point.Empty).Y
        For Each button As ToolStripItem In {_main.cmdRunModelEvaluationTRANSYT, _main.cmdRunModelFullTRANSYT, _main.cmdConfigureReport}
            Assert.True(button.Height >= button.GetPreferredSize(System.Drawing.Size.Empty).Height, button.Text)
            Assert.True(button.Owner.PointToScreen(New System.Drawing.Point(0, button.Bounds.Bottom)).Y <= setRowTop, button.Text)
        Next
        Dim screensArea As MdiClient = _main.Controls.OfType(Of MdiClient)().Single()
        Assert.True(screensArea.PointToScreen(System.Drawing.Point.Empty).Y >= setRowTop + setRow.Height)
    End Sub

    ''' <summary>
    ''' A repaint of part of a set box, as a menu closing over it gives, leaves the set's name standing in the rest of it.
    ''' </summary>
    <Fact>
    Public Sub SetBoxKeepsItsNameThroughARepaintOfPartOfIt()
        Dim box = CType(GetType(FrameworkGui.Forms.frmMain).GetProperty("ctlAnalysisSets", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_main), FrameworkGui.Controls.ColourComboBox)
        box.Refresh()
        box.Invalidate(New System.Drawing.Rectangle(box.Width \ 2, 0, box.Width - box.Width \ 2, box.Height))
        box.Update()
        Using shot As New System.Drawing.Bitmap(box.Width \ 2, box.Height)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(shot)
                g.CopyFromScreen(box.PointToScreen(System.Drawing.Point.Empty), System.Drawing.Point.Empty, shot.Size)
            End Using
            ' The name's black text in the box's left half, which the repaint did not cover.
            Assert.True(Enumerable.Range(0, shot.Width * shot.Height).Any(Function(i) shot.GetPixel(i Mod shot.Width, i \ shot.Width).GetBrightness() < 0.2))
        End Using
    End Sub

    <Fact>
    Public Sub TrafficStreamData()
        Dim stream As TrafficStream = _network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, stream)
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData)("cmdTrafficstreamsData")
        TypeInto(screen, "LIST:TRAFFICSTREAM/Name", "Northbound")
        Assert.Equal("Northbound", stream.Name.Value)
    End Sub

    <Fact>
    Public Sub OdMatrixData()
        Dim screen = Open(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)("cmdOdmatrixData")
        TypeInto(screen, "LIST:ODMATRIX/Name", "Morning peak")
        Assert.Contains(_network.ODMatrices.ODMatrixs, Function(matrix) matrix.Name.Value = "Morning peak")
    End Sub

    <Fact>
    Public Sub MainDataTakesAGoodValueAfterARefusedOne()
        Dim screen As TRANSYT_GUI.Forms.DataEntry.frmMainData = Open(Of TRANSYT_GUI.Forms.DataEntry.frmMainData)("cmdCommonData")
        Dim period = _network.NetworkOptions.NetworkTimings.ModelledTimePeriod
        Dim box As TextBox = CType(FieldOf(screen, period), FrameworkGui.Controls.XmlFields.XMLTextbox).InputBox
        ' The refusal shows a message box; a fault would show the program's error window, which
        ' Application.ThreadException feeds.
        Dim windows As New List(Of String)
        Dim faults As New List(Of Exception)
        Dim onFault As System.Threading.ThreadExceptionEventHandler = Sub(sender, e) faults.Add(e.Exception)
        AddHandler Application.ThreadException, onFault
        Try
            Using answer As New Timer() With {.Interval = 200}
                AddHandler answer.Tick, Sub()
                                            For Each window As Form In Application.OpenForms.Cast(Of Form)().Where(Function(form) form.GetType().Name.Contains("MessageBox") OrElse TypeOf form Is FrameworkGui.Forms.frmErrorLog).ToList()
                                                windows.Add(window.GetType().Name)
                                                window.Close()
                                            Next
                                        End Sub
                answer.Start()
                box.Focus()
                For Each text As String In {"2000", "50"}
                    box.Text = text
                    ' Tab, as the key reaches the box's form.
                    GetType(System.Windows.Forms.Control).GetMethod("ProcessDialogKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {Keys.Tab})
                    Application.DoEvents()
                Next
            End Using
            Assert.Equal({"MessageBoxForm"}, windows)
            Assert.Empty(faults)
            Assert.Equal(50, CInt(period.Value))
        Finally
            RemoveHandler Application.ThreadException, onFault
            period.Value = 60
        End Try
    End Sub

    <Fact>
    Public Sub FuelParameters()
        ' With the program's debug flag, whose grids mark the cells the schema hides outside debug.
        App.Common.AppState.DebugMode = True
        Try
            Dim screen As TRANSYT_GUI.Forms.DataEntry.frmFuelParameters = Open(Of TRANSYT_GUI.Forms.DataEntry.frmFuelParameters)("mnuFuelConsumption")
            Dim enable As FrameworkGui.Controls.XmlFields.XmlCheckboxField = CType(Fields(screen).Single(Function(field) "*/Options/ModelAndResults/EnableFuelConsumption".Equals(field.Tag)), FrameworkGui.Controls.XmlFields.XmlCheckboxField)
            Dim before As Boolean = _file.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value
            enable._check.Checked = Not enable._check.Checked
            ' The screen's grids show the change on their refresh.
            Application.DoEvents()
            Assert.NotEqual(before, _file.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value)
        Finally
            App.Common.AppState.DebugMode = False
        End Try
    End Sub

    <Fact>
    Public Sub IntergreenMatrix()
        SelectFirstControllerStream()
        Dim screen As TRANSYT_GUI.Forms.frmIntergreenMatrix = Open(Of TRANSYT_GUI.Forms.frmIntergreenMatrix)("cmdIntergreenMatrix")
        Dim row As Integer = _network.ControllerStreams.ControllerStreams.First().IntergreenMatrix.IGelements.IndexOf(Intergreen("A", "B"))
        PasteInto(screen.dgvMatrix, Intergreen("A", "B").Value.Schema.DisplayName, row, "7")
        Assert.Equal(7, CInt(Intergreen("A", "B").Value.Value))
    End Sub

    <Fact>
    Public Sub PhaseTimingsAndStageSequenceDiagramsShowTheControllerStream()
        ' Both diagrams only draw: they have no field to edit.
        Dim name As String = SelectFirstControllerStream().Name.Value
        Assert.Contains(name, Open(Of TRANSYT_GUI.Forms.frmPhaseTimingsDiagram)("cmdPhaseTimings").Text)
        Assert.Contains(name, Open(Of TRANSYT_GUI.Forms.StageSequenceDiagram.frmStageSequenceDiagram)("cmdStageSequence").Text)
    End Sub

    <Fact>
    Public Sub DataEditor()
        Dim stream As TrafficStream = SelectFirstStream()
        LeftClick("cmdDataEditor")
        TypeInto(FieldOf(OpenWindow(Of FrameworkGui.Forms.frmDataEditor)(), stream.Description), "Bus gate")
        Assert.Equal("Bus gate", stream.Description.Value)
    End Sub

    <Fact>
    Public Sub DataOutlineSelectsTheItemTheEditorShows()
        Dim outline As FrameworkGui.Forms.frmDataOutline = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(_file).windows.OfType(Of FrameworkGui.Forms.frmDataOutline)().LastOrDefault()
        If outline Is Nothing Then outline = Open(Of FrameworkGui.Forms.frmDataOutline)("cmdDataOutline")
        LeftClick("cmdDataEditor")
        Dim controllerStream As ControllerStream = _network.ControllerStreams.ControllerStreams.First()
        outline.tvMain.SelectedNode = FindNode(outline.tvMain.Nodes, controllerStream)
        Application.DoEvents()
        TypeInto(FieldOf(OpenWindow(Of FrameworkGui.Forms.frmDataEditor)(), controllerStream.Description), "Outline edit")
        Assert.Equal("Outline edit", controllerStream.Description.Value)
    End Sub

    ''' <summary>The outline node of the item, opening branches down to it.</summary>
    Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal item As Object) As TreeNode
        For Each node As TreeNode In nodes
            If node.Tag Is item Then Return node
            If node.Level >= 3 Then Continue For
            node.Expand()
            Dim found As TreeNode = FindNode(node.Nodes, item)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub DataGrid()
        Dim stream As TrafficStream = SelectFirstStream()
        LeftClick("cmdDataGrid")
        Dim grid As FrameworkGui.Forms.DataGrid.frmDataGrid = OpenWindow(Of FrameworkGui.Forms.DataGrid.frmDataGrid)()
        PasteInto(grid._dataGrid, stream.Description.Schema.DisplayName, 0, "Grid edit")
        Assert.Contains(_network.GetAllTrafficStreams(), Function(anyStream) anyStream.Description.Value = "Grid edit")
    End Sub

    <Fact>
    Public Sub GlossaryFollowsTheActiveField()
        ' The glossary first asks whether to follow the data editor; the box is answered by closing it.
        Dim glossary As FrameworkGui.Forms.frmGlossary
        Using answer As New Timer() With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        For Each window As Form In Application.OpenForms.OfType(Of FrameworkGui.Forms.frmSuppressableDialogueBox)().ToList()
                                            window.Close()
                                        Next
                                    End Sub
            answer.Start()
            glossary = Open(Of FrameworkGui.Forms.frmGlossary)("cmdGlossary")
        End Using
        ' A field taking focus makes it the file's active field; the glossary rewrites its page for each.
        _file.SelectedItems.SetActiveDataField(Nothing, _file.TransytData.FileDescription.Title)
        _file.SelectedItems.SetActiveDataField(Nothing, _network.NetworkOptions.NetworkTimings.ModelledTimePeriod)
        Application.DoEvents()
        Assert.False(glossary.IsDisposed)
    End Sub

    <Fact>
    Public Sub DataFieldFinderOpensTheFoundFieldInTheEditor()
        Dim finder As FrameworkGui.Forms.frmDataFieldFinder = Open(Of FrameworkGui.Forms.frmDataFieldFinder)("mnuHelpDataFieldFinder")
        finder.txtSearch.Text = "Title"
        finder.lstResults.SelectedIndex = 0
        GetType(System.Windows.Forms.Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(finder.lstResults, {EventArgs.Empty})
        Application.DoEvents()
        TypeInto(FieldOf(OpenWindow(Of FrameworkGui.Forms.frmDataEditor)(), _file.TransytData.FileDescription.Title), "Found")
        Assert.Equal("Found", _file.TransytData.FileDescription.Title.Value)
    End Sub

    <Fact>
    Public Sub TaskListShowsAValueOutOfRange()
        _network.NetworkOptions.NetworkTimings.ModelledTimePeriod.Value = 2000
        Try
            Dim tasks As FrameworkGui.Forms.frmTaskList = Open(Of FrameworkGui.Forms.frmTaskList)("cmdTaskList")
            tasks.btnValidate.PerformClick()
            Assert.Contains(tasks.lstIssues.Items.Cast(Of ListViewItem)(), Function(row) row.SubItems(3).Text.Contains("2000"))
        Finally
            _network.NetworkOptions.NetworkTimings.ModelledTimePeriod.Value = 60
        End Try
    End Sub

    <Fact>
    Public Sub MirrorFileSwapsTheDrivingSide()
        Dim side = _file.TransytData.FileDescription.DrivingSide.Value
        Dim bend As String = _network.Arms.Arms.First().Netcon.Bends.Bends(0).Position.Value.ToString()
        MainItem("mnuMirrorFile").PerformClick()
        Assert.NotEqual(side, _file.TransytData.FileDescription.DrivingSide.Value)
        Assert.NotEqual(bend, _network.Arms.Arms.First().Netcon.Bends.Bends(0).Position.Value.ToString())
    End Sub

    <Fact>
    Public Sub MergeFileAddsTheOtherFilesArms()
        ' The menu refuses in demo mode; the merge window is used as the menu opens it, with the
        ' file its template dialogue would read already read.
        Dim arms As Integer = _network.Arms.Arms.Count
        Dim merge As New TRANSYT_GUI.Forms.frmFileMerge(_file)
        merge.MdiParent = Nothing
        GetType(TRANSYT_GUI.Forms.frmFileMerge).GetField("_transytDataFile", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(merge, New DataFileTransyt(True))
        For Each prefix As TextBox In {merge.txtControllerPrefix, merge.txtTrafficnodePrefix, merge.txtLinkPrefix, merge.txtArmPrefix, merge.txtRoutePrefix, merge.txtOdmatrixPrefix, merge.txtWamatrixPrefix, merge.txtCrossingPrefix, merge.txtTjunctionPrefix, merge.txtRoundaboutPrefix, merge.txtCrossroadPrefix}
            prefix.Text = "M"
        Next
        ' The window is not shown (showing it asks for the file), so its button is pressed as a click does.
        ' It ends with a message, which is answered.
        Using answer As New Timer() With {.Interval = 200}
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(form) form.GetType().Name.Contains("MessageBox")).ToList().ForEach(Sub(box) box.Close())
            answer.Start()
            GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(merge.cmdOK, {EventArgs.Empty})
        End Using
        Assert.Equal(2 * arms, _network.Arms.Arms.Count)
    End Sub

    <Fact>
    Public Sub SignalsLogForgetsTheMovementOfARowThatIsUnticked()
        Dim movements = _file.TransytData.Options.LaneSimulationOptions.FlowSamplingMovements
        Dim stream As TrafficStream = _network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        movements.ValueCsv = New List(Of String) From {CType(stream, Core.IUniquelyIdentified).UniqueID.Value}
        ' Opened as the simulation window's Signals log button opens it; the saved movement ticks row 1.
        Dim window = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(_file, GetType(TRANSYT_GUI.Forms.frmSignalsCheck), True, True, True), TRANSYT_GUI.Forms.frmSignalsCheck)
        Try
            Assert.True(window.chkTs1.Checked)
            ' The box does not tick itself; its click handler unticks it, as a click does.
            GetType(CheckBox).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window.chkTs1, {EventArgs.Empty})
            Assert.False(window.chkTs1.Checked)
            Assert.Empty(movements.ValueCsv)
        Finally
            window.Close()
            movements.ValueCsv = New List(Of String)
        End Try
    End Sub

    <Fact>
    Public Sub OdMatrixAssignsFlowsFromTheLocalMatrixToItsPaths()
        Dim matrix As ODMatrix = _network.ODMatrices.ODMatrixs.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, matrix)
        matrix.AllocationMode.Value = MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode.UserEquilibrium
        For Each element As ODMatrixFlowMatrixFlowelement In matrix.FlowMatrix.Flowelements
            If element.FromLocation.Value <> element.ToLocation.Value Then element.FlowsAndResultss(1).NormalFlow.Value = New Cpdm.Units.FlowValue(300, Cpdm.Units.Kind.Hours)
        Next
        Dim screen = Open(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)("cmdOdmatrixData")
        ' In demo mode the file's refresh at the end randomises path flows; the costs the assignment
        ' writes with the flows onto each path stay.
        For Each path As ODMatrixPathsPath In matrix.Paths.Paths
            path.FlowsAndResultss(1).NormalCalculatedCost.Value = 0
        Next
        Dim paths As List(Of ODMatrixPathsPath) = matrix.Paths.Paths.ToList()
        Dim messages As New List(Of String)
        Using answer As New Timer() With {.Interval = 200}
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(form) form.GetType().Name.Contains("MessageBox")).ToList().ForEach(Sub(box)
                                                                                                                                                                    messages.Add(String.Join(" ", box.Controls.Cast(Of System.Windows.Forms.Control)().Select(Function(c) c.Text)))
                                                                                                                                                                    box.Close()
                                                                                                                                                                End Sub)
            answer.Start()
            GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(screen.UECalculate, {EventArgs.Empty})
        End Using
        Assert.Empty(messages)
        Assert.Equal({"1>2", "2>1"}, matrix.Paths.Paths.Select(Function(path) path.FromLocation.Value & ">" & path.ToLocation.Value).OrderBy(Function(pair) pair))
        Assert.All(matrix.Paths.Paths, Sub(path) Assert.True(path.FlowsAndResultss(1).NormalCalculatedCost.Value > 0))
        ' The paths the assignment holds, with their settings, are the matrix's paths after its refresh.
        Assert.Equal(paths, matrix.Paths.Paths)
    End Sub

    <Fact>
    Public Sub OdResultantFlowsShowTheirTotals()
        Dim screen = Open(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)("cmdOdmatrixData")
        screen.TabFlows.SelectedTab = screen.tabOutput
        Dim grid As DataGridView = screen.dmFlowResultant.Controls.OfType(Of DataGridView)().Single()
        WaitForRows(grid)
        Dim rows As List(Of List(Of String)) = grid.Rows.Cast(Of DataGridViewRow)().Select(Function(row) row.Cells.Cast(Of DataGridViewCell)().Select(Function(cell) CStr(cell.FormattedValue)).ToList()).ToList()
        ' A flow reads "12 (3)"; the corner adds up every flow.
        Dim flows = rows.Skip(1).Take(rows.Count - 2).SelectMany(Function(row) row.Skip(1).Take(row.Count - 2))
        Assert.Equal("Total", rows.Last().First())
        Assert.Equal(flows.Sum(Function(flow) CInt(flow.Split(" "c)(0))), CInt(rows.Last().Last()))
    End Sub

    <Fact>
    Public Sub OdPathsTabOpensAgainWithItsPaths()
        Dim screen = Open(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)("cmdOdmatrixData")
        Dim view As DataGridView = screen.dgvPaths.Controls.OfType(Of DataGridView)().Single()
        For visit As Integer = 1 To 3
            screen.TabFlows.SelectedTab = screen.tabPaths
            ' The grid shows its paths on its refresh timer's tick.
            Dim waited As Stopwatch = Stopwatch.StartNew()
            While view.Rows.Count = 0 AndAlso waited.ElapsedMilliseconds < 5000
                Application.DoEvents()
            End While
            Assert.Equal(_network.ODMatrices.ODMatrixs.First().Paths.Paths.Count, view.Rows.Count)
            screen.TabFlows.SelectedTab = screen.tabLocations
            Application.DoEvents()
        Next
    End Sub

    <Fact>
    Public Sub LinkTimingsGrid()
        ' Nothing in the main window opens this grid; it is opened as the main window opens the
        ' other controller stream screens.
        ' Green starts are typed in only while the stream's timings are phase based.
        SelectFirstControllerStream().Advanced.SignalsManipulationMode.Value = BendContracts.ManipulationMode.ManipulationModeValue.PhaseBased
        Dim screen = CType(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(_file, GetType(TRANSYT_GUI.Forms.frmLinkTimingsGrid), True, True, True), TRANSYT_GUI.Forms.frmLinkTimingsGrid)
        PasteInto(screen.dgvTimings, "StartTime", 0, "11")
        Assert.Contains(_network.ControllerStreams.ControllerStreams.First().getGreenPeriodsObj(), Function(period) period.StartTime.Value = 11)
    End Sub

    ''' <summary>The OD screen's Entry Flows grid, once the tab has filled it.</summary>
    Private Function OdEntryFlows() As App.MatrixView.Matrix_Control
        Dim screen = Open(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)("cmdOdmatrixData")
        screen.TabFlows.SelectedTab = screen.tabInput
        WaitForRows(screen.dmFlowEntry.Controls.OfType(Of DataGridView)().Single())
        Return screen.dmFlowEntry
    End Function

    ''' <summary>The OD screen's tabs fill their grids when they refresh.</summary>
    Private Shared Sub WaitForRows(ByVal view As DataGridView)
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
        Loop While view.Rows.Count = 0 AndAlso waited.ElapsedMilliseconds < 5000
    End Sub

    <Fact>
    Public Sub OdEntryFlowsKeepTheirRowsThroughARefusedValue()
        Dim view As DataGridView = OdEntryFlows().Controls.OfType(Of DataGridView)().Single()
        Dim rows As Integer = view.Rows.Count
        Dim cell As DataGridViewCell = view.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(row) row.Cells.Cast(Of DataGridViewCell)()).First(Function(c) TypeOf c.Tag Is CellFormatting.ValidatedCellFormatter AndAlso Not c.ReadOnly)
        Dim place As System.Drawing.Rectangle = view.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, False)
        Dim mouseMove As MethodInfo = GetType(System.Windows.Forms.Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The refusal shows a message box; a fault would show the program's error window.
        Dim windows As New List(Of String)
        Dim faults As New List(Of Exception)
        Dim onFault As System.Threading.ThreadExceptionEventHandler = Sub(sender, e) faults.Add(e.Exception)
        AddHandler Application.ThreadException, onFault
        Try
            Using answer As New Timer() With {.Interval = 200}
                AddHandler answer.Tick, Sub()
                                            For Each window As Form In Application.OpenForms.Cast(Of Form)().Where(Function(form) form.GetType().Name.Contains("MessageBox")).ToList()
                                                windows.Add(window.GetType().Name)
                                                window.Close()
                                            Next
                                        End Sub
                answer.Start()
                ' With the mouse over the cell, abc is typed into it and Tab pressed, as the key reaches the grid.
                mouseMove.Invoke(view, {New MouseEventArgs(MouseButtons.None, 0, place.X + 2, place.Y + 2, 0)})
                view.Focus()
                view.CurrentCell = cell
                view.BeginEdit(True)
                view.EditingControl.Text = "abc"
                GetType(System.Windows.Forms.Control).GetMethod("ProcessDialogKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view.EditingControl, {Keys.Tab})
                Application.DoEvents()
                ' The mouse then moves off the cell.
                mouseMove.Invoke(view, {New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0)})
                Application.DoEvents()
            End Using
            Assert.Equal({"MessageBoxForm"}, windows)
            Assert.Empty(faults)
            Assert.True(view.Visible)
            Assert.Equal(rows, view.Rows.Count)
        Finally
            RemoveHandler Application.ThreadException, onFault
            view.CancelEdit()
        End Try
    End Sub

    <Fact>
    Public Sub OdEntryFlowsKeepTheirRowOrderThroughAnEdit()
        Dim grid As App.MatrixView.Matrix_Control = OdEntryFlows()
        ' The edit rebuilds the grid, and Copy reads it after the rebuild.
        grid.PasteFromText("7", True, 2, 1)
        Dim rows As List(Of String()) = grid.Copy.Split({vbCrLf}, StringSplitOptions.None).Select(Function(row) row.Split(CChar(vbTab))).ToList()
        ' The header row lists the locations across, first; the rows below list them in the same order, then the total.
        Dim locations As Integer = rows.Count - 2
        Assert.Equal(rows(0).Skip(1).Take(locations), rows.Skip(1).Take(locations).Select(Function(row) row(0)))
    End Sub

    <Fact>
    Public Sub OdEntryFlowsShowEachOriginsAndDestinationsTotalInEachTab()
        ' Bus and tram flows, so that their tabs show.
        For Each element As ODMatrixFlowMatrixFlowelement In _network.ODMatrices.ODMatrixs.First().FlowMatrix.Flowelements
            For Each flows In element.FlowsAndResultss
                flows.BusFlow.Value = New Cpdm.Units.FlowValue(60, Cpdm.Units.Kind.Hours)
                flows.TramFlow.Value = New Cpdm.Units.FlowValue(120, Cpdm.Units.Kind.Hours)
            Next
        Next
        Dim grid As App.MatrixView.Matrix_Control = OdEntryFlows()
        Dim screen = CType(grid.FindForm(), TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)
        ' The normal traffic type's tab comes first.
        For Each tab As TabPage In {screen.tabControlFlows.TabPages(0), screen.tabFlowsBuses, screen.tabFlowsTrams}
            screen.tabControlFlows.SelectedTab = tab
            Assert.Same(tab, screen.tabControlFlows.SelectedTab)
            ' A typed flow (in the screen's units) rebuilds the grid.
            grid.PasteFromText("7", True, 2, 1)
            Dim rows As List(Of String()) = grid.Copy.Split({vbCrLf}, StringSplitOptions.None).Select(Function(row) row.Split(CChar(vbTab))).ToList()
            Dim locations As Integer = rows.Count - 2
            Dim flow = Function(origin As Integer, destination As Integer) CDbl(rows(origin)(destination))
            For place As Integer = 1 To locations
                Assert.Equal(Enumerable.Range(1, locations).Sum(Function(destination) flow(place, destination)), CDbl(rows(place)(locations + 1)), 1)
                Assert.Equal(Enumerable.Range(1, locations).Sum(Function(origin) flow(origin, place)), CDbl(rows(locations + 1)(place)), 1)
            Next
            Assert.Equal(7, flow(1, 2))
            Assert.Equal(Enumerable.Range(1, locations).Sum(Function(place) CDbl(rows(place)(locations + 1))), CDbl(rows(locations + 1)(locations + 1)), 1)
        Next
    End Sub

    <Fact>
    Public Sub FieldLabelShowsTheColourItIsGiven()
        Using field As New FrameworkGui.Controls.XmlFields.XMLTextbox
            field.ControlForeColor = Drawing.Color.DarkBlue
            Assert.Equal(Drawing.Color.DarkBlue, field._label.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub FieldShowsTheBackColourItIsGiven()
        Using field As New FrameworkGui.Controls.XmlFields.XMLTextbox
            field.ControlBackColor = Drawing.Color.LightYellow
            Assert.Equal(Drawing.Color.LightYellow, field.BackColor)
        End Using
    End Sub

End Class
