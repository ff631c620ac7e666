Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' The Crossings screen's Side tabs of a crossing that allows walking on red.
''' </summary>
Public Class CrossingSideFieldsTests

    ''' <summary>Picks the item in the screen's drop-down with the Tag path, as the user does.</summary>
    Friend Shared Sub Pick(ByVal screen As Form, ByVal tag As String, ByVal item As String)
        Dim combo As ComboBox = CType(DataScreenTests.Fields(screen).Single(Function(field) tag.Equals(field.Tag)), FrameworkGui.Controls.XmlFields.XMLDropdown)._combo
        Assert.True(combo.Enabled)
        Assert.Contains(item, combo.Items.Cast(Of String)())
        combo.SelectedItem = item
    End Sub

    <Fact>
    Public Sub EverySideFieldIsChangedWithWalkOnRedAllowed()
        Dim file As DataFileTransyt = ResultsDataEditorTests.NewCurrentFile()
        Dim crossing = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of PedestrianCrossing)(file, file.TransytData.Network.PedestrianCrossings, True)
        ' Allow walk on red ticked on the Crossing tab.
        crossing.AllowWalkOnRed.Value = True
        file.SelectedItems.SetActiveDataNode(Nothing, crossing)
        ProgramServices.MainWindow().cmdPedcrossingData.PerformClick()
        Application.DoEvents()
        Dim screen = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)().Last()

        ' The Side 1 tab: another look and direction, a value in each number field, and its end an
        ' island (the diagram's side menu offers Pavement and Island).
        Pick(screen, "LIST:LINK/Side[ID='1']/PedestrianLookDirection", "LookRight")
        Pick(screen, "LIST:LINK/Side[ID='1']/FirstVehicleDirection", "OutOfJunction")
        For Each name As String In {"SaturationFlow", "PedestrianUnder18s", "PedestrianOver60", "PedestrianImpaired", "Modelling/DelayWeighting"}
            DataScreenTests.TypeInto(screen, "LIST:LINK/Side[ID='1']/" & name, "20")
        Next
        Pick(screen, "LIST:LINK/Side[ID='1']/PedestrianCrossingStyle", "Island")

        Dim side As Side = crossing.Sides.First()
        Assert.Equal(TransytResults.PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island, side.PedestrianCrossingStyle.Value)
        Assert.Equal(TransytResults.PedestrianLookSetting.PedestrianLookDirection.LookRight, side.PedestrianLookDirection.Value)
        Assert.Equal(TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.OutOfJunction, side.FirstVehicleDirection.Value)
        Assert.Equal({20.0, 20.0, 20.0, 20.0}, {side.PedestrianUnder18s.Value, side.PedestrianOver60.Value, side.PedestrianImpaired.Value, side.Modelling.DelayWeighting.Value})
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

End Class
