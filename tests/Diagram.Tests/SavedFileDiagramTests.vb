Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports TRANSYTNetcon.Netcon

''' <summary>
''' The diagram of a file saved after its diagram was drawn, opened again from the main window.
''' </summary>
Partial Public Class DiagramWindowTests

    <Fact>
    Public Sub SavedFileWithTwoJoinedCrossingsAndAnAddedLocationOpensItsDiagram()
        Dim file As DataFileTransyt = _window.File
        Dim network = file.TransytData.Network
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        ' Two crossings as the Crossing mode adds them, joined as the connect mode joins them, and a
        ' location as New Local Location adds it; the diagram has shown the file's arm texts.
        Dim crossings As New List(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
        For Each added As Integer In {1, 2}
            crossings.Add(modify.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(network.PedestrianCrossings))
            modify.AttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, crossings.Last(), False, True, False, True)
        Next
        Dim connector = modify.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)(network.PedestrianCrossingConnectors)
        connector.PedestrianCrossing1.Value = crossings(1).UniqueID.Value & ":1"
        connector.PedestrianCrossing2.Value = crossings(0).UniqueID.Value & ":2"
        modify.AttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)(file, connector, False, True, False, True)
        Dim location = modify.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)(network.ODMatrices.ODMatrixs.Single().Locations)
        modify.AttachNode(Of TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)(file, location, False, True, False, True)
        Assert.True(file.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBShow.Value)
        Dim path As String = ProgramServices.TempFileName()
        Framework.DataFileNS.DataFile.WriteFile(path, Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(file.Data))
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.OpenFileByName(path, True, True)
        Dim opened = DirectCast(Global.App.Common.AppState.FileManager.CurrentFile, DataFileTransyt)
        Try
            _window.MainWindow.cmdNetcon.PerformClick()
            Application.DoEvents()

            Dim diagram = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(opened).windows.OfType(Of frmNetcon)().Single()
            diagram.OpenGlControl.Render()
            Dim pedestrians = diagram.NetconDataTransyt.ViewWorldTransyt.Pedestrians
            Assert.Equal(network.PedestrianCrossings.PedestrianCrossings.Count, pedestrians.PedestrianCrossings.Count)
            Assert.Equal(network.PedestrianCrossingConnectors.PedestrianCrossingConnectors.Count, pedestrians.PedestrianConnectors.Count)
            ' The streams' middle texts are their lengths, as in the diagram it was saved from.
            Assert.All(diagram.NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Arms.SelectMany(Function(arm) arm.TrafficStreams), Sub(stream) Assert.EndsWith("m", stream.TextB.DisplayValue))
        Finally
            Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(opened, True, True)
            Global.App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
            IO.File.Delete(path)
        End Try
    End Sub

End Class
