Imports Framework.DataFileNS
Imports Framework.GenericClasses.Geometry
Imports TRANSYT.DataFileNS

Namespace TRANSYT_GUI.Forms.Graphs
''' <summary>
''' The PI / offset graph: the chosen controller stream's stages are moved through every offset of
''' the cycle, one second at a time, and the network performance index of the last run's model is
''' plotted against the offset. The stage timings are put back afterwards.
''' </summary>
Friend Class frmGraphPIOffset
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private WithEvents cboControllerStream As ComboBox
    Private WithEvents cmdPlot As Button
    Private ctlGraph As Graphing.ctrGraphXY

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(640, 440)
        SetTitle(Localisation.Translator.Translate("PI / Offset Graph"))
        ctlGraph = New Graphing.ctrGraphXY With {.Dock = DockStyle.Fill, .ShowKey = False}
        Dim options As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        cboControllerStream = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
        cmdPlot = New Button With {.Text = Localisation.Translator.Translate("Plot"), .AutoSize = True}
        options.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("Controller stream:"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        options.Controls.Add(cboControllerStream)
        options.Controls.Add(cmdPlot)
        Me.Controls.Add(ctlGraph)
        Me.Controls.Add(options)
        For Each stream As TRANSYTDataModel.TRANSYTData.ControllerStream In CType(dataFileIn, DataFileTransyt).TransytData.Network.ControllerStreams.ControllerStreams
            cboControllerStream.Items.Add(stream.UniqueID.Value)
        Next
        If cboControllerStream.Items.Count > 0 Then cboControllerStream.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The performance index at each offset of the controller stream from 0 to one cycle less a
    ''' second, keyed by offset. Empty when the file has not been run or the stream is not in the
    ''' run's model.
    ''' </summary>
    Public Shared Function SweepOffsets(ByVal file As DataFileTransyt, ByVal controllerStreamId As String) As SortedDictionary(Of Integer, Double)
        Dim values As New SortedDictionary(Of Integer, Double)
        Dim network As App.NetworkSimulation.INetwork = file(file.TimeSegmentManager.CurrentTimeSegment)
        If network Is Nothing OrElse network.InputData.signals Is Nothing Then Return values
        If Not network.InputData.signals.ControllerStreams.ContainsKey(controllerStreamId) Then Return values
        Dim stream As SignalControl.ControllerStreamModel = network.InputData.signals.ControllerStreams(controllerStreamId)
        Dim startTimes As Dictionary(Of Integer, Integer) = stream.GetStartTimes()
        ' The stored model keeps the run's results only (its working state is released after the
        ' run), so the sweep runs models built on the run's signal plan, from path segments built
        ' and cleared again as a run does.
        TRANSYT.Model.TrafficStreams.ConvertTrafficStreamsToPathSegments.BuildPathSegments(file)
        Dim runs As ModelNetworks.ModelNetworkSet = PerformanceCalculation.OptimisationRunner.BuildModelRuns(file, network.InputData.signals, False)
        Try
            For offset As Integer = 0 To stream.CycleTime - 1
                values.Add(offset, runs.ComputeTotalFlow(0, False))
                stream.ShiftStages(1)
            Next
        Finally
            stream.RestoreStartTimes(startTimes)
            runs.Dispose()
            file.ClearPathSegmentResults()
        End Try
        Return values
    End Function

    Private Sub cmdPlot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPlot.Click
        If cboControllerStream.SelectedItem Is Nothing Then Return
        Dim streamId As String = CStr(cboControllerStream.SelectedItem)
        Dim values As SortedDictionary(Of Integer, Double) = SweepOffsets(CType(dataFile, DataFileTransyt), streamId)
        If values.Count = 0 Then
            MsgBox(Localisation.Translator.Translate("Run the file before plotting the PI / offset graph."), MsgBoxStyle.Information)
            Return
        End If
        Dim series As New Graphing.ScatterSeries(Graphing.Choice.Line, Localisation.Translator.Translate("Performance Index"))
        series.PointColour = Color.Blue
        For Each pair As KeyValuePair(Of Integer, Double) In values
            series.Add(New Vector3D(pair.Key, pair.Value), CStr(pair.Key), pair.Value.ToString("0.00"))
        Next
        Dim graphs As New Graphing.XYGraphSeriesList
        graphs.Add(series)
        ctlGraph.RenderGraph(String.Format(Localisation.Translator.Translate("PI against offset of controller stream {0}"), streamId), Localisation.Translator.Translate("Offset (s)"), Localisation.Translator.Translate("Performance Index"), graphs)
    End Sub

End Class
End Namespace
