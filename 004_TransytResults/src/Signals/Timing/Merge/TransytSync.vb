' Writes TRANSYT stage and green-period timings from the controller model. A first pass over
' resultant stages sets each stage's start, preceding interstage and minimum, and records each
' stage's interstage. A second pass uses those recorded values to give every phase green period
' its starting and ending stage indices and lags. The passes must run in this order because the
' second looks up interstages stored by the first.
Namespace Signals.Timing.Merge
    Friend Class TransytSync

        Public Shared Sub SyncTransytData(ByVal signalsIn As SignalModel.SignalControllerModel)
            'Coordinate everything
            Dim anInterstagesb As New Dictionary(Of TransytSignals.Model.GuiResultantStage, Integer)
            ' Dictionary.Add throws if a stage appears twice, so resultant stages must be
            ' distinct.
            For Each aStage In signalsIn.ResultantStages
                'Calculate
                Dim aStartTime As Integer = aStage.FindPreviousStage(signalsIn.ResultantStages).EndTime
                Dim aNewInterstage As Integer = App.SignalDefaults.DelayCalculator.GetLostTimeToNext(signalsIn, aStage)
                Dim aStageMinimum As Integer = aStage.StageMinimum + aNewInterstage
                'Set
                aStage.XResultantStage.TRANSYTStageStart.Value = aStartTime
                aStage.XResultantStage.TRANSYTPrecedingInterstage.Value = aNewInterstage
                aStage.XResultantStage.TRANSYTStageMinimum.Value = aStageMinimum
                'Store
                anInterstagesb.Add(aStage, aNewInterstage)
            Next
            'Go through each phase, assigning the starting and ending stages and lags
            For Each aSignalPhase As SignalModel.PlanPhase In signalsIn.Phases.Values
                For Each aGreenPeriodInterface As SignalModel.PhaseGreenPeriod In aSignalPhase.GreenPeriods
                    Dim anInterstage As TransytSignals.Model.GuiResultantStage = aGreenPeriodInterface.EndStage.FindPreviousStage(signalsIn.ResultantStages)
                    ' This is the stage start minus its interstage. For example, a stage start of
                    ' 30 with an interstage of 5 gives 25, so a green starting at 27 gets a start
                    ' lag of 2.
                    Dim aStartingStage As Integer = aGreenPeriodInterface.StartStage.StartTime - anInterstagesb.Item(aGreenPeriodInterface.StartStage)
                    Dim aStartLag As Integer = signalsIn.WrapToCycle(aGreenPeriodInterface.StartTime - aStartingStage)
                    ' The end lag is measured from the end of the stage before the ending stage.
                    Dim anEndLag As Integer = signalsIn.WrapToCycle(aGreenPeriodInterface.EndTime - anInterstage.EndTime)
                    aGreenPeriodInterface.XGreenPeriod.TRANSYTStartingStage.Value = aGreenPeriodInterface.StartStage.Index
                    aGreenPeriodInterface.XGreenPeriod.TRANSYTEndingStage.Value = aGreenPeriodInterface.EndStage.Index
                    aGreenPeriodInterface.XGreenPeriod.TRANSYTStartLag.Value = aStartLag
                    aGreenPeriodInterface.XGreenPeriod.TRANSYTEndLag.Value = anEndLag
                Next
            Next
        End Sub

    End Class


End Namespace
