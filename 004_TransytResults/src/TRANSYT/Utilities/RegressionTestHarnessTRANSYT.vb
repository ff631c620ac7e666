' Connects TRANSYT data files to a batch regression harness through the IFileHandler interface. It
' covers which files qualify, by extension and by name. It also covers how a file is loaded and
' run, and how the options are adjusted before saving. Result paths written under the Summary
' section are remapped to their Advanced or FlowsAndSignals locations. ComputeScore decides
' whether the old or the new value of a compared result is returned, and CheckIssue and GetLines
' filter validation messages.
Imports Framework.DataFileNS
Imports TRANSYT.DataFileNS

Namespace TRANSYT.Utilities
    Public Class RegressionTestHarnessTRANSYT
        Implements FileUpdateBatch.IFileHandler

        Public Function OpenFile(fileInfo As System.IO.FileInfo) As Framework.DataFileNS.DataFile Implements FileUpdateBatch.IFileHandler.OpenFile

            Dim transyt As Framework.DataFileNS.DataFile = Nothing
            ' Any exception from loading is swallowed, so a file that fails to load yields Nothing
            ' rather than an error, and callers must allow for that.
            Try
                transyt = App.FileLoading.DataFileUtilities.UtilDataFile.LoadFile(fileInfo.FullName, True)

            Catch

            End Try
            Return transyt
        End Function

        Public Function IsValid(dataFile As Framework.DataFileNS.DataFile) As Boolean Implements FileUpdateBatch.IFileHandler.IsValid
            'Ensure that regression options match default = Stop on any error or warning unless expecting it.
            Dim transyt As DataFileTransyt = dataFile
            ' The match is case-sensitive. Only descriptions containing "MUST OPTIMISE" run in
            ' Interactive mode; every other file runs in Background, with all other arguments the
            ' same.
            If transyt.TransytData.FileDescription.Description.Value.Contains("MUST OPTIMISE") Then
                Return dataFile.Runner.Execute(True, Animation.ModelRunner.RunMode.Interactive, True, New ProgressReporting.ProgressReporter(Nothing, 1, ""), True)
            Else
                Return dataFile.Runner.Execute(True, Animation.ModelRunner.RunMode.Background, True, New ProgressReporting.ProgressReporter(Nothing, 1, ""), True)
            End If
        End Function

        Public Function GetFileNames() As List(Of String) Implements FileUpdateBatch.IFileHandler.GetFileNames
            ' ".t16" also matters in ComputeScore, which treats files with that extension
            ' differently.
            Return New List(Of String)({".dat", ".t13", ".t14", ".t15", ".t16"})
        End Function

        Public Function GetFormat() As String Implements FileUpdateBatch.IFileHandler.GetFormat
            ' A value from the environment is trimmed, so "  .resX " becomes ".resX". A value that
            ' is blank or only whitespace falls back to ".resT16".
            If Not Environment.GetEnvironmentVariable("regressionResultsExtension") Is Nothing Then
                Dim overrideExtension As String = Environment.GetEnvironmentVariable("regressionResultsExtension").Trim

                If overrideExtension.Length > 0 Then
                    Console.WriteLine($"Using results file extension: {overrideExtension}")
                    Return overrideExtension
                End If
            End If

            Return ".resT16"
        End Function

        Public Function GetExtension(path As String) As String Implements FileUpdateBatch.IFileHandler.GetExtension

            ' The three specific Summary entries must move to Advanced before the general Summary
            ' rename runs. Otherwise "]/Summary/PerformanceIndex" would end up as
            ' "]/FlowsAndSignals/PerformanceIndex".
            If path.Contains("]/Summary/CostOfPenalties") Then
                path = path.Replace("]/Summary/CostOfPenalties", "]/Advanced/CostOfPenalties")
            End If

            If path.Contains("]/Summary/UnweightedPerformanceIndex") Then
                path = path.Replace("]/Summary/UnweightedPerformanceIndex", "]/Advanced/UnweightedPerformanceIndex")
            End If

            If path.Contains("]/Summary/PerformanceIndex") Then
                path = path.Replace("]/Summary/PerformanceIndex", "]/Advanced/PerformanceIndex")
            End If

            If path.Contains("]/Summary/") Then
                path = path.Replace("]/Summary/", "]/FlowsAndSignals/")
            End If


            Return path
        End Function

        ''' <summary>
        ''' Every branch returns valueV16Value except the last one. For example, a path ending in
        ''' "PracticalReserveCapacity" with a V16 value of 999999 and a V14 value of 9999999999
        ''' returns 999999.
        ''' </summary>
        Public Function ComputeScore(valuePath As String, attributeV14Value As Double, valueV16Value As Double, fileNameBeingTranslated As String) As Double Implements FileUpdateBatch.IFileHandler.ComputeScore
            If valuePath.EndsWith("PracticalReserveCapacity") AndAlso valueV16Value = 999999 And attributeV14Value = 9999999999 Then
                Return valueV16Value
            ElseIf valuePath.Contains("WastedTime") Then
                Return valueV16Value
            ElseIf valuePath.Contains("MaxQueueStorage") AndAlso valueV16Value = 10 Then
                Return valueV16Value
            ElseIf valuePath.Contains("LTSWithHighestDOS") Or valuePath.Contains("LTSWithWorstSignalisedPRC") Or valuePath.Contains("LTSWithWorstOverallPRC") Then
                Return valueV16Value

            ElseIf valuePath.Contains("/TRANSYTDATA/TRANSYTNetwork/NetworkResults") And valuePath.Contains("QueuesAndBlocking/MaxQueueStorage") Then
                Return valueV16Value
            ElseIf valuePath.EndsWith("LastRunTimeTaken") Or valuePath.EndsWith("LastRunNumberOfTrials") Then
                Return valueV16Value

            ElseIf Not (fileNameBeingTranslated.ToLower.EndsWith(".t16")) AndAlso Not valuePath.Contains("PerformanceIndex") Then
                Return valueV16Value
            Else
                Return attributeV14Value

            End If


        End Function

        Private Function IFileHandler_GetLines(dataFile As Framework.DataFileNS.DataFile) As List(Of String) Implements FileUpdateBatch.IFileHandler.GetLines
            Dim messageList As New List(Of String)
            ' The message is added only when two conditions hold: no Error2-severity issues remain
            ' after removing those the application harness's CheckIssue accepts, and
            ' AllowsHardRefresh(True) is true. Otherwise the list stays empty.
            If dataFile.Validator.Errors.Where(Function(m) m.SeverityValue = ValidationResults.ViewMode.Error2 AndAlso Not App.Common.AppHost.ElvitroApplication.RegressionTestHarness.CheckIssue(m)).Count = 0 AndAlso CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt).AllowsHardRefresh(True) Then
                'No Framework errors, but there are TRANSYT Evaluation errors
                messageList.Add("Evaluation Errors are Present, Unable to Run File")

            End If
            Return messageList
        End Function

        Public Function CanOpen(fileInfo As System.IO.FileInfo) As Boolean Implements FileUpdateBatch.IFileHandler.CanOpen
            ' The check is case-insensitive and tests the whole path, so "Network.dat" is also
            ' rejected, because "network.dat" ends in "work.dat".
            If fileInfo.FullName.ToLower.EndsWith("work.dat") Then
                Return False

            Else
                Return True

            End If

        End Function

        Public Sub SaveFile2(dataFile As Framework.DataFileNS.DataFile, fileInfo As System.IO.FileInfo) Implements FileUpdateBatch.IFileHandler.SaveFile2
            Dim transytData = CType(dataFile, DataFileTransyt).TransytData

            ' Negative seeds are replaced with 42, while zero and positive seeds are kept. Only
            ' the in-memory options change here; nothing is written to fileInfo.
            If transytData.Options.LaneSimulationOptions.RandomSeed.Value < 0 Then
                transytData.Options.LaneSimulationOptions.RandomSeed.Value = 42
            End If
            ' StopCriteria is set to 5 on every call, whatever its earlier value.
            transytData.Options.LaneSimulationOptions.StopCriteria.Value = 5

        End Sub

        Public Function CheckIssue(anError As Framework.FileValidation.FileValidatorIssue) As Boolean Implements FileUpdateBatch.IFileHandler.CheckIssue
            ' Case-insensitive substring checks accept the two "names are not unique" problems,
            ' and every other issue returns False.
            If anError.Problem.ToLower.Contains("demand set names are not unique") Then
                Return True

            End If
            If anError.Problem.ToLower.Contains("analysis set names are not unique") Then
                Return True

            End If

            Return False
        End Function


    End Class
End Namespace
