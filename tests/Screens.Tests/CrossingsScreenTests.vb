Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' The Crossings screen keeps showing its crossing when an edit shows fields it hid, and shows them.
''' </summary>
Public Class CrossingsScreenTests

    ''' <summary>The Crossings screen opened from the main window's side bar on the crossing.</summary>
    Private Shared Function OpenOn(ByVal file As DataFileTransyt, ByVal crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing) As TRANSYT_GUI.Forms.DataEntry.frmPedestrianData
        file.SelectedItems.SetActiveDataNode(Nothing, crossing)
        ProgramServices.MainWindow().cmdPedcrossingData.PerformClick()
        Application.DoEvents()
        Return App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)().Last()
    End Function

    <Fact>
    Public Sub TickingAllowWalkOnRedLeavesTheCrossingsScreenShowingItsCrossing()
        Dim file As DataFileTransyt = ResultsDataEditorTests.NewCurrentFile()
        Dim crossing = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, file.TransytData.Network.PedestrianCrossings, True)
        Dim screen = OpenOn(file, crossing)
        ' Each field's resizes; a field resized without end (the screen's events never settle, so it is
        ' never painted again) is hidden after 200, which ends the fight and the wait.
        Dim resizes As New Dictionary(Of String, Integer)
        For Each field In DataScreenTests.Fields(screen)
            AddHandler field.Resize, Sub(sender, e)
                                         Dim tag As String = CStr(field.Tag)
                                         resizes(tag) = If(resizes.ContainsKey(tag), resizes(tag), 0) + 1
                                         If resizes(tag) > 200 Then field.Visible = False
                                     End Sub
        Next

        ' Allow walk on red ticked on the Crossing tab, as the user ticks it.
        screen.chkLinkHasRestrictedFlow._check.Checked = True
        Application.DoEvents()

        Assert.True(crossing.AllowWalkOnRed.Value)
        Assert.DoesNotContain(resizes, Function(count) count.Value > 200)
        ' Its list keeps the crossing, the file's only one, selected.
        Assert.Equal(0, screen.lstCrossings.listbox1.SelectedIndex)
        Assert.True(screen.tabControlMain.Visible)
        screen.Close()
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

    <Fact>
    Public Sub TickingAllowWalkOnRedShowsItsFieldsWhichTakeTypedValues()
        Dim file As DataFileTransyt = ResultsDataEditorTests.NewCurrentFile()
        Dim crossing = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, file.TransytData.Network.PedestrianCrossings, True)
        Dim screen = OpenOn(file, crossing)
        Dim tags As String() = {"LIST:LINK/NumberOfLanes", "LIST:LINK/CrossingWidth", "LIST:LINK/VehicleBunchingScalingFactor"}
        Dim fields = tags.Select(Function(tag) DataScreenTests.Fields(screen).Single(Function(field) tag.Equals(field.Tag))).ToList()

        ' Allow walk on red ticked on the Crossing tab, as the user ticks it (Mono writes its X errors out).
        Dim written As New IO.StringWriter()
        Dim output As IO.TextWriter = Console.Out
        Console.SetOut(written)
        screen.chkLinkHasRestrictedFlow._check.Checked = True
        Application.DoEvents()
        Console.SetOut(output)

        Assert.DoesNotContain("X11 Error", written.ToString())
        ' Each of its fields is shown on the display where its table places it.
        For Each field In fields
            Assert.True(field.Visible)
            Assert.Equal(screen.tblLinkGeneral2.PointToScreen(field.Location), field.PointToScreen(Drawing.Point.Empty))
        Next
        ' Values typed into them reach each side's entry link, which the run reads, on the next refresh.
        DataScreenTests.TypeInto(screen, tags(0), "2")
        DataScreenTests.TypeInto(screen, tags(1), "5")
        DataScreenTests.TypeInto(screen, tags(2), "3")
        file.RaiseRefresh(True, Nothing)
        For Each side In crossing.Sides
            Dim walkOnRed = side.EntryLink.WalkOnRedData
            Assert.Equal({2.0, 5.0, 3.0}, {walkOnRed.NumberOfLanes.Value, walkOnRed.CrossingWidth.Value.metre, walkOnRed.VehicleBunchingScalingFactor.Value})
        Next
        ' Unticked, they are hidden again.
        screen.chkLinkHasRestrictedFlow._check.Checked = False
        Application.DoEvents()
        Assert.DoesNotContain(fields, Function(field) field.Visible)
        screen.Close()
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

    <Fact>
    Public Sub TheCrossingTypeListsNearsideAndFarsideAndAPickReachesTheCrossing()
        Dim file As DataFileTransyt = ResultsDataEditorTests.NewCurrentFile()
        Dim crossing = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, file.TransytData.Network.PedestrianCrossings, True)
        Dim screen = OpenOn(file, crossing)
        Dim combo = DataScreenTests.Fields(screen).OfType(Of FrameworkGui.Controls.XmlFields.XMLDropdown)().Single(Function(field) "LIST:LINK/CrossingType".Equals(field.Tag))._combo

        ' The Crossing tab's Crossing type offers both types and shows the new crossing's, farside.
        Assert.Equal({"Nearside", "Farside"}, combo.Items.Cast(Of String)())
        Assert.Equal("Farside", combo.Text)
        ' Nearside picked, as the user picks it, is the crossing's type (Intergreens adds 3 s for it).
        CrossingSideFieldsTests.Pick(screen, "LIST:LINK/CrossingType", "Nearside")
        Assert.Equal(TransytResults.CrossingTypeProperty.CrossingTypeKind.Nearside, crossing.CrossingType.Value)
        screen.Close()
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

End Class
