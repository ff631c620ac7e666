' Tunes a set of input values on a copy of the data file so that chosen model results move toward
' their targets, using a search that adjusts one variable at a time. The overload without a run
' delegate supplies one that executes the copy's model runner with progress reporting. The other
' overload accepts any run step, which must return False when a run fails. Each trial writes a
' stepped value, refreshes and validates the copy, runs it and scores the targets, and any trial
' that does not lower the score is undone. Step sizes come from a fixed list that shrinks across
' passes, and the final values and achieved results are copied back onto the variable and target
' objects.
Imports Framework

Namespace OptimiserAnalysis
Friend Class Optimiser

  Public Shared Sub RunOptimisation(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal variables As Generic.IList(Of XParameter), ByVal targets As Generic.IList(Of ResultTarget), ByVal accuracy As Integer, ByVal worker As ProgressReporting.IWorkerBase)
    RunOptimisation(dataFile, variables, targets, accuracy, worker, Function(working, progress) working.Runner.Execute(True, Animation.ModelRunner.RunMode.Interactive, False, progress, True))
  End Sub

  ''' <summary>The optimisation with the run made at each trial given.</summary>
  Public Shared Sub RunOptimisation(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal variables As Generic.IList(Of XParameter), ByVal targets As Generic.IList(Of ResultTarget), ByVal accuracy As Integer, ByVal worker As ProgressReporting.IWorkerBase, ByVal run As Func(Of Framework.DataFileNS.DataFile, ProgressReporting.IWorkerBase, Boolean))

    Using workingFile As Framework.DataFileNS.DataFile = dataFile.Clone
      Randomize(Now.Ticks)

      'Take the starting point
      For Each variable As XParameter In variables
        ' Every variable starts at its Max, so an upward step is clamped back to Max until the
        ' variable has been moved down.
        Dim element As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(workingFile.Data, variable.XPath)
        Utilities.DataModelUtilities.UtilDataModelIO.SetDouble(element, variable.Max)
      Next

      Dim maxIterations As Integer = 100
      ' 99999 acts as an unset score, so the first scored trial counts as an improvement whenever
      ' its penalty is lower than that.
      Dim penalty As Double = 99999
      Dim previousPenalty As Double = 99999
      ' accuracy must be 1 to 7, and other values throw an index error; for example, 3 gives a
      ' tolerance of 0.5, and the search stops once the summed penalty is at or below it.
      Dim tolerance As Double = {10, 1, 0.5, 0.1, 0.05, 0.01, 0.001}(accuracy - 1)

      Dim frm As New ProgressReporting.ProgressReporter(worker, getListPercentsRnd.Count, "")
      Dim stepCount As Double = 0
      ' Each pass i tries the step list from entry i onward, so each later pass drops the largest
      ' remaining step; the progress reporter counts passes.
      For i = 1 To getListPercentsRnd.Count
        If penalty <= tolerance Then Exit For
        For Each variable As XParameter In variables
          For j = i To getListPercentsRnd.Count
            Dim stepSize As Double
            Dim percent As Double = getListPercentsRnd.Item(j - 1)
            ' -1 means a fixed step of one unit, 0 means a random share of the range, and any
            ' other entry is a percentage of the range; for Min 10 and Max 60, an entry of 75
            ' gives a step of 37.5.
            If percent = -1 Then
              stepSize = 1
            ElseIf percent = 0 Then
              stepSize = (variable.Max - variable.Min) * Rnd()
            Else
              stepSize = (variable.Max - variable.Min) * percent / 100.0
            End If

            Dim K As Integer = 0
            ' Keeps stepping in one direction while each trial lowers the penalty, for at most 100
            ' trials; the K = 0 condition lets the first trial run even though there is nothing to
            ' compare it with.
            While K < maxIterations And (penalty > tolerance And (K = 0 Or penalty < previousPenalty))
              previousPenalty = penalty


              Dim element As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(workingFile.Data, variable.XPath)
              If element Is Nothing Then Throw New Exception(String.Format("Can't find variable {0}", variable.XPath))

              ' min holds the value from before this trial, so a rejected trial can be put back.
              Dim min As Double = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(element)
              Dim mut As Double = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(element) + stepSize



              'Stay within range.
              mut = Math.Min(mut, variable.Max)
              ' Clamping happens after the step, so a step past a bound lands on the bound, and a
              ' trial that changes nothing is still run and scored.
              mut = Math.Max(mut, variable.Min)

              Dim initString = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(element)
              ' Change rules are given the old and new values as text before the new value is
              ' written.
              DataFileRules.RuleRegistry.OnValueChange.OnBeforeChange(workingFile, element, initString.ToString, mut.ToString, True)
              Utilities.DataModelUtilities.UtilDataModelIO.SetDouble(element, mut)
              variable.OptimisedValue = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(element)

              Dim valid As Boolean = False
              ' The copy is refreshed and validated before running; an invalid model or a failed
              ' run leaves valid False, so the step is undone.
              workingFile.RefreshSystem(False, Nothing, False)
              If workingFile.Validator.Valid Then
                If run(workingFile, frm) Then

                  penalty = 0
                  For Each target As ResultTarget In targets
                    Dim targetElement As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(workingFile.Data, target.XPath)
                    Dim achv As Double = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(targetElement)
                    target.Achieved = achv
                    If target.Target <> 0 Then
                      ' A non-zero target adds its percentage miss and a zero target adds its
                      ' absolute miss; target 50 achieved 55 adds 10, and target 0 achieved 3 adds
                      ' 3.
                      penalty += (Math.Abs(target.Achieved - target.Target) / Math.Abs(target.Target)) * 100
                    Else
                      penalty += Math.Abs(target.Achieved - target.Target)
                    End If

                  Next

                  ' Only a strict improvement keeps the step.
                  valid = penalty < previousPenalty
                End If
              End If
              If Not valid Then
                Utilities.DataModelUtilities.UtilDataModelIO.SetDouble(element, min)
                ' Restoring the previous penalty ends the while loop, unless this was the first
                ' trial of a positive step; in that case the sign flips and K returns to 0, so the
                ' same step is tried once downward.
                penalty = previousPenalty

                If K = 0 And stepSize > 0 Then
                  stepSize = -stepSize
                  K = -1
                End If
              End If
              K += 1
            End While

            stepCount += 1
            If stepCount Mod 10 = 0 Then
              ' Progress is reported every tenth step, with the percentage based on the pass
              ' number rather than on steps taken.
              frm.ReportProgress(i / getListPercentsRnd.Count * 100, Localisation.Translator.Translate("Optimising..."))
            End If

            ' Cancellation is checked at every loop level, so one request leaves all three loops.
            If frm.CancellationPending Then Exit For
          Next
          If frm.CancellationPending Then Exit For
        Next
        If frm.CancellationPending Then Exit For
      Next

      'Everything done.
      workingFile.RefreshSystem(False, Nothing, False)
      ' A last run without a progress reporter brings the results in line with the kept values,
      ' since the final trial's run may belong to a step that was undone.
      run(workingFile, Nothing)


      For Each variable As XParameter In variables
        Dim element As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(workingFile.Data, variable.XPath)
        variable.OptimisedValue = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(element)
      Next

      For Each target As ResultTarget In targets
        Dim element As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(workingFile.Data, target.XPath)
        target.Achieved = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(element)
      Next

      frm.ReportProgress(100, Localisation.Translator.Translate("Optimising..."))
    End Using

  End Sub

  ''' <summary>
  ''' Builds a new list on each call; the loops read its count and its entries by position.
  ''' </summary>
  Private Shared Function getListPercentsRnd() As List(Of Double)
    'Percentage mutation
    Return New List(Of Double) From {75, 0, 50, 0, 25, 0, 15, 0, 10, 0, 1, -1, 0.1, 0.01, 0.001}
  End Function

End Class
End Namespace
