' The phase optimiser, run for controller "1" on the demand-loaded two-junction file, must change
' that controller's first stage sequence's stage ends; the stage builder must give two orders for
' three mutually conflicting phases.
Imports TRANSYT.DataFileNS

Public Class PhaseOptimiserTests

    <Fact>
    Public Sub ThePhaseOptimiserRetimesAControllerFromItsAnswer()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        TwoJunctions.SetDemand(file, 600, 1800)
        Dim controller = file.TransytData.Network.ControllerStreams.ControllerStreams.First()
        Dim before As New List(Of String)(controller.StageSequences.StageSequences.First().StageEnds.ValueCsv)
        ' The program starts the optimiser by name from its own folder (the main window makes it
        ' the current one); a failed run is reported in a message box, closed here.
        Dim folder As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' Polls every 200 ms and closes any MessageBoxForm, so a blocking message cannot stall the
        ' optimiser call.
        Dim closer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                        form.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            PerformanceCalculation.PhaseOptimiser.RunOptimiser(file, New List(Of String) From {"1"}, False)
        Finally
            ' Done in Finally, so a failing run still stops the timer and restores the directory.
            closer.Dispose()
            Environment.CurrentDirectory = folder
        End Try

        Assert.NotEqual(before, controller.StageSequences.StageSequences.First().StageEnds.ValueCsv)
    End Sub

    <Fact>
    Public Sub ThreeConflictingPhasesGiveTheSequenceOfTheirStagesInBothOrders()
        ' Indices run 0 to 3; only the diagonal 1 to 3 is set, so each phase is compatible with
        ' itself alone.
        Dim compatible(3, 3) As Boolean
        For phase = 1 To 3
            compatible(phase, phase) = True
        Next
        Dim result = New App.SignalStages.SignalStageBuilder().GenerateSequences(New List(Of String) From {"A", "B", "C"}, compatible, 30)
        Assert.Equal({"3,1,2", "2,1,3"}, result.Sequences2.Select(Function(s) String.Join(",", s)))
    End Sub

End Class
