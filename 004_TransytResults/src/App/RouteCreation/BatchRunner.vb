' Runs every supported traffic-model file under a chosen folder and appends one CSV row per run to
' a timestamped log. RunBatch creates the log and walks the folder plus two levels of subfolders
' through RunFilesInDirectory, which calls RunFile twice for each file. RunFile picks an importer
' by file extension, registers the loaded file with FileManager, can force PDM modelling, and
' hands the file to RunModel. RunModel validates and executes the file, then returns the
' performance index, a timestamp and the run time. The shared lastException carries any import
' exception from the loaders into RunFile's result, so RunFile clears it before each load.
Imports App.Common
Imports App.Common.AppState
Imports App.Utilities
Imports TransytImport
Imports ProgressReporting
Imports Animation
Imports TransytResults
Imports MeasureModel
Imports TRANSYT.DataFileNS
Imports Framework.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports FrameworkModelUnits.Flow

Namespace App.RouteCreation
Class BatchRunner

    ''' <summary>
    ''' Holds the exception caught by the most recent loader. RunFile resets it at the start of
    ''' every call and returns it as the fifth tuple item, so it describes only the current file.
    ''' </summary>
    Private Shared lastException As Exception = Nothing

    ''' <summary>
    ''' Entry point for a batch. The log path is built once here and passed down, so every row from
    ''' every folder goes into the same CSV file, which is opened in Notepad-style fashion by the
    ''' shell when the run ends.
    ''' </summary>
    Public Shared Sub RunBatch(ByVal path As String)

        Dim strTimeAndDate As String
        Dim strNow As String
        Dim strBatchRunFileLog As String

        Dim strPath As String

        ' Date.Now.ToString is culture-formatted, so the slashes and colons are replaced with
        ' dashes to keep the stamp usable as part of a file name.
        strTimeAndDate = Date.Now.ToString()
        strNow = strTimeAndDate.Replace("/", "-")
        strBatchRunFileLog = strNow.Replace(":", "-")

        ' The log name combines the target folder, the first seven characters of the application
        ' display name (Left returns the whole name if it is shorter) and the cleaned timestamp.
        strPath = String.Format("{0}/Log - {1} - {2}.csv", path, Left(AppHost.ElvitroApplication.ApplicationDisplayName, 7), strBatchRunFileLog)
        ' Opened in append mode and closed straight away, so the header line is on disk before any
        ' model run starts, and later writers can reopen the same path.
        Dim output As New IO.StreamWriter(strPath, True)
        output.WriteLine(String.Format("{0} Batch Running Files in {1}", AppHost.ElvitroApplication.ApplicationDisplayName, path))
        output.Close()

        Dim dirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(path)

        ' Only the root folder and two levels below it are visited; folders nested three or more
        ' levels deep are not scanned.
        RunFilesInDirectory(strPath, dirInfo)

        For Each _dirInfo As IO.DirectoryInfo In dirInfo.GetDirectories()
            RunFilesInDirectory(strPath, _dirInfo)
            For Each _dirInfo2 As IO.DirectoryInfo In _dirInfo.GetDirectories()
                RunFilesInDirectory(strPath, _dirInfo2)
            Next
        Next

        MsgBox("Batch Run Complete")

        ' Process.Start with a file path opens the log in whatever program the system associates
        ' with .csv files.
        Process.Start(strPath)

    End Sub

    ''' <summary>
    ''' Runs each file in the folder twice: once with default options and once with EnableOpt and
    ''' RunDetail both True, always in evaluate mode, and writes a row after each run that returns a
    ''' result.
    ''' </summary>
    Private Shared Sub RunFilesInDirectory(ByVal strPath As String, folder As IO.DirectoryInfo)

        Dim evaluateMode As Boolean = True

        For Each fileItem As IO.FileInfo In folder.GetFiles()

            Dim EnableOpt As Boolean = False
            ' The two skipped optional arguments default to False, so this pass sets the network
            ' traffic model to ForceToPDM rather than LinkByLinkPDM.
            Dim resultTuple = RunFile(folder, fileItem, , , evaluateMode)


            ' RunFile returns Nothing both for unsupported extensions and for failed imports, so
            ' such files produce no row at all.
            If Not resultTuple Is Nothing Then

                ' Row layout: folder, file name, performance index or error code, message,
                ' timestamp, run time, EnableOpt flag. Commas in folder and file names become
                ' spaces so they cannot split a field. The exception in Item5 is not written.
                Dim wod = New CommaSeparatedList(False)

                wod.Add(folder.Name.Replace(",", " "))
                wod.Add(fileItem.Name.Replace(",", " "))
                wod.Add(CStr(resultTuple.Item1))
                wod.Add(resultTuple.Item2)
                wod.Add(resultTuple.Item3)
                wod.Add(resultTuple.Item4)
                wod.Add(CStr(EnableOpt))
                ' Each row reopens and closes the log so earlier rows stay on disk if a later run
                ' fails. A failure while writing is caught and ignored, and that row is lost.
                Try
                    Dim output As New IO.StreamWriter(strPath, True)
                    output.WriteLine(wod.ToString())

                    output.Close()
                Catch

                End Try

            End If

            EnableOpt = True
            resultTuple = RunFile(folder, fileItem, True, True, evaluateMode)
            If Not resultTuple Is Nothing Then

                Dim wod = New CommaSeparatedList(False)

                wod.Add(folder.Name.Replace(",", " "))
                wod.Add(fileItem.Name.Replace(",", " "))
                wod.Add(CStr(resultTuple.Item1))
                wod.Add(resultTuple.Item2)
                wod.Add(resultTuple.Item3)
                wod.Add(resultTuple.Item4)
                wod.Add(CStr(EnableOpt))
                Try

                    ' EnableOpt is True at this point, so the second argument also means append.
                    Dim output As New IO.StreamWriter(strPath, EnableOpt)
                    output.WriteLine(wod.ToString())

                    output.Close()
                Catch

                End Try

            End If

        Next

    End Sub

    ''' <summary>
    ''' Result tuple: performance index or negative error code, message, timestamp, run time, and
    ''' any import exception. The RunDetail flag only matters when Evaluate is True.
    ''' </summary>
    Public Shared Function RunFile(folder As IO.DirectoryInfo, fileItem As IO.FileInfo, Optional EnableOpt As Boolean = False, Optional RunDetail As Boolean = False, Optional Evaluate As Boolean = False) As Tuple(Of Double, String, String, String, Exception)
        lastException = Nothing
        Dim loadedFile As DataFile = Nothing
        Dim isTransytFile As Boolean = False

        ' Matching is case-insensitive because the path is lowered first. A name ending in
        ' "work.dat" is not loaded and falls through to the Nothing return.
        If fileItem.FullName.ToLower.EndsWith(".dat") And Not fileItem.FullName.ToLower.EndsWith("work.dat") Then
            loadedFile = LoadFile(fileItem.FullName)
            isTransytFile = True
        ElseIf fileItem.FullName.ToLower.EndsWith(".t13") Then
            loadedFile = LoadT13(fileItem.FullName)
            isTransytFile = True
        ElseIf fileItem.FullName.ToLower.EndsWith(".t14") Then
            loadedFile = LoadT14(fileItem.FullName)
            isTransytFile = True
        ElseIf fileItem.FullName.ToLower.EndsWith(".t15") Then
            loadedFile = LoadT15File(fileItem.FullName)
            isTransytFile = True
        End If

        If Not isTransytFile Then
            Return Nothing
        End If

        ' A loader returns Nothing after it catches an exception, so a failed import skips the run
        ' and reaches the final Return Nothing.
        If Not loadedFile Is Nothing Then
            ' The file is registered and made current before it is changed or run. It is removed
            ' from FileManager and disposed after the run so it does not stay loaded between batch
            ' files.
            FileManager.ProcessNewFile(loadedFile, False)
            FileManager.SetCurrentFile(loadedFile, True, True)

            If Evaluate Then

                ' CType raises InvalidCastException if the loaded object is not a DataFileTransyt.
                Dim transytDataFile As DataFileTransyt = CType(loadedFile, DataFileTransyt)
                transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value = True
                transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.ForceToPDM

                ' Every traffic stream on every arm, and every link below, is switched to PDM both
                ' in its active model and in its chosen model. The current values read first do
                ' not feed into anything.
                For Each armItem In transytDataFile.TransytData.Network.Arms.Arms
                    For Each sec In armItem.TrafficStreams.TrafficStreams

                        Dim CurrentModel As Int32 = sec.Modelling.TrafficModel.Value
                        Dim CurrentActive As Int32 = sec.Modelling.TrafficModelActive.Value

                        sec.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.PDM
                        sec.Modelling.TrafficModel.Value = TrafficModelSetting.TrafficModelType.PDM
                    Next

                Next

                For Each linkItem In transytDataFile.TransytData.Network.Links.Links
                    Dim CurrentModel As Int32 = linkItem.Modelling.TrafficModel.Value
                    Dim CurrentActive As Int32 = linkItem.Modelling.TrafficModelActive.Value

                    linkItem.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.PDM
                    linkItem.Modelling.TrafficModel.Value = TrafficModelSetting.TrafficModelType.PDM
                Next

                ' This overrides the network model set a few lines earlier: RunDetail picks
                ' LinkByLinkPDM, otherwise ForceToPDM is kept.
                If RunDetail Then
                    CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.LinkByLinkPDM
                Else
                    CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.ForceToPDM
                End If

            End If

            Dim tupleResult = RunModel(loadedFile)

            If Not loadedFile Is Nothing Then
                FileManager.RemoveFile(loadedFile)
                loadedFile.Dispose()
            End If

            ' The import exception is attached here, after the run. lastException is always
            ' Nothing on this path, because loading succeeded.
            Return New Tuple(Of Double, String, String, String, Exception)(tupleResult.Item1, tupleResult.Item2, tupleResult.Item3, tupleResult.Item4, lastException)

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Error codes come back in Item1 with a message in Item2: -9999997 for no file, -9999999 for
    ''' validation problems, -9999998 for a failed run. On success, Item1 is the performance index,
    ''' Item3 is the timestamp and Item4 is the elapsed run time.
    ''' </summary>
    Private Shared Function RunModel(loadedFile As DataFile) As Tuple(Of Double, String, String, String)
        If loadedFile Is Nothing Then
            Return New Tuple(Of Double, String, String, String)(-9999997.0, "Import Failed", "", "")
        End If

        If Not loadedFile.Validator.Valid Then

            Dim strFailedToValidate = ""
            For Each issue In loadedFile.Validator.Errors
                ' Commas are removed from each problem and one is appended after it, so each
                ' problem lands in its own CSV column after the "Validation Errors" column, with a
                ' trailing empty field.
                strFailedToValidate = strFailedToValidate + issue.Problem.Replace(",", "") + ","
            Next
            Return New Tuple(Of Double, String, String, String)(-9999999.0, "Validation Errors," + strFailedToValidate, "", "")
        End If

        ' A True result from AllowsHardRefresh(True) is reported with the validation code as well,
        ' so the file is not run.
        If CType(loadedFile, DataFileTransyt).AllowsHardRefresh(True) Then

            Return New Tuple(Of Double, String, String, String)(-9999999.0, "Validation Errors (Due to Evaluation Mode)", "", "")
        End If

        ' DebugMode is switched off only around the execute call. Afterwards it is set to True
        ' whatever it was before.
        DebugMode = False

        Dim monitor As New ProgressReporter(Nothing, 1, "")

        Dim ItemTransytDataFile As DataFileTransyt = CType(loadedFile, DataFileTransyt)

        ' Path segment results and PDM profile data are switched off on this loaded copy before
        ' the run.
        ItemTransytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value = False
        ItemTransytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.GeneratePDMProfileData.Value = False
        Dim strTimeAndDate As String = Date.Now().ToString()
        Dim strNow As String = strTimeAndDate.Replace("/", "-")
        Dim strNow2 As String = strNow.Replace(":", "-")

        Dim Sw As System.Diagnostics.Stopwatch = New Stopwatch()
        Sw.Start()
        Dim result As Boolean = loadedFile.Runner.Execute(True, ModelRunner.RunMode.Background, False, monitor, True)
        Sw.Stop()

        Dim ts As TimeSpan = Sw.Elapsed()
        ' Hundredths of a second come from Milliseconds divided by 10 and rounded by the "00"
        ' format. For example, 1234 ms gives Seconds 1 and Milliseconds 234, so 23.4 becomes "23"
        ' and the result is "00:00:01.23".
        Dim RunTime As String = String.Format("{0:00}:{1:00}:{2:00}.{3:00}", ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds / 10)
        DebugMode = True
        If Not result Then
            Return New Tuple(Of Double, String, String, String)(-9999998.0, "Run Failed", "", "")
        End If

        ' The returned value is the performance index from element 1 of NetworkResultss, read
        ' after a successful run.
        Dim indexValue = CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkResultss(1).Advanced.PerformanceIndex.Value

        Return New Tuple(Of Double, String, String, String)(indexValue, String.Empty, strNow2, RunTime)

    End Function

    ''' <summary>
    ''' Uses the same checks and error codes as RunModel. It then forces CTM with AutoRedistribute
    ''' on and a vehicle flow scaling factor of 200, and sets a queue limit on every stream and link
    ''' from its length and saturation flow. It runs the model four times and returns the index from
    ''' the last run, with timing taken only from the interactive run.
    ''' </summary>
    Private Shared Function RunTwice(loadedFile As DataFile, CpiQueueBlock As Boolean) As Tuple(Of Double, String, String, String)
        If loadedFile Is Nothing Then
            Return New Tuple(Of Double, String, String, String)(-9999997.0, "Import Failed", "", "")
        End If

        If Not loadedFile.Validator.Valid Then

            Dim strFailedToValidate = ""
            For Each issue In loadedFile.Validator.Errors
                strFailedToValidate = strFailedToValidate + issue.Problem.Replace(",", "") + ","
            Next
            Return New Tuple(Of Double, String, String, String)(-9999999.0, "Validation Errors," + strFailedToValidate, "", "")
        End If

        If CType(loadedFile, DataFileTransyt).AllowsHardRefresh(True) Then

            Return New Tuple(Of Double, String, String, String)(-9999999.0, "Validation Errors (Due to Evaluation Mode)", "", "")
        End If

        Dim monitor As New ProgressReporter(Nothing, 1, "")

        Dim ItemTransytDataFile As DataFileTransyt = CType(loadedFile, DataFileTransyt)

        ItemTransytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value = False
        ItemTransytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.GeneratePDMProfileData.Value = False
        ItemTransytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.AutoRedistribute.Value = True
        ItemTransytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.ForceToCTM
        ItemTransytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.VehicleFlowScalingFactor.Value = 200

        For Each armItem In ItemTransytDataFile.TransytData.Network.Arms.Arms
            For Each sec In armItem.TrafficStreams.TrafficStreams

                Dim CurrentModel As Int32 = sec.Modelling.TrafficModel.Value
                Dim CurrentActive As Int32 = sec.Modelling.TrafficModelActive.Value

                sec.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
                sec.Modelling.TrafficModel.Value = TrafficModelSetting.TrafficModelType.CTM

                ' The larger of the cell saturation flow and the saturation flow per hour is used.
                Dim SaturationFlow = sec.CellSaturationFlow.Value.Hour
                If SaturationFlow < sec.SaturationFlow.Value.Hour Then
                    SaturationFlow = sec.SaturationFlow.Value.Hour
                End If

                Dim CronaUnitFlow As Double = 9.400705052878966E-05
                Dim SaturationFlowMovesThoroughCell = SaturationFlow
                Dim CronaLength = sec.Length.Value.Metre
                ' Queue limit = length in metres × the fixed factor × the chosen flow. For
                ' example, 100 m at 1800 per hour gives 100 × 9.4007e-05 × 1800 ≈ 16.92.
                sec.Modelling.QueueLimit.Value = New Occupancy(CronaLength * CronaUnitFlow * SaturationFlowMovesThoroughCell)
                ' With CpiQueueBlock the limit is enforced with an excess queue penalty of 100.
                ' Without it, the limit value is still stored but switched off with a penalty of
                ' 0.
                If CpiQueueBlock Then
                    sec.Modelling.HasQueueLimit.Value = True
                    sec.Modelling.ExcessQueuePenalty.Value = 100
                Else
                    sec.Modelling.HasQueueLimit.Value = False
                    sec.Modelling.ExcessQueuePenalty.Value = 0
                End If
            Next
        Next

        For Each linkItem In ItemTransytDataFile.TransytData.Network.Links.Links

            Dim CurrentModel As Int32 = linkItem.Modelling.TrafficModel.Value
            Dim CurrentActive As Int32 = linkItem.Modelling.TrafficModelActive.Value

            linkItem.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
            linkItem.Modelling.TrafficModel.Value = TrafficModelSetting.TrafficModelType.CTM

            Dim SaturationFlow = linkItem.CellSaturationFlow.Value.Hour
            If SaturationFlow < linkItem.SaturationFlow.Value.Hour Then
                SaturationFlow = linkItem.SaturationFlow.Value.Hour
            End If

            Dim CronaUnitFlow As Double = 9.400705052878966E-05
            Dim SaturationFlowMovesThoroughCell = SaturationFlow
            Dim CronaLength = linkItem.Length.Value.Metre

            linkItem.Modelling.QueueLimit.Value = New Occupancy(CronaLength * CronaUnitFlow * SaturationFlowMovesThoroughCell)

            If CpiQueueBlock Then
                linkItem.Modelling.HasQueueLimit.Value = True
                linkItem.Modelling.ExcessQueuePenalty.Value = 100
            Else
                linkItem.Modelling.HasQueueLimit.Value = False
                linkItem.Modelling.ExcessQueuePenalty.Value = 0
            End If

        Next

        Dim strTimeAndDate As String = Date.Now().ToString()
        Dim strNow As String = strTimeAndDate.Replace("/", "-")
        Dim strNow2 As String = strNow.Replace(":", "-")

        Dim Sw As System.Diagnostics.Stopwatch = New Stopwatch()


        Dim result As Boolean

        ' This first background run's return value is not checked. Only the interactive run below
        ' decides the "Run Failed" outcome.
        loadedFile.Runner.Execute(True, ModelRunner.RunMode.Background, False, monitor, True)
        ' Setup Data
        Dim indexValue = CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkResultss(1).Advanced.PerformanceIndex.Value

        Sw.Start()
        ' Only this interactive execution is inside the stopwatch, so RunTime excludes the three
        ' background runs.
        result = loadedFile.Runner.Execute(True, ModelRunner.RunMode.Interactive, False, monitor, True)

        Sw.Stop()

        Dim ts As TimeSpan = Sw.Elapsed()
        Dim RunTime As String = String.Format("{0:00}:{1:00}:{2:00}.{3:00}", ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds / 10)

        indexValue = CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkResultss(1).Advanced.PerformanceIndex.Value

        loadedFile.Runner.Execute(True, ModelRunner.RunMode.Background, False, monitor, True)

        indexValue = CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkResultss(1).Advanced.PerformanceIndex.Value

        ' Queue limits and penalties are cleared on every stream and link before the final
        ' background run, whose index becomes the returned value.
        For Each armItem In ItemTransytDataFile.TransytData.Network.Arms.Arms
            For Each sec In armItem.TrafficStreams.TrafficStreams

                Dim CurrentModel As Int32 = sec.Modelling.TrafficModel.Value
                Dim CurrentActive As Int32 = sec.Modelling.TrafficModelActive.Value

                sec.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
                sec.Modelling.TrafficModel.Value = TrafficModelSetting.TrafficModelType.CTM
                sec.Modelling.HasQueueLimit.Value = False
                sec.Modelling.ExcessQueuePenalty.Value = 0

            Next
        Next

        For Each linkItem In ItemTransytDataFile.TransytData.Network.Links.Links

            Dim CurrentModel As Int32 = linkItem.Modelling.TrafficModel.Value
            Dim CurrentActive As Int32 = linkItem.Modelling.TrafficModelActive.Value

            linkItem.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
            linkItem.Modelling.TrafficModel.Value = TrafficModelSetting.TrafficModelType.CTM
            linkItem.Modelling.HasQueueLimit.Value = False
            linkItem.Modelling.ExcessQueuePenalty.Value = 0

        Next

        loadedFile.Runner.Execute(True, ModelRunner.RunMode.Background, False, monitor, True)

        indexValue = CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkResultss(1).Advanced.PerformanceIndex.Value

        DebugMode = True
        If Not result Then
            Return New Tuple(Of Double, String, String, String)(-9999998.0, "Run Failed", "", "")
        End If

        Dim indexValueFinal = CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkResultss(1).Advanced.PerformanceIndex.Value

        Return New Tuple(Of Double, String, String, String)(indexValueFinal, String.Empty, strNow2, RunTime)

    End Function

    ''' <summary>
    ''' Loads with Transyt12CardImporter. Any exception is stored in lastException and turned into a
    ''' Nothing return, which RunFile treats as a skipped file.
    ''' </summary>
    Private Shared Function LoadFile(strFileName As String) As DataFile

        Dim loadedFile As DataFile = Nothing
        Try
            loadedFile = (New Transyt12CardImporter()).LoadDataFile(strFileName, True)
        Catch ex As Exception
            lastException = ex
            Return Nothing
        End Try


        Return loadedFile
    End Function


    ''' <summary>
    ''' Loads with TableDataImporter. Failures are handled the same way as in LoadFile.
    ''' </summary>
    Private Shared Function LoadT13(strFileName As String) As DataFile

        Dim loadedFile As DataFile = Nothing
        Try
            loadedFile = (New TableDataImporter).LoadDataFile(strFileName, True)
        Catch ex As Exception
            lastException = ex
            Return Nothing
        End Try

        Return loadedFile
    End Function

    ''' <summary>
    ''' Loads with TransytTableImporter. Failures are handled the same way as in LoadFile.
    ''' </summary>
    Private Shared Function LoadT14(strFileName As String) As DataFile

        Dim loadedFile As DataFile = Nothing
        Try
            loadedFile = (New TransytTableImporter).LoadDataFile(strFileName, True)
        Catch ex As Exception
            lastException = ex
            Return Nothing
        End Try

        Return loadedFile
    End Function


    ''' <summary>
    ''' Tries Transyt12Importer, then Transyt15Importer, and falls back to constructing a
    ''' DataFileTransyt from the path. An exception at any stage stops the chain, is stored in
    ''' lastException and gives Nothing.
    ''' </summary>
    Private Shared Function LoadT15File(strFileName As String) As DataFile
        Dim loadedFile As DataFile = Nothing
        Dim autoMode As Boolean = True

        Try

            loadedFile = (New Transyt12Importer).LoadDataFile(strFileName, autoMode)
            If Not loadedFile Is Nothing Then
                Return loadedFile
            End If

            loadedFile = (New Transyt15Importer).LoadDataFile(strFileName, autoMode)
            If Not loadedFile Is Nothing Then
                Return loadedFile
            End If

            Return New DataFileTransyt(strFileName, autoMode)
        Catch ex As Exception
            lastException = ex
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Accepts .dat files (except names ending "work.dat"), .t13 and .t14. RunFile also loads .t15
    ''' files, which this check does not include.
    ''' </summary>
    Public Shared Function IsSupportedFile(fileItem As IO.FileInfo) As Boolean
        IsSupportedFile = False

        If fileItem.FullName.ToLower().EndsWith(".dat") And Not fileItem.FullName.ToLower().EndsWith("work.dat") Then
            IsSupportedFile = True
        ElseIf fileItem.FullName.ToLower.EndsWith(".t13") Then
            IsSupportedFile = True
        ElseIf fileItem.FullName.ToLower.EndsWith(".t14") Then
            IsSupportedFile = True
        End If

    End Function

End Class
End Namespace
