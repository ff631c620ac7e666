Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' The Crossings screen keeps showing its crossing when an edit shows fields it hid.
''' </summary>
Public Class CrossingsScreenTests

    <Fact>
    Public Sub TickingAllowWalkOnRedLeavesTheCrossingsScreenShowingItsCrossing()
        Dim file As DataFileTransyt = ResultsDataEditorTests.NewCurrentFile()
        Dim crossing = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, file.TransytData.Network.PedestrianCrossings, True)
        file.SelectedItems.SetActiveDataNode(Nothing, crossing)
        ProgramServices.MainWindow().cmdPedcrossingData.PerformClick()
        Application.DoEvents()
        Dim screen = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of ns32.frmPedestrianData)().Last()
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

End Class
