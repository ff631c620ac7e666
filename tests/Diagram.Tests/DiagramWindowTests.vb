Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports TRANSYTNetcon.Netcon

' The GL control and the windows share one X display and the program's services, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window with the program's starter network (File > New), and the diagram window its
''' Diagram button opens on it.
''' </summary>
Public Class DiagramWindowFixture
    Implements IDisposable

    Public ReadOnly MainWindow As TRANSYT_GUI.Forms.frmTRANSYT
    Public ReadOnly File As DataFileTransyt
    Public ReadOnly Diagram As frmNetcon

    Public Sub New()
        ProgramServices.Start()
        ' A user who has run the program before: no welcome wizard, no usage question.
        App.Startup.AppState.settings.ShowWelcomeScreen = False
        App.Startup.AppState.settings.UsageTrackingRunCount = -1
        MainWindow = New TRANSYT_GUI.Forms.frmTRANSYT()
        File = New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(File, True)
        MainWindow.Show()
        Application.DoEvents()
        MainWindow.cmdNetcon.PerformClick()
        Application.DoEvents()
        Diagram = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(File).windows.OfType(Of frmNetcon)().Single()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MainWindow.Close()
    End Sub
End Class

''' <summary>
''' The diagram window draws the network in OpenGL; its editor modes add to the data file, and its
''' export writes the drawing to SVG and DXF through GL feedback (called behind the demo gate).
''' </summary>
Public Class DiagramWindowTests
    Implements IClassFixture(Of DiagramWindowFixture)

    Private ReadOnly _window As DiagramWindowFixture

    Public Sub New(ByVal window As DiagramWindowFixture)
        _window = window
    End Sub

    ''' <summary>A press and release on a tool-strip item, as the mouse gives it.</summary>
    Private Shared Sub Press(ByVal item As ToolStripItem)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        GetType(ToolStripItem).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(item, {args})
        GetType(ToolStripItem).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(item, {args})
    End Sub

    ''' <summary>A click on the drawing surface at a pixel of the diagram.</summary>
    Private Sub ClickDiagram(ByVal x As Integer, ByVal y As Integer, ByVal button As MouseButtons)
        Dim surface As System.Windows.Forms.Control = _window.Diagram.OpenGlControl.Controls.OfType(Of Panel)().First()
        GetType(System.Windows.Forms.Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(surface, {New MouseEventArgs(button, 1, x, y, 0)})
    End Sub

    ''' <summary>A left then a right press and release on the diagram, as a right click on an item opens its menu.</summary>
    Private Sub RightClickDiagram(ByVal x As Integer, ByVal y As Integer)
        Dim surface As System.Windows.Forms.Control = _window.Diagram.OpenGlControl.Controls.OfType(Of Panel)().First()
        For Each button As MouseButtons In {MouseButtons.Left, MouseButtons.Right}
            For Each handler As String In {"OnMouseDown", "OnMouseUp"}
                GetType(System.Windows.Forms.Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(surface, {New MouseEventArgs(button, 1, x, y, 0)})
            Next
        Next
    End Sub

    ''' <summary>Right clicks down the diagram from a pixel until what the arm menu opens on passes the check; the row it stopped on.</summary>
    Private Function RightClickDownUntil(ByVal x As Integer, ByVal y As Integer, ByVal picked As Func(Of Object, Boolean)) As Integer
        For row As Integer = y To y + 60
            _window.Diagram.ctxArmSegment.Tag = Nothing
            RightClickDiagram(x, row)
            If picked(_window.Diagram.ctxArmSegment.Tag) Then Return row
        Next
        Return -1
    End Function

    ''' <summary>A second diagram window on the file, which the main window's Diagram button opens.</summary>
    Private Function OpenAnotherDiagram() As frmNetcon
        _window.MainWindow.cmdNetcon.PerformClick()
        Application.DoEvents()
        Dim diagram As frmNetcon = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(_window.File).windows.OfType(Of frmNetcon)().Last()
        Assert.NotSame(_window.Diagram, diagram)
        Return diagram
    End Function

    ''' <summary>Draws a two-point item with the editor mode behind a button: click, click, right click.</summary>
    Private Sub DrawWithMode(ByVal modeButton As ToolStripItem, ByVal y As Integer)
        ' Clicks are placed through the view the last frame drew.
        _window.Diagram.OpenGlControl.Render()
        Press(modeButton)
        ClickDiagram(150, y, MouseButtons.Left)
        ClickDiagram(450, y, MouseButtons.Left)
        ClickDiagram(450, y, MouseButtons.Right)
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub EditorModesAddALinkAndAnArmWithItsTrafficStreamToTheFile()
        Dim network = _window.File.TransytData.Network
        Dim links As Integer = network.Links.Links.Count
        Dim arms As Integer = network.Arms.Arms.Count

        DrawWithMode(_window.Diagram.cmdAddLinkSignal, 60)
        DrawWithMode(_window.Diagram.cmdAddArmSignal, 380)

        Assert.Equal(links + 1, network.Links.Links.Count)
        Assert.True(network.Links.Links.Last().IsSignalControlled.Value)
        Assert.Equal(arms + 1, network.Arms.Arms.Count)
        Dim newStream = network.Arms.Arms.Last().TrafficStreams.TrafficStreams.Single()
        Assert.True(newStream.IsSignalControlled.Value)
        Assert.True(_window.File.Dirty)
    End Sub

    <Fact>
    Public Sub CrossingModeDrawsAPedestrianCrossingWithItsTwoSides()
        Dim diagram As frmNetcon = _window.Diagram
        Dim crossings = _window.File.TransytData.Network.PedestrianCrossings.PedestrianCrossings
        Dim count As Integer = crossings.Count

        DrawWithMode(diagram.cmdAddPedLink, 250)
        ' The next frame draws it: its overlay reads both sides.
        diagram.OpenGlControl.Render()

        Assert.Equal(count + 1, crossings.Count)
        Dim crossing = crossings.Last()
        Assert.Contains(diagram.NetconDataTransyt.ViewWorldTransyt.Pedestrians.PedestrianCrossings, Function(view) view.Crossing.XDataNodeItemPedestrianCrossing Is crossing)
        ' Side 1 at the start of the drawing, side 2 at its end, both written to the file.
        Assert.Equal({"1", "2"}, crossing.Sides.Select(Function(side) side.UniqueID.Value).ToArray())
        ' Its side links bear the IDs the diagram writes into an OD location's entries and exits.
        Assert.Equal(crossing.UniqueID.Value & ":2E", crossing.Sides.Last().EntryLink.UniqueID.Value)
        Assert.Equal(crossing.UniqueID.Value & ":2X", crossing.Sides.Last().ExitLink.UniqueID.Value)
        Dim written As String = Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToString(crossing)
        Assert.Equal(2, Regex.Matches(written, "<Side>").Count)
    End Sub

    <Fact>
    Public Sub OdLocationsAreDrawnWhereTheyStandAndConnectToACrossing()
        Dim diagram As frmNetcon = _window.Diagram
        Dim surface As System.Windows.Forms.Control = diagram.OpenGlControl.Controls.OfType(Of Panel)().First()
        Dim camera = diagram.NetconData.Camera
        ' The location right-clicked at the middle of the diagram, the camera over the given point.
        Dim locationAt = Function(x As Double, y As Double)
                             camera.Position = New Framework.GenericClasses.Geometry.Vector3D(x, y, camera.Position.z)
                             diagram.OpenGlControl.Render()
                             diagram.ctxODLocation.Tag = Nothing
                             RightClickDiagram(surface.Width \ 2, surface.Height \ 2)
                             Return TryCast(diagram.ctxODLocation.Tag, TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLocalLocation)?.Location.ID
                         End Function
        Dim locations = _window.File.TransytData.Network.ODMatrices.ODMatrixs.Single().Locations.Locations
        Dim starter = locations.First()

        Assert.Equal(starter.UniqueID.Value, locationAt(starter.Netcon.Position.Value.x, starter.Netcon.Position.Value.y))

        ' One added with Add a new... OD > New Local Location, away from the other tests' items.
        camera.Position = New Framework.GenericClasses.Geometry.Vector3D(-7000, 7000, camera.Position.z)
        diagram.OpenGlControl.Render()
        Press(diagram.cmdAddODLocation)
        ClickDiagram(surface.Width \ 2, surface.Height \ 2, MouseButtons.Left)
        ClickDiagram(surface.Width \ 2, surface.Height \ 2, MouseButtons.Right)
        Application.DoEvents()

        Assert.Equal(locations.Last().UniqueID.Value, locationAt(-7000, 7000))
        ' Connected (Manipulate > Connect: the location, then a crossing drawn above it), it takes the crossing's
        ' nearer end as an entry and an exit.
        DrawWithMode(diagram.cmdAddPedLink, 43)
        diagram.OpenGlControl.Render()
        Press(diagram.cmdConnectItems)
        ClickDiagram(surface.Width \ 2, surface.Height \ 2, MouseButtons.Left)
        For row As Integer = 43 To 73
            If locations.Last().Entries.ValueCsv.Any() Then Exit For
            ClickDiagram(300, row, MouseButtons.Left)
        Next
        ClickDiagram(300, 73, MouseButtons.Right)
        Dim crossing As String = _window.File.TransytData.Network.PedestrianCrossings.PedestrianCrossings.Last().UniqueID.Value

        Assert.Equal({crossing & ":2E"}, locations.Last().Entries.ValueCsv)
        Assert.Equal({crossing & ":2X"}, locations.Last().Exits.ValueCsv)
    End Sub

    <Fact>
    Public Sub ConnectModeJoinsTwoDrawnCrossingsWithAConnectorDrawnBetweenThem()
        Dim diagram As frmNetcon = _window.Diagram
        Dim crossings = _window.File.TransytData.Network.PedestrianCrossings.PedestrianCrossings
        Dim connectors = _window.File.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors
        Dim count As Integer = connectors.Count
        ' Drawn and clicked in a top-down view of an empty part of the plane, whatever view the other tests left.
        Dim camera = diagram.NetconDataTransyt.Camera
        Dim position = camera.Position
        Dim lookAt = camera.LookAt
        camera.Position = New Framework.GenericClasses.Geometry.Vector3D(-5000, -5000, 90)
        camera.LookAt = New Framework.GenericClasses.Geometry.Vector3D(0, 0, -1)
        Try
            DrawWithMode(diagram.cmdAddPedLink, 111)
            DrawWithMode(diagram.cmdAddPedLink, 166)
            Dim joined = crossings.Skip(crossings.Count - 2).ToList()

            ' The connect mode: a click on each crossing's line, where it lies once its ends snap to the diagram's grid.
            diagram.OpenGlControl.Render()
            Press(diagram.cmdConnectItems)
            ClickDiagram(300, 123, MouseButtons.Left)
            ClickDiagram(300, 177, MouseButtons.Left)
            Application.DoEvents()
            diagram.OpenGlControl.Render()

            Assert.Equal(count + 1, connectors.Count)
            Dim connector = connectors.Last()
            Assert.Equal(joined.Select(Function(crossing) crossing.UniqueID.Value).OrderBy(Function(id) id), {connector.PedestrianCrossing1.Value, connector.PedestrianCrossing2.Value}.Select(Function(value) value.Split(":"c)(0)).OrderBy(Function(id) id))
            Dim view = diagram.NetconDataTransyt.ViewWorldTransyt.Pedestrians.PedestrianConnectors.Single(Function(drawn) drawn.Connection.XDataNodeItemConnectedCrossing Is connector)
            Assert.Equal(joined, {view.CrossingA, view.CrossingB}.Select(Function(crossing) crossing.Crossing.XDataNodeItemPedestrianCrossing).OrderBy(Function(crossing) crossing.UniqueID.Value))
        Finally
            camera.Position = position
            camera.LookAt = lookAt
        End Try
    End Sub

    <Fact>
    Public Sub TrafficStreamMenuSetsTheStreamsControlTypeAndPhase()
        Dim diagram As frmNetcon = _window.Diagram
        ' The stream's right-click menu carries the stream's view in its Tag.
        Dim view = diagram.NetconDataTransyt.ViewWorldTransyt.Arms.First().TrafficStreams.First()
        Dim stream = view.Trafficstream.xDataNodeItemTrafficstream
        diagram.ctxArmSegment.Tag = view

        diagram.mnuTrafficStreamGiveway.PerformClick()

        Assert.False(stream.IsSignalControlled.Value)
        Assert.False(stream.HasRestrictedFlow.Value)
        Assert.True(stream.IsGiveWay.Value)
        view.PrepareContextMenu()
        Assert.True(diagram.mnuTrafficStreamGiveway.Checked)
        Assert.False(diagram.mnuTrafficStreamSignalised.Checked)
        ' The controlling phases are those of the stream's controller; choosing one sets it.
        view = diagram.NetconDataTransyt.ViewWorldTransyt.Arms.First().TrafficStreams.First()
        diagram.ctxArmSegment.Tag = view
        view.PrepareContextMenu()
        Dim phaseItems = diagram.mnuTrafficStreamControllingPhases.DropDownItems.OfType(Of ToolStripMenuItem)().ToList()
        Assert.True(phaseItems.Single(Function(item) CStr(item.Tag) = stream.Signals.Phase.Value).Checked)
        Dim otherPhase = phaseItems.First(Function(item) item.Tag IsNot Nothing AndAlso Not item.Checked)
        otherPhase.PerformClick()
        Assert.Equal(CStr(otherPhase.Tag), stream.Signals.Phase.Value)
    End Sub

    <Fact>
    Public Sub LinkMenuSplitsALinkAfterABendWasAdded()
        Dim diagram As frmNetcon = _window.Diagram
        Dim links = _window.File.TransytData.Network.Links.Links
        DrawWithMode(diagram.cmdAddLinkSignal, 320)
        Dim view = diagram.NetconDataTransyt.ViewWorldTransyt.Links.Last()
        diagram.ctxLinkSegment.Tag = view.line.Segments(0)
        ' Adding a bend numbers the link's bends afresh.
        diagram.mnuAddLinkBend.PerformClick()
        Dim count As Integer = links.Count

        diagram.ctxLinkSegment.Tag = diagram.NetconDataTransyt.ViewWorldTransyt.Links.Last().line.Segments(0)
        diagram.mnuSplitLink.PerformClick()

        Assert.Equal(count + 1, links.Count)
    End Sub

    <Fact>
    Public Sub ArmMenuSplitsAnArmIntoAnUpstreamCopyFeedingTheOriginal()
        Dim diagram As frmNetcon = _window.Diagram
        Dim view = diagram.NetconDataTransyt.ViewWorldTransyt.Arms.First()
        Dim stream = view.Arm.xDataNodeItemArm.TrafficStreams.TrafficStreams.First()
        Dim length As Double = stream.Length.Value.metre
        diagram.ctxArmSegment.Tag = view

        diagram.mnuSplitArm.PerformClick()

        Dim copyStream = _window.File.TransytData.Network.Arms.Arms.Last().TrafficStreams.TrafficStreams.First()
        ' Each half is shorter than the arm was, by the gap left between them.
        Assert.InRange(stream.Length.Value.metre, 1, length / 2)
        Assert.Equal(stream.Length.Value.metre, copyStream.Length.Value.metre, 6)
        Assert.Equal(copyStream.DisplayID.ToString(), stream.Sources.Sources.Single().SourceTrafficStream.Value)
    End Sub

    <Fact>
    Public Sub TrafficStreamMenuSeparatesTheStreamIntoANewArmBesideTheOld()
        Dim diagram As frmNetcon = _window.Diagram
        Dim arms = _window.File.TransytData.Network.Arms.Arms
        ' A second stream on the arm, added through its own menu item, makes separating possible.
        diagram.ctxArmSegment.Tag = diagram.NetconDataTransyt.ViewWorldTransyt.Arms.First().TrafficStreams.First()
        diagram.mnuAddCopyTrafficStream.PerformClick()
        diagram.OpenGlControl.Render()
        Dim armView = diagram.NetconDataTransyt.ViewWorldTransyt.Arms.First()
        Dim oldArm = armView.Arm.xDataNodeItemArm
        Dim streams As Integer = oldArm.TrafficStreams.TrafficStreams.Count
        Dim count As Integer = arms.Count
        ' The starter network's first stream feeds another arm's stream.
        Dim streamView = armView.TrafficStreams.First()
        Dim oldId As String = streamView.Trafficstream.DisplayIDString
        Dim references = (From arm In arms From stream In arm.TrafficStreams.TrafficStreams From source In stream.Sources.Sources Where source.SourceTrafficStream.Value = oldId Select source).ToList()
        Assert.NotEmpty(references)
        diagram.ctxArmSegment.Tag = streamView
        ' As the stream's menu opens.
        streamView.PrepareContextMenu()

        diagram.cmdSeparateTrafficStream.PerformClick()

        Assert.Equal(count + 1, arms.Count)
        Assert.Equal(streams - 1, oldArm.TrafficStreams.TrafficStreams.Count)
        Dim newStream = arms.Last().TrafficStreams.TrafficStreams.Single()
        Assert.All(references, Sub(source) Assert.Equal(newStream.DisplayID.ToString(), source.SourceTrafficStream.Value))
        ' The new arm lies beside the old one, not on top of it.
        Assert.NotEqual(oldArm.Netcon.Bends.Bends.ToSortedList.First().Position.Value.y, arms.Last().Netcon.Bends.Bends.ToSortedList.First().Position.Value.y)
    End Sub

    <Fact>
    Public Sub SectionMenusOfALinkAndAnArmKeepTheirOnlySection()
        Dim diagram As frmNetcon = _window.Diagram
        ' Away from the other tests' items.
        Dim camera = diagram.NetconData.Camera
        camera.Position = New Framework.GenericClasses.Geometry.Vector3D(5000, 5000, camera.Position.z)
        DrawWithMode(diagram.cmdAddArmSignal, 380)
        DrawWithMode(diagram.cmdAddLinkSignal, 60)
        diagram.OpenGlControl.Render()
        Press(diagram.cmdSelect)

        ' The arm's own section lies along its line, beside its lane.
        Dim armRow As Integer = RightClickDownUntil(300, 350, Function(tag) TypeOf tag Is DiagramRendering.NetconLineSegment AndAlso Global.App.Views.LaneDiagramObject.FindLaneObject(tag) Is Nothing)
        Assert.NotEqual(-1, armRow)
        Assert.False(diagram.mnuDeleteArmSection.Enabled)
        RightClickDiagram(300, 60)
        Assert.IsType(Of DiagramRendering.NetconLineSegment)(diagram.ctxLinkSegment.Tag)
        Assert.False(diagram.mnuDeleteSegment.Enabled)
        Assert.True(diagram.mnuLinkSignalised.Checked)

        ' With a second section, one can go.
        diagram.mnuAddArmSection.PerformClick()
        diagram.OpenGlControl.Render()
        RightClickDiagram(200, armRow)
        Assert.True(diagram.mnuDeleteArmSection.Enabled)
        ' Below it, the lane opens its own menu.
        Assert.NotEqual(-1, RightClickDownUntil(250, armRow, Function(tag) Global.App.Views.LaneDiagramObject.FindLaneObject(tag) IsNot Nothing))
    End Sub

    <Fact>
    Public Sub DiagramExportedToSvgAndDxfHoldsTheLinksFacesAndLabels()
        Dim diagram As frmNetcon = _window.Diagram
        _window.File.TransytData.Network.Arms.Arms.First().Name.Value = "North Rd"
        Dim svgBefore As String = ExportSvg(diagram)
        DrawWithMode(diagram.cmdAddLinkSignal, 200)
        Dim link = _window.File.TransytData.Network.Links.Links.Last()
        link.Name.Value = "High St"
        ' IDs and names are drawn as the display options ask.
        diagram.NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdShow.Value = True
        diagram.NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdColour.Value = New App.Utilities.Colour(255, 0, 255)
        diagram.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextNameShow.Value = True
        _window.File.RaiseRefresh(True, Nothing)
        Dim svg As String = InCommaCulture(Function() ExportSvg(diagram))
        Dim dxf As String = InCommaCulture(Function() ExportDxf(diagram))

        ' The link is drawn as filled faces, and carries its ID and its name (text A of the
        ' standard text set).
        Assert.True(Regex.Matches(svg, "<path d='M[^']* z'").Count > Regex.Matches(svgBefore, "<path d='M[^']* z'").Count)
        Assert.Matches("fill='rgb\(255,0,255\)'[^>]*>" & Regex.Escape(link.UniqueID.Value) & "</text>", svg)
        Assert.Contains(">High St</text>", svg)
        Assert.DoesNotContain(">High St</text>", svgBefore)
        Assert.Contains(">North Rd</text>", svg)
        Assert.DoesNotContain(">North Rd</text>", svgBefore)
        ' Path coordinates are invariant numbers, whatever the user's culture.
        For Each path As Match In Regex.Matches(svg, "<path d='([^']*)'")
            Assert.Matches("^M-?[0-9.E+-]+,-?[0-9.E+-]+( L-?[0-9.E+-]+,-?[0-9.E+-]+)+( z)?$", path.Groups(1).Value)
        Next

        Dim lines As String() = dxf.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        Assert.Contains("SOLID", lines)
        Assert.Contains("High St", lines)
        Assert.Contains(link.UniqueID.Value, lines)
        ' Coordinates (group codes 10 and 20) are invariant numbers, whatever the user's culture.
        For i As Integer = 0 To lines.Length - 2
            If lines(i) = "10" OrElse lines(i) = "20" Then
                Assert.Matches("^-?[0-9]+(\.[0-9]+)?(E[-+][0-9]+)?$", lines(i + 1))
            End If
        Next
    End Sub

    <Fact>
    Public Sub SpacingButtonIsTheOnlyExplodeViewButtonAndStartsTheExplodeMode()
        Dim diagram As frmNetcon = _window.Diagram
        Dim buttons = From strip In diagram.Panel1.Controls.OfType(Of ToolStrip)() From item In strip.Items.OfType(Of ToolStripItem)() Where item.Name = diagram.cmdExplodeView.Name Select item
        Assert.Same(diagram.cmdExplodeView, buttons.Single())

        Press(diagram.cmdExplodeView)

        Assert.Equal("EXPLODE_VIEW", diagram.NetconData.NetconModes.CurrentMode.EnumName)
        Press(diagram.cmdSelect)
    End Sub

    <Fact>
    Public Sub TopStripShowsMinimalOnceWithNoItemOverAnother()
        Dim strip As ToolStrip = _window.Diagram.tspNetcon
        Dim shown = strip.Items.OfType(Of ToolStripItem)().Where(Function(item) item.Placement = ToolStripItemPlacement.Main AndAlso item.Available).ToList()
        Assert.True(shown.Contains(_window.Diagram.cmdToggleMinimal) OrElse _window.Diagram.cmdToggleMinimal.Placement = ToolStripItemPlacement.Overflow)
        Assert.Empty(From a In shown From b In shown Where a IsNot b AndAlso a.Bounds.IntersectsWith(b.Bounds) Select a.Name & " over " & b.Name)
    End Sub

    <Fact>
    Public Sub HideToolbarsIsTickedAndInReachOnlyWhileTheToolbarsAreHidden()
        Dim diagram As frmNetcon = _window.Diagram
        Assert.False(diagram.mnuHideToolbars.Checked)
        diagram.mnuHideToolbars.PerformClick()
        Assert.True(diagram.mnuHideToolbars.Checked AndAlso Not diagram.tspNetcon.Visible)
        ' Its View menu stands on a strip that is still shown, so the user can click it again.
        Assert.True(diagram.mnuView.Owner.Visible)
        diagram.mnuHideToolbars.PerformClick()
        Assert.False(diagram.mnuHideToolbars.Checked)
        Assert.True(diagram.tspNetcon.Visible AndAlso diagram.tspTRANSYT1.Visible AndAlso diagram.ToolStrip1.Visible)
    End Sub

    ''' <summary>
    ''' A choice from a submenu of the diagram's overflow menu closes the overflow menu, and closing the window with
    ''' it open leaves the program's next click to the program: Mono's own message loop, which a modal window runs,
    ''' sends a click to the last menu opened until that menu is closed.
    ''' </summary>
    <Fact>
    Public Sub OverflowMenuClosesOnAChoiceFromItsSubmenuAndWithItsWindow()
        Dim diagram As frmNetcon = OpenAnotherDiagram()
        diagram.Width = 500
        Application.DoEvents()
        Assert.Equal(ToolStripItemPlacement.Overflow, diagram.cmdOverlays.Placement)
        Dim overflow As ToolStripOverflowButton = diagram.tspNetcon.OverflowButton
        overflow.ShowDropDown()
        diagram.cmdOverlays.ShowDropDown()
        diagram.cmdErrorOverlayTool.PerformClick()
        Assert.Equal(TransytResults.OverlayBoxOption.OverlayBoxType.ErrorOverlay, diagram.NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value)
        Assert.False(overflow.DropDown.Visible)

        overflow.ShowDropDown()
        diagram.Close()
        Dim modal As New Form With {.ClientSize = New Drawing.Size(100, 100)}
        Dim timer As New Timer With {.Interval = 300}
        Dim clicked As Boolean = False
        ' A click on the modal window, and on the next tick its closing.
        AddHandler timer.Tick,
            Sub()
                If clicked Then
                    timer.Stop()
                    modal.Close()
                    Return
                End If
                clicked = True
                Cursor.Position = modal.PointToScreen(New Drawing.Point(50, 50))
                Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
                XTestFakeButtonEvent(display, 1, True, IntPtr.Zero)
                XTestFakeButtonEvent(display, 1, False, IntPtr.Zero)
                XCloseDisplay(display)
            End Sub
        timer.Start()
        modal.ShowDialog()
    End Sub

    <Fact>
    Public Sub RightClickMenuClosesWithItsWindow()
        Dim diagram As frmNetcon = OpenAnotherDiagram()
        ' A right click on empty space at the diagram's corner opens its default menu.
        Dim surface As System.Windows.Forms.Control = diagram.OpenGlControl.Controls.OfType(Of Panel)().First()
        For Each handler As String In {"OnMouseDown", "OnMouseUp"}
            GetType(System.Windows.Forms.Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(surface, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
        Next
        Dim menu As ContextMenuStrip = diagram.GetDefaultContextMenu()
        Assert.True(menu.Visible)
        diagram.Close()
        Assert.False(menu.Visible)
    End Sub

    <DllImport("libXtst.so.6")>
    Private Shared Function XTestFakeButtonEvent(ByVal display As IntPtr, ByVal button As UInteger, ByVal isPress As Boolean, ByVal delay As IntPtr) As Integer
    End Function

    <Fact>
    Public Sub CrossingButtonShowsItsImageAsTheCursorOverTheDiagram()
        Dim diagram As frmNetcon = _window.Diagram
        Press(diagram.cmdAddPedLink)
        ' The pointer onto the diagram, where the X server shows the cursor the mode set on it.
        Cursor.Position = diagram.OpenGlControl.PointToScreen(New Drawing.Point(diagram.OpenGlControl.Width \ 2, diagram.OpenGlControl.Height \ 2))
        Application.DoEvents()

        ' The X server's cursor is the button's image: its size, see-through where the image is.
        Dim image As New Drawing.Bitmap(diagram.cmdAddPedLink.Image)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim shown As IntPtr = XFixesGetCursorImage(display)
        Try
            Dim width As Integer = Marshal.ReadInt16(shown, 4)
            Assert.Equal({image.Width, image.Height}, {width, CInt(Marshal.ReadInt16(shown, 6))})
            ' Its pixels (an unsigned long each, alpha in bits 24-31) after the header's serial.
            Dim pixels As IntPtr = Marshal.ReadIntPtr(shown, 24)
            Assert.Equal(Enumerable.Range(0, width * image.Height).Select(Function(i) image.GetPixel(i Mod width, i \ width).A >= 128),
                         Enumerable.Range(0, width * image.Height).Select(Function(i) (Marshal.ReadInt64(pixels, i * 8) >> 24 And 255) >= 128))
        Finally
            XFree(shown)
            XCloseDisplay(display)
        End Try
        Press(diagram.cmdSelect)
    End Sub

    <DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(ByVal name As IntPtr) As IntPtr
    End Function

    <DllImport("libX11.so.6")>
    Private Shared Function XCloseDisplay(ByVal display As IntPtr) As Integer
    End Function

    <DllImport("libX11.so.6")>
    Private Shared Function XFree(ByVal data As IntPtr) As Integer
    End Function

    ''' <summary>The cursor the X server shows, as an XFixesCursorImage.</summary>
    <DllImport("libXfixes.so.3")>
    Private Shared Function XFixesGetCursorImage(ByVal display As IntPtr) As IntPtr
    End Function

    <Fact>
    Public Sub SavedThreeDViewChosenFromTheViewsMenuLoadsOntoThePerspectiveCamera()
        Dim data = _window.Diagram.NetconDataTransyt
        Dim views = data.DiagramDataInternal.ViewManager
        data.Camera.Position = New Framework.GenericClasses.Geometry.Vector3D(10, 20, 30)
        data.Camera.LookAt = New Framework.GenericClasses.Geometry.Vector3D(0, 1, -1)
        data.Camera.Is3D = True
        views.AddView("Tilted", data.Camera)
        data.Camera.Is3D = False
        data.Camera.ResetView()

        ' Chosen from the Views menu, which lists the stored views.
        _window.Diagram.mnuViews.ShowDropDown()
        _window.Diagram.mnuViews.DropDownItems.OfType(Of ToolStripItem)().Single(Function(item) item.Text = "Tilted").PerformClick()
        _window.Diagram.mnuViews.HideDropDown()
        _window.Diagram.OpenGlControl.Render()

        Assert.Equal("PerspectiveCamera", data.Camera.GetType().Name)
        Assert.Equal({10.0, 20.0, 30.0}, {data.Camera.Position.x, data.Camera.Position.y, data.Camera.Position.z})
        ' Back to the fitted top-down view for the other tests.
        data.Camera.Is3D = False
        _window.Diagram.OpenGlControl.Render()
        data.Camera.ResetView()
        data.Camera.FitToViewBounds()
    End Sub

    <Fact>
    Public Sub ViewNamedLikeAnExistingOneOnceSlashesAreRemovedIsRefusedAndLeavesItAlone()
        Dim data = _window.Diagram.NetconDataTransyt
        Dim views = data.DiagramDataInternal.ViewManager
        data.Camera.Position = New Framework.GenericClasses.Geometry.Vector3D(1, 2, 3)
        views.AddView("North AB", data.Camera)
        data.Camera.Position = New Framework.GenericClasses.Geometry.Vector3D(7, 8, 9)
        Assert.ThrowsAny(Of Exception)(Sub() views.AddView("North A/B", data.Camera))
        views.AddView("North C", data.Camera)
        Assert.ThrowsAny(Of Exception)(Sub() views.RenameView("North C", "North A/B"))

        data.Camera.Position = New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
        views.LoadView(data.Camera, "North AB")
        Assert.Equal({1.0, 2.0, 3.0}, {data.Camera.Position.x, data.Camera.Position.y, data.Camera.Position.z})
        Assert.Single(views.AllViews.Where(Function(name) name = "North AB"))
        views.DeleteView("North AB")
        views.DeleteView("North C")
        data.Camera.ResetView()
        data.Camera.FitToViewBounds()
    End Sub

    <Fact>
    Public Sub ThreeDModelFromTheOptionsWindowIsLoadedIntoTheDiagram()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "diagram-test-model.dae")
        IO.File.WriteAllText(path,
            "<COLLADA xmlns='http://www.collada.org/2005/11/COLLADASchema' version='1.4.1'>" &
            "<library_effects><effect id='fx'><profile_COMMON><technique sid='c'><lambert><diffuse><color>1 0 0 1</color></diffuse></lambert></technique></profile_COMMON></effect></library_effects>" &
            "<library_materials><material id='red'><instance_effect url='#fx'/></material></library_materials>" &
            "<library_geometries><geometry id='g'><mesh><source id='p'><float_array id='pa' count='9'>0 0 0 10 0 0 0 10 5</float_array>" &
            "<technique_common><accessor source='#pa' count='3' stride='3'/></technique_common></source>" &
            "<vertices id='v'><input semantic='POSITION' source='#p'/></vertices>" &
            "<triangles count='1' material='m'><input semantic='VERTEX' source='#v' offset='0'/><p>0 1 2</p></triangles></mesh></geometry></library_geometries>" &
            "<library_visual_scenes><visual_scene id='s'><node id='n'><instance_geometry url='#g'><bind_material><technique_common>" &
            "<instance_material symbol='m' target='#red'/></technique_common></bind_material></instance_geometry></node></visual_scene></library_visual_scenes></COLLADA>")
        Dim data = _window.Diagram.NetconDataTransyt
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        ' As the options window's Add button adds one.
        Dim model = modify.CreateChildNode(Of TransytResults.NetconModel)(_window.File.TransytData.Netcon.Models)
        model.Description.Value = "diagram-test-model"
        model.Filename.Value = path
        model.Start.Value = New Framework.GenericClasses.Geometry.Vector3D(-10, 0, 0)
        model.[End].Value = New Framework.GenericClasses.Geometry.Vector3D(10, 0, 0)
        modify.AttachNode(_window.File, model, True)
        _window.File.DiagramDataTransyt.NotifyChanged(True, Nothing)
        _window.Diagram.OpenGlControl.Render()

        Assert.Empty(data.ViewWorldTransyt.Failed3DModels)
        Assert.Single(data.ViewWorldTransyt.Models)
        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(_window.File, model, True)
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub ThreeDModelWrittenWithDecimalPointsLoadsTheSameInACommaCulture()
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path,
            "<COLLADA xmlns='http://www.collada.org/2005/11/COLLADASchema' version='1.4.1'>" &
            "<library_effects><effect id='fx'><profile_COMMON><technique sid='c'><lambert><diffuse><color>1 0.5 0 1</color></diffuse></lambert></technique></profile_COMMON></effect></library_effects>" &
            "<library_materials><material id='red'><instance_effect url='#fx'/></material></library_materials>" &
            "<library_geometries><geometry id='g'><mesh><source id='p'><float_array id='pa' count='9'>0 0 0 10.5 0 0 0 10 5</float_array>" &
            "<technique_common><accessor source='#pa' count='3' stride='3'/></technique_common></source>" &
            "<vertices id='v'><input semantic='POSITION' source='#p'/></vertices>" &
            "<triangles count='1' material='red'><input semantic='VERTEX' source='#v' offset='0'/><p>0 1 2</p></triangles></mesh></geometry></library_geometries>" &
            "<library_visual_scenes><visual_scene id='s'><node id='n'><matrix>1 0 0 0.25 0 1 0 0 0 0 1 0 0 0 0 1</matrix><instance_geometry url='#g'/></node></visual_scene></library_visual_scenes></COLLADA>")
        Try
            ' The furthest corner along x, as the file gives it: 10.5 moved by 0.25.
            Dim furthest As String = InCommaCulture(Function() DiagramRendering.ColladaSceneLoader.LoadTriangles(New IO.FileInfo(path)).Select(Function(t) Math.Max(t.Vertex1.x, Math.Max(t.Vertex2.x, t.Vertex3.x))).Single().ToString(Globalization.CultureInfo.InvariantCulture))
            Assert.Equal("10.75", furthest)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub BackdropDraggedInBackdropModeRefreshesTheFileOnRelease()
        Dim data = _window.Diagram.NetconDataTransyt
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        ' As the options window's Add button adds one, around the centre of the view.
        Dim background = modify.CreateChildNode(Of TransytResults.NetconBackground)(_window.File.TransytData.Netcon.Backgrounds)
        Using picture As New Drawing.Bitmap(2, 2), stream As New IO.MemoryStream()
            picture.Save(stream, Drawing.Imaging.ImageFormat.Png)
            background.Image.Value = Convert.ToBase64String(stream.ToArray())
        End Using
        background.Description.Value = "backdrop-drag-test"
        Dim centre = data.Camera.Position - data.Camera.LookAt * (data.Camera.Position.z / data.Camera.LookAt.z)
        background.Start.Value = New Framework.GenericClasses.Geometry.Vector3D(centre.x - 5000, centre.y - 5000, 0)
        background.[End].Value = New Framework.GenericClasses.Geometry.Vector3D(centre.x + 5000, centre.y + 5000, 0)
        modify.AttachNode(_window.File, background, True)
        _window.File.DiagramDataTransyt.NotifyChanged(True, Nothing)
        _window.Diagram.OpenGlControl.Render()
        data.NetconModes.CurrentMode = data.NetconModes.GetMode("BACKDROP_SELECTION")
        Dim start As Double = background.Start.Value.x
        Dim refreshes As Integer = 0
        Dim counter As Global.Framework.DataFileNS.DataFile.RefreshFileDataEndHandler = Sub(hard, sender) refreshes += 1

        ' A press on the backdrop, a drag with the left button held, then the release.
        Dim surface As System.Windows.Forms.Control = _window.Diagram.OpenGlControl.Controls.OfType(Of Panel)().First()
        For Each mouse In {Tuple.Create("OnMouseDown", 300), Tuple.Create("OnMouseMove", 310), Tuple.Create("OnMouseMove", 340)}
            GetType(System.Windows.Forms.Control).GetMethod(mouse.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(surface, {New MouseEventArgs(MouseButtons.Left, 1, mouse.Item2, 300, 0)})
        Next
        AddHandler _window.File.RefreshFileDataEnd, counter
        GetType(System.Windows.Forms.Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(surface, {New MouseEventArgs(MouseButtons.Left, 1, 340, 300, 0)})
        RemoveHandler _window.File.RefreshFileDataEnd, counter

        data.NetconModes.CurrentMode = data.NetconModes.GetMode("SELECTION")
        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(_window.File, background, True)
        Assert.NotEqual(start, background.Start.Value.x)
        Assert.Equal(1, refreshes)
    End Sub

    <Fact>
    Public Sub DisposedModeButtonHidesItsItemAndTakesItsModesOff()
        Dim item As New ToolStripButton
        Dim button As New App.Modes.ModeButton(Nothing, item)
        button.Dispose()
        Assert.False(item.Available)
        Assert.Null(item.Tag)
    End Sub

    <Fact>
    Public Sub ToolTipKeepsTheToolInfoItsModifierChanges()
        Using owner As New System.Windows.Forms.Control, tip As New FrameworkGui.Controls.ToolTipWrapper(owner)
            tip.ModifyToolInfo(Function(info)
                                   info.Text2 = "Queue"
                                   Return info
                               End Function)
            Assert.Equal("Queue", tip.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TimingWheelKnobDraggedInwardAboveTheWheelShrinksItNoLowerThanItsResetScale()
        Dim wheel = _window.Diagram.NetconDataTransyt.ViewWorldTransyt.ControllerStreams.First().TimingWheel
        Dim knob = DirectCast(GetType(Global.App.Views.TimingWheelView).GetField("timingWheelResizeBend", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wheel), Global.App.Views.TimingWheelBendHandle)
        ' A left-button pointer a height straight above the wheel's centre.
        Dim above = Function(height As Double)
                        Dim input As New Global.ArrowStyling.PickInput()
                        GetType(Global.ArrowStyling.PickInput).GetField("_button", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(input, MouseButtons.Left)
                        GetType(Global.ArrowStyling.PickInput).GetField("_intersectPoint", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(input, wheel.timingwheel.position.RawValue + New Framework.GenericClasses.Geometry.Vector3D(0, height, 0))
                        Return input
                    End Function
        ' At scale 20 the knob stands 13.8 + 1.25 x 20 = 38.8 above the centre; it is dragged to 15 above.
        wheel.TimingWheelScale = 20
        knob.TimingWheelBend.position = above(38.8).IntersectPoint
        knob.OnDrag(above(38.8), above(15))
        Assert.Equal(1.0, wheel.TimingWheelScale)
    End Sub

    ''' <summary>Two cells of a traffic overlay, only the second occupied and all of it queued: read mirrored, the one box shown is all queue.</summary>
    Private Shared ReadOnly SecondCellQueued As New Global.App.Views.FlowSample(New Global.App.Views.FlowSeries(New List(Of Double) From {0, 0}), New Global.App.Views.FlowSeries(New List(Of Double) From {0, 400}), New Global.App.Views.FlowSeries(New List(Of Double) From {0, 400}), 0)

    <Fact>
    Public Sub TrafficBoxDrawnAgainstTheFlowTakesTheColourOfItsCell()
        Dim segment = _window.Diagram.NetconDataTransyt.ViewWorldTransyt.Arms.First().line.Segments.First()
        Dim colour = FirstFillColour(Sub()
                                         OpenGL.GL.GLTranslated(100 - segment.VertexStart.x, 100 - segment.VertexStart.y, -segment.VertexStart.z)
                                         TRANSYTNetcon.Netcon.ViewDataNS.CellOverlayRenderer.DrawOverlayCellsReversed(_window.Diagram.NetconDataTransyt, Global.TransytResults.LinkDisplayOption.LinkDisplayMode.Traffic, segment, SecondCellQueued, 1, False, False, False)
                                     End Sub)
        Assert.Equal({1.0, 0.0, 0.0}, colour)
    End Sub

    <Fact>
    Public Sub TrafficBoxOnAReversedCurveTakesTheColourOfItsCell()
        Dim ends = Tuple.Create(New Framework.GenericClasses.Geometry.Vector3D(20, 100, 0), New Framework.GenericClasses.Geometry.Vector3D(180, 100, 0))
        Dim colour = FirstFillColour(Sub() TRANSYTNetcon.Netcon.ViewDataNS.CellOverlayRenderer.DrawOverlayCellsOnCurve(_window.Diagram.NetconDataTransyt, Global.TransytResults.LinkDisplayOption.LinkDisplayMode.Traffic, ends, SecondCellQueued, 1, False, True, False, False))
        Assert.Equal({1.0, 0.0, 0.0}, colour)
    End Sub

    ''' <summary>The red, green and blue of the first filled shape a drawing gives in GL feedback, in pixels on a 200 by 200 control.</summary>
    Private Shared Function FirstFillColour(ByVal draw As Action) As Double()
        ' A polygon token, its vertex count, then each vertex's x, y, z, red, green, blue...
        Dim feedback = GLControlTests.FeedbackOf(draw)
        Assert.Equal(OpenGL.GL.gl_POLYGON_TOKEN, CInt(feedback.Buffer(0)))
        Return {CDbl(feedback.Buffer(5)), CDbl(feedback.Buffer(6)), CDbl(feedback.Buffer(7))}
    End Function

    Private Shared Function ExportSvg(ByVal diagram As frmNetcon) As String
        Dim path As String = IO.Path.GetTempFileName()
        Try
            ' The fit reads the view the last frame drew, as after a paint.
            diagram.OpenGlControl.Render()
            diagram.cmdFitToScreen.PerformClick()
            diagram.ExportSvg(path)
            Return IO.File.ReadAllText(path)
        Finally
            IO.File.Delete(path)
        End Try
    End Function

    Private Shared Function ExportDxf(ByVal diagram As frmNetcon) As String
        Dim path As String = IO.Path.GetTempFileName()
        Try
            diagram.ExportDxf(path)
            Return IO.File.ReadAllText(path)
        Finally
            IO.File.Delete(path)
        End Try
    End Function

    Private Shared Function InCommaCulture(ByVal export As Func(Of String)) As String
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Return export()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Function

End Class
