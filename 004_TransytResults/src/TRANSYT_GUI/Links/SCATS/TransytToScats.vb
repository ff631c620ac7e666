' Imports SCATS detector counts as link total flows in a TRANSYT data file. Import shows a dialog
' and sends the choice either to ImportVolumeFiles, which reads one volume file per controller
' stream through ReadVolumeFlows, or to ImportDumpFile, which reads one dump file for all
' controllers through ReadDumpFlows. Both readers keep only rows whose timestamp FindTimeSlot
' places inside the peak window, then average each detector's counts into a per-minute flow tagged
' with an error flag. The import functions then add up the detectors listed on each link with
' SumDetectorFlows and write that sum as the link's total flow. Finally they refresh the data file
' and return the message text and style that Import shows.
Imports App.Base
Imports App.Utilities
Imports AuditTrail
Imports Cpdm.Units
Imports Framework.DataFileNS
Imports Framework.DataFileNS.EventLogging
Imports FrameworkModelUnits.Flow
Imports Localisation
Imports ScatsVolumeImport
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT_GUI.Links.SCATS

Public Class TransytToScats

    ''' <summary>
    ''' When True, ReadDumpFlows also writes its grouped peak data to a fixed text file after
    ''' reading.
    ''' </summary>
    Private Shared DebugOutput As Boolean = False

    ''' <summary>
    ''' Entry Point
    ''' </summary>
    Public Shared Sub Import(dataFile As DataFileTransyt)
        ' Both import paths write their flows into the flows object with this index.
        Dim firstPeriodIndex As Integer = 1

        Using frm As New frmTSCATS
        ' A cancelled dialog leaves the data file untouched. Any other result runs exactly one of
        ' the two import paths.
        If frm.ShowDialog() <> DialogResult.Cancel Then
            Dim timePeak As Duration = frm.PeakStart
            Dim peakLength As Duration = frm.PeakLength

            Dim fileDirectory As String = frm.ControllerFileDirectory
            Dim fileFormat As String = frm.ControllerFileFormat
            Dim excludeErrors As Boolean = frm.ExcludeErrorCodes
            Dim dumpFilePath As String = frm.DumpFilePath

            Dim msgResult As Tuple(Of String, MsgBoxStyle)
            ' A dump file path takes priority. The directory and filename format are only used
            ' when no dump path was entered.
            If String.IsNullOrEmpty(dumpFilePath) Then
                msgResult = ImportVolumeFiles(dataFile, fileDirectory, fileFormat, timePeak, peakLength, firstPeriodIndex, excludeErrors)
                UtilityRegistry.UtilUsageTracking.TrackEvent("SCATS volume file import", Nothing, Nothing)
            Else
                msgResult = ImportDumpFile(dataFile, dumpFilePath, timePeak, peakLength, firstPeriodIndex, excludeErrors)
                UtilityRegistry.UtilUsageTracking.TrackEvent("SCATS dump file import", Nothing, Nothing)
            End If

            ' Every outcome of the import functions, including their error tuples, reaches the
            ' user through this one box.
            MsgBox(msgResult.Item1, msgResult.Item2, Translator.Translate("SCATS Flow Import"))
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Import a volume file
    ''' </summary>
    Public Shared Function ReadVolumeFlows(fileName As String, timePeak As Duration, peakLength As Duration, excludeErrorCodes As Boolean) As Dictionary(Of String, Tuple(Of Boolean, UnitFlowPCU))
        ' Known time slots for this file only. FindTimeSlot adds to this list as new times are
        ' found, so the first time seen for a slot becomes that slot's key.
        Dim sl1 As New List(Of Duration)
        Dim reader As New IO.StreamReader(fileName)

        'load in the data for the correct time
        Dim peakData As New Dictionary(Of Duration, List(Of String))
        'column number, detector number
        Dim wordNums As New Dictionary(Of String, Dictionary(Of Integer, String))
        ' While detectorName is True, each non-empty line is read as a row of the detector header
        ' block. An empty line ends the block. The column where the marker text sits is used to
        ' split each row into a row name and its detector names.
        Dim detectorName As Boolean = False
        Dim column As Integer = 0
        Try
        While Not reader.EndOfStream
            Dim line As String = reader.ReadLine()
            Dim words As String() = DelimitedSplitter.SplitCollapsingRepeats(line, " "c)

            ' Header lines are not excluded from the timestamp check below. They are only kept if
            ' their first word also parses as a date.
            If line.Contains("detector(s)...") Then
                detectorName = True
                column = line.IndexOf("detector(s)...")

            ElseIf detectorName Then
                If String.IsNullOrEmpty(line) Then
                    detectorName = False
                Else
                    ' Walks left from the marker column to the nearest space. Everything before
                    ' that space is the row name, and everything after it is the list of detector
                    ' names.
                    Dim ind As Integer = column
                    While line(ind) <> " "c
                        ind -= 1
                    End While
                    ind += 1

                    Dim name = line.Substring(0, ind).Trim
                    ' Row names must be unique. A repeated name makes Add throw, and the exception
                    ' reaches the caller.
                    wordNums.Add(name, New Dictionary(Of Integer, String))

                    ' Detector names are numbered from 1, so that column numbers match word
                    ' positions in a data row, where position 0 holds the timestamp.
                    Dim temp = DelimitedSplitter.SplitCollapsingRepeats(line.Substring(ind), " "c)
                    For ii As Integer = 0 To temp.Length - 1
                        wordNums(name).Add(ii + 1, temp(ii))
                    Next
                End If
            End If


            Dim timeStamp As DateTime
            Dim satisfies As Boolean

            'parse the line if it starts with a number
            If DateTime.TryParse(words(0), timeStamp) Then
                ' The date part is dropped before the slot check, so only the time of day decides
                ' whether a row is inside the peak.
                Dim slot = FindTimeSlot(timePeak, peakLength, sl1, ToTimeOfDay(timeStamp))
                satisfies = slot.IsValid

                If satisfies Then
                    If Not peakData.ContainsKey(slot.Time) Then
                        peakData.Add(slot.Time, New List(Of String))
                    End If
                    peakData(slot.Time).Add(line)
                End If
            End If
        End While
        Finally
            reader.Close()
        End Try

        ' Minutes covered by each slot. For example, a 60-minute peak split over 4 slots gives 15,
        ' which turns a count per slot into a count per minute below.
        Dim count As Integer = CInt(peakLength.minute / peakData.Count)

        'average the flows across all timings
        Dim results As New Dictionary(Of String, Tuple(Of Boolean, UnitFlowPCU))
        Dim allData As New Dictionary(Of String, List(Of Double))
        Dim containsErrors As New Dictionary(Of String, Boolean)

        'get a dictionary of all the data at specified detector
        For Each nl In peakData
            For Each line In nl.Value
                'handle other word row numbers
                Dim wordNumDic As Dictionary(Of Integer, String) = Nothing
                ' Longer row names are tried first, so a name that contains a shorter one is
                ' removed whole before the shorter could match inside it. If several names match,
                ' the last one tried sets the mapping.
                For Each key In wordNums.Keys.OrderByDescending(Function(x) x.Length)
                    If line.Contains(key) Then
                        line = line.Replace(key, "")
                        wordNumDic = wordNums(key)
                    End If
                Next

                Dim words2 As String() = DelimitedSplitter.SplitCollapsingRepeats(line, " "c)
                ' A row with no named header falls back to detectors numbered "1" onward, covering
                ' every word except the timestamp and the last word.
                If wordNumDic Is Nothing Then
                    wordNumDic = New Dictionary(Of Integer, String)
                    For ii As Integer = 1 To words2.Length - 2
                        wordNumDic.Add(ii, ii.ToString)
                    Next
                End If

                ' The mapping's size decides how many columns are read. A row with fewer words
                ' than the mapping makes words2(ii) throw.
                For ii As Integer = 1 To wordNumDic.Count
                    Dim flowVal As String = words2(ii)
                    Dim detectorName2 = wordNumDic(ii)
                    If Not containsErrors.ContainsKey(detectorName2) Then containsErrors.Add(detectorName2, False)

                    Dim num As Double
                    If Double.TryParse(flowVal, num) Then
                        If Not allData.ContainsKey(detectorName2) Then allData.Add(detectorName2, New List(Of Double))
                        allData(detectorName2).Add(num)
                    ElseIf flowVal = "BAD" Or flowVal = "DA" Then
                        containsErrors(detectorName2) = containsErrors(detectorName2) Or True
                        If Not excludeErrorCodes Then
                            'adds an error value
                            If Not allData.ContainsKey(detectorName2) Then allData.Add(detectorName2, New List(Of Double))
                            allData(detectorName2).Add(0)
                        End If
                    Else
                        Throw New Exception(Translator.Translate("Column flow value is neither a valid flow or a recognised error code"))
                    End If
                Next
            Next
        Next

        For Each nl As KeyValuePair(Of String, List(Of Double)) In allData

            Dim sum As Double = 0
            For Each x In nl.Value
                sum += x
            Next
            ' Average count per slot divided by slot minutes gives flow per minute. For example,
            ' counts 30, 45, 60 and 45 with 15-minute slots give 180 / (4 * 15) = 3. A detector
            ' whose every value was an excluded error has no entry here, so it is missing from the
            ' results along with its error flag.
            sum /= nl.Value.Count * count
            results.Add(nl.Key, New Tuple(Of Boolean, UnitFlowPCU)(containsErrors(nl.Key), New UnitFlowPCU(sum, Kind.Minutes)))
        Next

        Return results
    End Function

    'import a dump file
    Public Shared Function ReadDumpFlows(inputStream As IO.Stream, timePeak As Duration, peakLength As Duration, excludeErrorCodes As Boolean) As Dictionary(Of String, Dictionary(Of String, Tuple(Of Boolean, UnitFlowPCU)))
        ' Set by each timestamp line and kept for the data lines that follow it until the next
        ' timestamp.
        Dim timeStamp As DateTime
        Dim errorCodes As New HashSet(Of String) From {"DA", "BAD", "2046", "2047"} 'detector absent, other bad values (2046 = value lost, 2047 = value blocked by other value, which is an equivalent value to the other values of its kind (subarea/transit priority))
        Dim sl1 As New List(Of Duration)
        Dim reader As New IO.StreamReader(inputStream) 'works for utf-8 files
        'load in the data for the correct time
        Dim peakData As New Dictionary(Of String, Dictionary(Of Duration, List(Of String)))

        ' The first line is checked for the dump header before anything else. Its result decides
        ' whether the rest of the stream is read.
        Dim firstLine As Boolean = True
        Dim curControllerID As String = ""
        Dim satisfies As Boolean = False
        While Not reader.EndOfStream
            Dim line As String = reader.ReadLine()
            Dim words As String() = DelimitedSplitter.SplitCollapsingRepeats(line, " "c)

            If firstLine Then
                Dim found As Boolean = False
                If words.Count > 1 Then
                    If words(0) = "Traffic" AndAlso words(1) = "Flow" Then
                        found = True
                    End If
                End If
                If Not found Then
                    Throw New FormatException("File is not in the expected format for a SCATS Dump file (expected ""Traffic Flow"" in first line not found)")
                End If
                firstLine = False

            ElseIf words.Count > 0 Then
                ' A timestamp line is a line of exactly five words that parses whole as a date. It
                ' switches satisfies for all following lines until the next timestamp line.
                If words.Count = 5 AndAlso DateTime.TryParse(line, timeStamp) Then
                    satisfies = FindTimeSlot(timePeak, peakLength, sl1, ToTimeOfDay(timeStamp)).IsValid
                ElseIf satisfies Then
                    ' An "Int" line starts a new controller block. Its words after the controller
                    ' ID are stored with the flow words that follow.
                    If words(0) = "Int" Then
                        'controller id
                        curControllerID = words(1)
                        If Not peakData.ContainsKey(curControllerID) Then peakData.Add(curControllerID, New Dictionary(Of Duration, List(Of String)))
                        ' Data is keyed by the exact time of day of the current timestamp, not by
                        ' the slot time FindTimeSlot returns. Repeated timestamps therefore merge
                        ' into one entry.
                        If Not peakData(curControllerID).ContainsKey(ToTimeOfDay(timeStamp)) Then peakData(curControllerID).Add(ToTimeOfDay(timeStamp), New List(Of String))
                        For ii As Integer = 2 To words.Count - 1
                            peakData(curControllerID)(ToTimeOfDay(timeStamp)).Add(words(ii))
                        Next

                    ElseIf words(0) = "End" Then
                        'do nothing
                    Else
                        'must be flow data
                        If peakData.ContainsKey(curControllerID) AndAlso peakData(curControllerID).ContainsKey(ToTimeOfDay(timeStamp)) Then
                            ' Flow lines are only kept after an "Int" line inside the peak has
                            ' created the controller and time entry. Until then they are dropped.
                            For ii As Integer = 0 To words.Count - 1
                                peakData(curControllerID)(ToTimeOfDay(timeStamp)).Add(words(ii))
                            Next
                        End If
                    End If
                End If
            End If
        End While
        reader.Close()

        ' For each controller and time, writes only the value part of each "detector=value" word.
        If DebugOutput Then
            'debug capability
            Dim writer = New IO.StreamWriter("c:\scats.txt")
            For Each controllerID In peakData.Keys
                For Each dt In peakData(controllerID).Keys
                    writer.Write(controllerID & "," & dt.minute & ",")
                    For Each data As String In peakData(controllerID)(dt)
                        If data.Contains("=") Then
                            writer.Write(data.Split("="c)(1) & ",")
                        End If
                    Next
                    writer.WriteLine()
                Next
            Next
            writer.Close()
        End If

        'calculate factor to multiply values by to correct for not averaging over a full cycle
        Dim peakTime As Double = peakLength.minute
        ' The slot count of the first controller in the dictionary sets the per-minute divisor for
        ' every controller. If no controller had data inside the peak, First throws, and
        ' ImportDumpFile reports that as a read error.
        Dim firstController = peakData.First()
        Dim averageCount As Integer = CInt(peakTime / firstController.Value.Count)

        'average the flows across all timings
        Dim results As New Dictionary(Of String, Dictionary(Of String, Tuple(Of Boolean, UnitFlowPCU)))

        For Each controllerID In peakData.Keys

            Dim someControllerResults As New Dictionary(Of String, Tuple(Of Boolean, UnitFlowPCU))
            Dim allData As New Dictionary(Of String, List(Of Double))
            Dim containsErrors As New Dictionary(Of String, Boolean)

            'for a single controller
            For Each kvp1 In peakData(controllerID)
                For Each entry In kvp1.Value
                    'handle other word row numbers (phase, detector, flow)
                    Dim subStrs = entry.Split("="c)
                    ' Only words of the form "detector=value" are used. Words with no "=" or with
                    ' more than one "=" are ignored.
                    If subStrs.Length = 2 Then
                        'standard line with detector number and flow
                        Dim detectorID = subStrs(0).Trim
                        If Not containsErrors.ContainsKey(detectorID) Then containsErrors.Add(detectorID, False)
                        ' The value is compared untrimmed against DA, BAD, 2046 and 2047. A match
                        ' follows the same include-or-exclude rule as the volume reader.
                        If errorCodes.Contains(subStrs(1)) Then
                            containsErrors(detectorID) = containsErrors(detectorID) Or True
                            If Not excludeErrorCodes Then
                                'adds an error value
                                If Not allData.ContainsKey(detectorID) Then allData.Add(detectorID, New List(Of Double))
                                allData(detectorID).Add(0)
                            End If
                        Else
                            Dim value As Double
                            ' Any value that is neither an error code nor a number aborts the
                            ' whole read.
                            If Not Double.TryParse(subStrs(1), value) Then Throw New Exception(Translator.Translate("Column flow value is neither a valid flow or a recognised error code"))
                            If Not allData.ContainsKey(detectorID) Then allData.Add(detectorID, New List(Of Double))
                            allData(detectorID).Add(value)
                        End If
                    End If
                Next
            Next

            'average values
            For Each kvp2 In allData
                Dim sum As Double = 0
                For Each x In kvp2.Value
                    sum += x
                Next
                ' Same averaging as the volume reader. The sum of counts is divided by the number
                ' of values times the minutes per slot, which gives flow per minute.
                sum /= kvp2.Value.Count * averageCount
                someControllerResults.Add(kvp2.Key, New Tuple(Of Boolean, UnitFlowPCU)(containsErrors(kvp2.Key), New UnitFlowPCU(sum, Kind.Minutes)))
            Next
            results.Add(controllerID, someControllerResults)
        Next
        Return results
    End Function

    Private Shared Function ImportVolumeFiles(dataFile As DataFileTransyt, fileDirectory As String, fileFormat As String, timePeak As Duration, peakLength As Duration, firstPeriodIndex As Integer, excludeErrorCodes As Boolean) As Tuple(Of String, MsgBoxStyle)
        Dim resultStyle As MsgBoxStyle = MsgBoxStyle.Information

        ' Both checks below return an error tuple before anything is logged or changed.
        If Not IO.Directory.Exists(fileDirectory) Then
            Return New Tuple(Of String, MsgBoxStyle)(String.Format(Translator.Translate("Error, File directory '{0}' cannot be found."), fileDirectory), MsgBoxStyle.Exclamation)
        End If

        Dim faultyLinks As New List(Of String)

        ' Trial formatting only rejects strings that String.Format cannot apply. A format with no
        ' placeholder passes, and every controller then maps to the same file name.
        Try
            Dim testName = String.Format(fileFormat, "1")
        Catch
            Return New Tuple(Of String, MsgBoxStyle)(String.Format(Translator.Translate("Error, Filename Format String ""{0}"" is incorrect it should include the string ""{{0}}"" for example ""Volume_{{0}}.txt"""), fileFormat), MsgBoxStyle.Exclamation)
        End Try

        EventLogHelper.LogEvent(dataFile, Translator.Translate("Import SCATS volume flows"), "", EnumEventType.None)

        Dim controllerIDsImported As New List(Of String)
        Dim linksImported As New List(Of String)
        ' A controller stream with no matching file is skipped without any message. Only
        ' controllers whose file was read are listed.
        For Each controllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
            Dim controllerID = controllerStream.UniqueID.Value
            Dim fileName = String.Format(fileFormat, controllerID)

            If IO.File.Exists(fileDirectory & "\" & fileName) Then
                Try
                    Dim volumeResults = ReadVolumeFlows(fileDirectory & "\" & fileName, timePeak, peakLength, excludeErrorCodes)
                    ' A link is listed as imported even if none of its detectors appear in the
                    ' file. In that case it receives a zero flow.
                    For Each link In dataFile.TransytData.Network.GetLinksFromControllerStreamID(controllerID)
                        linksImported.Add(link.UniqueID.Value)
                        ' The link's detector list is read from its comma-separated detectors
                        ' value. Each name must match a detector name in the file exactly.
                        Dim allFlows = SumDetectorFlows(link.Flows.Advanced.Detectors.ValueCsv, volumeResults)

                        ' The per-minute sum is stored as a flow per hour in the chosen flow
                        ' period.
                        link.Flows.getFlowsObj(firstPeriodIndex).TotalFlow.Value = New FlowValue(allFlows.Item2.hour, Kind.Hours)
                        If allFlows.Item1 Then faultyLinks.Add(link.UniqueID.Value)
                    Next
                Catch ex As Exception
                    ' The first failing file ends the whole import. Links already written keep
                    ' their new flows, and RaiseRefresh below is not reached.
                    Return New Tuple(Of String, MsgBoxStyle)(String.Format(Translator.Translate("An Error Occured Reading Detector File {0} - Error: {1}"), fileName, ex.Message), MsgBoxStyle.Exclamation)
                End Try

                controllerIDsImported.Add(controllerID)
            End If
        Next

        ' Refreshes views once, after all controllers are processed.
        dataFile.RaiseRefresh(True, Nothing)

        'results message:
        Dim message As String = ""
        Dim controllerList As String = New CommaSeparatedList(controllerIDsImported, False).ToString
        Dim linkList As String = New CommaSeparatedList(linksImported, False).ToString
        ' The format string takes the newline as {0}, the controller list as {1} and the link list
        ' as {2}.
        If controllerList <> "" Then
            message = String.Format(Translator.Translate("The following Controllers were Imported: {1}{0}The following Links were Imported: {2}"), vbNewLine, controllerList, linkList)
        Else
            message = Translator.Translate("No controllers imported, ensure volume files are present.")
        End If

        Dim faultyLinkList As String = New CommaSeparatedList(faultyLinks, False).ToString
        Dim warnings As New List(Of String)
        If faultyLinks.Count > 0 Then
            warnings.Add(String.Format(Translator.Translate("The following Links reported faults on at least one detector during the reported period: {0}"), faultyLinkList))
        End If

        If warnings.Count > 0 Then
            message &= vbNewLine & vbNewLine
            message &= Translator.Translate("Warning:")
            For Each warning As String In warnings
                message &= vbNewLine & warning
            Next
        End If

        ' The style stays Information even when fault warnings were added.
        Return New Tuple(Of String, MsgBoxStyle)(message, resultStyle)
    End Function

    Private Shared Function ImportDumpFile(dataFile As DataFileTransyt, fileName As String, timePeak As Duration, peakLength As Duration, firstPeriodIndex As Integer, excludeErrorCodes As Boolean) As Tuple(Of String, MsgBoxStyle)
        Dim resultStyle As MsgBoxStyle = MsgBoxStyle.Information
        If Not IO.File.Exists(fileName) Then
            Return New Tuple(Of String, MsgBoxStyle)(String.Format(Translator.Translate("Error, File '{0}' cannot be found."), fileName), MsgBoxStyle.Exclamation)
        End If

        Dim faultyLinks As New List(Of String)
        EventLogHelper.LogEvent(dataFile, Translator.Translate("Import SCATS dump file"), "", EnumEventType.None)

        Dim controllerIDsImported As New List(Of String)
        Dim linksImported As New List(Of String)
        Try
            Dim resultsByController As Dictionary(Of String, Dictionary(Of String, Tuple(Of Boolean, UnitFlowPCU))) = Nothing

            ' The file is opened only for the read and closed before any link is changed.
            Using inputStream As New IO.FileStream(fileName, IO.FileMode.Open)
                resultsByController = ReadDumpFlows(inputStream, timePeak, peakLength, excludeErrorCodes)
            End Using

            ' Only controller streams in this network whose ID is a controller key in the dump
            ' file are imported. Other controllers in the file are ignored.
            For Each controllerID In dataFile.TransytData.Network.ControllerStreams.ControllerStreams.[Select](Function(x) x.UniqueID.Value)
                'check if the controller stream id is present as a key in the loaded data (this makes sure the data is for the correct network)
                If resultsByController.ContainsKey(controllerID) Then

                    For Each link In dataFile.TransytData.Network.GetLinksFromControllerStreamID(controllerID)
                        linksImported.Add(link.UniqueID.Value)
                        Dim allFlows = SumDetectorFlows(link.Flows.Advanced.Detectors.ValueCsv, resultsByController(controllerID))

                        link.Flows.getFlowsObj(firstPeriodIndex).TotalFlow.Value = New FlowValue(allFlows.Item2.hour, Kind.Hours)
                        If allFlows.Item1 Then faultyLinks.Add(link.UniqueID.Value)
                    Next

                    controllerIDsImported.Add(controllerID)
                End If
            Next

            'then load in those with no controllers
            For Each link In dataFile.TransytData.Network.Links.Links
                ' A second pass covers links that are not signal-controlled and have a fixed cycle
                ' time. Each of these uses the detectors of the controller stream named by its
                ' cycle time setting.
                If link.IsSignalControlled.IsFalse AndAlso link.Modelling.Advanced.AutoCycleTime.IsFalse Then
                    Dim cs = link.Modelling.Advanced.CycleTimeControllerStream.Value
                    ' These links are added to the imported links list but not to the controller
                    ' list. Links with no detectors are skipped entirely.
                    If resultsByController.ContainsKey(cs) Then
                        Dim flows = link.Flows.Advanced.Detectors.ValueCsv
                        If flows.Count > 0 Then
                            linksImported.Add(link.UniqueID.Value)
                            Dim allFlows = SumDetectorFlows(flows, resultsByController(cs))
                            link.Flows.getFlowsObj(firstPeriodIndex).TotalFlow.Value = New FlowValue(allFlows.Item2.hour, Kind.Hours)
                            If allFlows.Item1 Then faultyLinks.Add(link.UniqueID.Value)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any failure, including a bad header or no peak data, returns this message. Flows
            ' written before the failure are kept without a refresh.
            Return New Tuple(Of String, MsgBoxStyle)(String.Format(Translator.Translate("An Error Occured Reading Dump File {0} - Error: {1}"), fileName, ex.Message), MsgBoxStyle.Exclamation)
        End Try

        dataFile.RaiseRefresh(True, Nothing)

        'results message:
        Dim message As String = ""
        Dim controllerList As String = New CommaSeparatedList(controllerIDsImported, False).ToString
        Dim linkList As String = New CommaSeparatedList(linksImported, False).ToString
        If controllerList <> "" Then
            message = String.Format(Translator.Translate("The following Controllers were imported: {1}{0}The following Links were imported: {2}"), vbNewLine, controllerList, linkList)
        Else
            message = Translator.Translate("No controllers imported, ensure dump file is valid.")
        End If

        Dim faultyLinkList As String = New CommaSeparatedList(faultyLinks, False).ToString
        Dim warnings As New List(Of String)
        If faultyLinks.Count > 0 Then
            warnings.Add(String.Format(Translator.Translate("The following Links reported faults on at least one detector during the reported period: {0}"), faultyLinkList))
        End If

        If warnings.Count > 0 Then
            message &= vbNewLine & vbNewLine
            message &= Translator.Translate("Warning:")
            For Each warning As String In warnings
                message &= vbNewLine & warning
            Next
        End If

        Return New Tuple(Of String, MsgBoxStyle)(message, resultStyle)
    End Function

    Private Shared Function ToTimeOfDay(value As DateTime) As Duration
        ' Seconds since midnight, with date and milliseconds dropped. For example, 07:15:30 gives
        ' 7 * 3600 + 15 * 60 + 30 = 26130.
        Return New Duration(value.Hour * 3600 + value.Minute * 60 + value.Second, Kind.Seconds)
    End Function

    ''' <summary>
    ''' Decides whether a time lies in the peak and maps it to a slot time. knownSlots belongs to
    ''' the caller and grows as new slot times are found.
    ''' </summary>
    Private Shared Function FindTimeSlot(timePeak As Duration, peakLength As Duration, knownSlots As List(Of Duration), time As Duration) As SlotResult

        ' A time passes if its hour value is greater than the peak start's and no greater than the
        ' hour value of start plus length. A time equal to the start fails, and a time equal to
        ' the end passes.
        If Not (time.hour > timePeak.hour And time.hour <= (timePeak + peakLength).hour) Then Return New SlotResult(False, Duration.Zero)

        ' A known slot with the same hour value is reused, so rows grouped under that slot share
        ' the first time that created it.
        For Each t As Duration In knownSlots
            If t.hour = time.hour Then
                Return New SlotResult(True, t)
            End If
        Next
        ' The first time seen with a new hour value becomes a new slot.
        knownSlots.Add(time)
        Return New SlotResult(True, time)
    End Function

    ''' <summary>
    ''' Combines a list of values to get the average flow value
    ''' output: [InvalidFlow, AvgFlow]
    ''' </summary>
    Public Shared Function SumDetectorFlows(detectorNames As List(Of String), resultsBySingleController As Dictionary(Of String, Tuple(Of Boolean, UnitFlowPCU))) As Tuple(Of Boolean, UnitFlowPCU)
        ' An empty detector list or no matching detectors gives zero flow and no error.
        Dim total = UnitFlowPCU.Zero
        Dim containsErrorVal As Boolean = False

        ' Detector names missing from the results add nothing. A name listed twice is counted
        ' twice. The error flag is True if any matched detector had an error code.
        For Each detector In detectorNames
            If resultsBySingleController.ContainsKey(detector) Then
                total += resultsBySingleController(detector).Item2
                containsErrorVal = containsErrorVal Or resultsBySingleController(detector).Item1
            End If
        Next
        Return New Tuple(Of Boolean, UnitFlowPCU)(containsErrorVal, total)
    End Function

    Public Shared Sub Cleanup(dataFile As DataFileTransyt)
    End Sub

    ''' <summary>
    ''' Result of FindTimeSlot. Time is only meaningful when IsValid is True, and is Duration.Zero
    ''' otherwise.
    ''' </summary>
    Private Class SlotResult

        Public Sub New(validIn As Boolean, timeIn As Duration)
            IsValid = validIn
            Time = timeIn
        End Sub

        Public ReadOnly IsValid As Boolean

        Public ReadOnly Time As Duration
    End Class
End Class
End Namespace
