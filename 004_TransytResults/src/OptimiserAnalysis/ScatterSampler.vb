' Samples random combinations of input values on a copy of the data file, runs the model for each
' combination, and records the range of every target result. Each sample sets all the variables
' before the refresh and run, so only the targets' Low and High carry over between samples. When
' asked, each accepted sample becomes a tab-separated row in a temporary text file, which is
' opened at the end.
Imports Framework
Imports Framework.DataFileNS
Namespace OptimiserAnalysis
Friend Class ScatterSampler

  Public Shared Sub RunScatter(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal variables As Generic.IList(Of XParameter), ByVal targets As Generic.IList(Of ResultTarget), ByVal sampleSize As Integer, ByVal writeToFile As Boolean, ByVal favourExtremes As Boolean, ByVal worker As ProgressReporting.IWorkerBase)

    Using workingFile As Framework.DataFileNS.DataFile = dataFile.Clone

      For Each target As ResultTarget In targets
        ' Low and High are reset before sampling; Low starts high, so the first result below
        ' 999999 replaces it.
        target.Low = 999999
        target.High = 0
      Next

      Randomize(Now.Ticks)

      ' sampleSize must be 1 to 7; for example, 3 gives 200 samples.
      Dim num As Integer = {50, 100, 200, 500, 1000, 2000, 4000}(sampleSize - 1)
      Dim frm As New ProgressReporting.ProgressReporter(worker, num, "")

      'Now try random start points
      Dim fileName2 As String = My.Computer.FileSystem.GetTempFileName & ".txt"

      Dim stringWriter As System.IO.TextWriter = Nothing
      If writeToFile Then stringWriter = My.Computer.FileSystem.OpenTextFileWriter(fileName2, False)

      Dim headings2 As String = ""
      For Each variable As XParameter In variables
        headings2 &= variable.DisplayName & vbTab
      Next
      ' The two extra tabs leave an empty column between inputs and results, and each row adds the
      ' same gap.
      headings2 &= vbTab & vbTab

      For Each target As ResultTarget In targets
        headings2 &= target.DisplayName & vbTab
      Next
      If writeToFile Then stringWriter.WriteLine(headings2) : stringWriter.WriteLine("")

      For i = 0 To num - 1


        Dim s As String = ""
        For Each variable As XParameter In variables
          Dim element As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(workingFile.Data, variable.XPath)
          Dim value As Double
          Dim extremeChance As Double
          If favourExtremes Then
            extremeChance = 0.3
          Else
            extremeChance = 0
          End If

          ' With favourExtremes on, a value is Min 30% of the time, Max in 30% of the remaining
          ' 70% (21%), and uniform otherwise; with it off, Rnd() is never below 0, so every value
          ' is uniform.
          If Rnd() < extremeChance Then
            value = variable.Min
          ElseIf Rnd() < extremeChance Then
            value = variable.Max
          Else
            value = variable.Min + Rnd() * (variable.Max - variable.Min)
          End If

          Dim original As Double = Utilities.DataModelUtilities.UtilDataModelIO.GetDouble(element)
          DataFileRules.RuleRegistry.OnValueChange.OnBeforeChange(workingFile, element, original.ToString, value.ToString, True)
          Utilities.DataModelUtilities.UtilDataModelIO.SetDouble(element, value)
          ' The written value is converted with ConvertValue against the original data file, not
          ' the copy.
          s &= ParameterValueReader.ConvertValue(dataFile, element, value) & vbTab
        Next
        s &= vbTab & vbTab

        Dim valid As Boolean = False

        workingFile.RefreshSystem(False, Nothing, False)
        If workingFile.Validator.Valid Then
          valid = True
          Dim triedRun As Boolean = workingFile.Runner.Execute(True, Animation.ModelRunner.RunMode.Interactive, False, frm, True)

          For Each target As ResultTarget In targets
            Dim element As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(workingFile.Data, target.XPath)
            Dim value As Double = ResultTarget.ReadValue(element)
            ' Low and High take every result read once the model validates, even when the run
            ' failed.
            target.Low = Math.Min(target.Low, value)
            target.High = Math.Max(target.High, value)

            If triedRun Then
              If value >= target.CaptureMin And value <= target.CaptureMax Then
                s &= ParameterValueReader.ConvertValue(dataFile, element, value) & vbTab
              Else
                ' A result outside the capture window keeps the whole row out of the file, whereas
                ' a failed run writes *ERROR* and the row is still written.
                valid = False
              End If
            Else
              s &= "*ERROR*" & vbTab
            End If
          Next
        End If

        If writeToFile Then
          If valid Then
            stringWriter.WriteLine(s)
          End If
        End If

        If frm.CancellationPending Then
          Exit For
        End If

        ' Reports at samples 0, 10, 20 and so on; with 200 samples, sample 50 reports 25%.
        If i Mod 10 = 0 Then
          Dim percentDone As Integer = CInt(100 * i / num)
          frm.ReportProgress(percentDone, Localisation.Translator.Translate("Scattering..."))
        End If
      Next
      frm.ReportProgress(100, Localisation.Translator.Translate("Scattering..."))

      'Everything done.
      If writeToFile Then
        stringWriter.Close()
        ' Opens the temporary file with whatever program the system associates with .txt.
        Process.Start(fileName2)
      End If

    End Using
  End Sub

End Class
End Namespace
