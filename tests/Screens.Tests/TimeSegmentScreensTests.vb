Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

' Open screens on results follow the time segment picked in the main window. A part of
' ResultsDataEditorTests, so that its tests and these run together on the one main window that
' ProgramServices makes (DataScreenTests' fixture makes and closes a main window of its own, which
' the windows of a later file would take as their parent).
Partial Public Class ResultsDataEditorTests

    ''' <summary>The time segment whose results item holds the field's item.</summary>
    Private Shared Function SegmentOf(ByVal field As FrameworkGui.Controls.XmlFields.XMLControl) As Integer
        Dim node As Core.IModelObject = CType(field.Validator.DataItem, Core.IHierarchyNode).Parent
        While Not TypeOf node Is Core.ITimeSegmentItem
            node = node.Parent
        End While
        Return CType(node, Core.ITimeSegmentItem).AttTimesegment.Value
    End Function

    <Fact>
    Public Sub TheStreamResultsTabAndTheMainScreenShowTheSegmentPicked()
        Dim file As DataFileTransyt = NewCurrentFile()
        Dim mainWindow = ProgramServices.MainWindow()
        file.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 2
        file.RaiseRefresh(True, Nothing)
        ' Run behind the demo gate.
        Assert.True(file.Runner.ExecuteGuarded(True, Animation.ModelRunner.RunMode.Background, False, New ProgressReporting.ProgressReporter(Nothing, 1, ""), False))
        Dim stream = file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        file.SelectedItems.SetActiveDataNode(Nothing, stream)
        mainWindow.cmdTrafficstreamsData.PerformClick()
        mainWindow.cmdCommonData.PerformClick()
        Application.DoEvents()
        Dim windows = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows
        Dim streamScreen = windows.OfType(Of TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData)().Last()
        streamScreen.tabControlMain.SelectedTab = streamScreen.tabResults
        Dim mainScreen = windows.OfType(Of TRANSYT_GUI.Forms.DataEntry.frmMainData)().Last()
        ' Every result field of the two screens, and the stream's typed name.
        Dim resultFields = DataScreenTests.Fields(streamScreen).Concat(DataScreenTests.Fields(mainScreen)).Where(Function(field) CStr(field.Tag).Contains("@TimeSegment=")).ToList()
        Dim streamIndex = DataScreenTests.Fields(streamScreen).Single(Function(field) "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/PerformanceIndex".Equals(field.Tag))
        Dim networkIndex = DataScreenTests.Fields(mainScreen).Single(Function(field) "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/PerformanceIndex".Equals(field.Tag))
        Dim name = DataScreenTests.Fields(streamScreen).Single(Function(field) "LIST:TRAFFICSTREAM/Name".Equals(field.Tag))
        Assert.True(resultFields.Count > 20)
        Assert.NotEqual(stream.Resultss(1).VehicleSummary.PerformanceIndex.Value, stream.Resultss(2).VehicleSummary.PerformanceIndex.Value)

        ' Summary, segment 1 and segment 2, picked in the main window's time segment box.
        For Each picked As Integer In {2, 0, 1}
            mainWindow.ctlTimeSegments.SelectedIndex = picked
            Application.DoEvents()
            Assert.Equal(picked, file.TimeSegmentManager.CurrentTimeSegment)
            Assert.All(resultFields, Sub(field) Assert.Equal(picked, SegmentOf(field)))
            Assert.Equal(stream.Resultss(picked).VehicleSummary.PerformanceIndex.Value, CDbl(CType(streamIndex, FrameworkGui.Controls.XmlFields.XMLTextbox).InputBox.Text), 0.006)
            Assert.Equal(file.TransytData.Network.NetworkResultss(picked).VehicleSummary.PerformanceIndex.Value, CDbl(CType(networkIndex, FrameworkGui.Controls.XmlFields.XMLTextbox).InputBox.Text), 0.006)
            Assert.Same(stream.Name, name.Validator.DataItem)
        Next
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

End Class
