' Imports SCOOT M02 link flow messages from a log file into the flows of matching TRANSYT network
' links and reports the outcome in a message box. ImportScootFlows gets the file and options from
' a dialog and calls ReadScootMessages, which reads the log newest line first. ReadScootMessages
' keeps up to the requested number of M02 messages per link, can drop faulty messages, and
' averages the rest into an hourly flow. ImportScootFlows then maps each SCOOT link name to one or
' more network links, writes the averaged flow, and gathers the imported, faulty, short and
' duplicated names for the summary. ParseDayOfWeek, GetLastOccurrence and NormaliseTimestamps turn
' day and time stamps into full dates by stepping back from a reference time.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports System.IO
Imports System.Text.RegularExpressions
Imports FrameworkModelUnits.Flow
Namespace ScootImport
Friend Class ScootFlowImport
    ''' <summary>
    ''' The whole import runs only when the dialog is not cancelled; the dialog supplies the message
    ''' file, the per-link message count, fault exclusion and the name-mapping options.
    ''' </summary>
    Public Shared Sub ImportScootFlows(dataFile As DataFileTransyt)
        Dim scootDialog = New frmTScoot
        If scootDialog.ShowDialog() <> DialogResult.Cancel Then
            Dim expectedMessages As Integer = scootDialog.NumberOfMessages
            Dim messageFile As String = scootDialog.MessageFile

            ' The file is checked before the audit event is logged, so a missing file leaves no
            ' audit entry and no changed data.
            If Not System.IO.File.Exists(messageFile) Then
                MsgBox(String.Format(Localisation.Translator.Translate("Error, Message File '{0}' cannot be found."), messageFile), vbOKOnly + vbExclamation, Localisation.Translator.Translate("SCOOT Flow Import"))
                Exit Sub
            End If

            AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Import SCOOT link flows"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            ' LinkPeriodData stays Nothing if reading throws, and the summary below relies on
            ' that: an empty dictionary means no M02 data, while Nothing falls through to the
            ' cannot-find text. Tuple items are the fault flag, the number of messages kept and
            ' the averaged flow.
            Dim LinkPeriodData As Dictionary(Of String, Tuple(Of Boolean, Integer, UnitFlowPCU)) = Nothing
            Dim ImportedLinks As New List(Of String)
            Dim FaultyLinks As New List(Of String)
            Dim ReducedLinks As New List(Of String)
            Dim DuplicatedLinks As New List(Of String)
            Try
                LinkPeriodData = ReadScootMessages(messageFile, expectedMessages, scootDialog.ExcludeErrorCodes)

                For Each scootLink In LinkPeriodData.Keys
                    Dim name As String = scootLink
                    ' Every occurrence of the SCOOT id character is replaced, so with "X" mapped
                    ' to "_" a SCOOT name "N12X1" is looked up as "N12_1".
                    If scootDialog.ScootIdChar <> String.Empty Then
                        name = scootLink.Replace(scootDialog.ScootIdChar, scootDialog.TransytIdChar)
                    End If
                    Dim nwLinks As New List(Of Link)
                    ' By SCOOT id, several network links can match one name; by id string, at most
                    ' one can. Names with no match are skipped without a message.
                    If scootDialog.UseTransytLinkName Then
                        nwLinks.AddRange(dataFile.TransytData.Network.GetAllTransytLinksForSCOOTId(name))
                    Else
                        Dim lk As Link = dataFile.TransytData.Network.GetTransytLinkFromIdString(name)
                        If Not lk Is Nothing Then
                            nwLinks.Add(lk)
                        End If
                    End If

                    For Each nwLink In nwLinks
                        ' Each matched link gets the same hourly value in flows object 1. A name
                        ' is added once per matched link, so a duplicated name appears more than
                        ' once in the imported list.
                        nwLink.Flows.getFlowsObj(1).TotalFlow.Value = New Cpdm.Units.FlowValue(LinkPeriodData(scootLink).Item3.hour, Cpdm.Units.Kind.Hours)
                        ImportedLinks.Add(name)
                        If LinkPeriodData(scootLink).Item1 Then
                            FaultyLinks.Add(name)
                        End If
                        ' Item2 counts messages kept after the cap and after any fault exclusion.
                        ' With 4 expected and 1 faulty message excluded, Item2 is 3 and the link
                        ' is reported as reduced.
                        If LinkPeriodData(scootLink).Item2 < expectedMessages Then
                            ReducedLinks.Add(name)
                        End If
                    Next

                    If nwLinks.Count > 1 Then
                        DuplicatedLinks.Add(name)
                    End If
                Next
            Catch ex As Exception
                MsgBox(String.Format(Localisation.Translator.Translate("An Error Occured Reading Message File {0} - Error: {1}"), messageFile, ex.Message), vbOKOnly, Localisation.Translator.Translate("SCOOT Flow Import"))
            End Try

            dataFile.RaiseRefresh(True, Nothing)

            Dim importedLinksConcat As String = New App.Utilities.CommaSeparatedList(ImportedLinks, False).ToString
            Dim importedFaultyLinksConcat As String = New App.Utilities.CommaSeparatedList(FaultyLinks, False).ToString
            Dim importedReducedLinksConcat As String = New App.Utilities.CommaSeparatedList(ReducedLinks, False).ToString
            Dim importedDuplicatedLinksConcat As String = New App.Utilities.CommaSeparatedList(DuplicatedLinks, False).ToString
            Dim msgStr As String = ""
            If importedLinksConcat <> "" Then
                msgStr = String.Format(Localisation.Translator.Translate("Flows were imported for the following Links: {0}"), importedLinksConcat)
            Else
                ' A dictionary that is present but empty means the file held no usable M02 lines.
                ' Otherwise no matched link, or a failed read, gives the cannot-find text.
                If Not LinkPeriodData Is Nothing AndAlso LinkPeriodData.Count = 0 Then
                    msgStr = Localisation.Translator.Translate("The input file contained no M02 messages or no M02 messages could be identified. This may indicate that the line data is malformed.")
                Else
                    msgStr = Localisation.Translator.Translate("No Link Flows imported (Cannot find SCOOT Links in TRANSYT).")
                End If
            End If

            Dim warningMsgs As New List(Of String)
            If FaultyLinks.Count > 0 Then
                warningMsgs.Add(String.Format(Localisation.Translator.Translate("The following Links reported faults on at least one message during the reported period: {0}"), importedFaultyLinksConcat))
            End If
            If ReducedLinks.Count > 0 Then
                warningMsgs.Add(String.Format(Localisation.Translator.Translate("The following Links reported fewer messages than specified: {0}"), importedReducedLinksConcat))
            End If
            If DuplicatedLinks.Count > 0 Then
                warningMsgs.Add(String.Format(Localisation.Translator.Translate("The following Links had duplicated TRANSYT Names so were mapped to the same SCOOT Link: {0}"), importedDuplicatedLinksConcat))
            End If
            ' Warnings follow the main text after a blank line, one per line under a single
            ' heading.
            If warningMsgs.Count > 0 Then
                msgStr = msgStr & vbNewLine & vbNewLine
                msgStr = msgStr & Localisation.Translator.Translate("Warning:")
                For Each warningMsg In warningMsgs
                    msgStr = msgStr & vbNewLine & warningMsg
                Next
            End If
            MsgBox(msgStr, vbInformation, Localisation.Translator.Translate("SCOOT Flow Import"))
        End If
    End Sub

    ''' <summary>
    ''' Matches only the first two letters, case-insensitively, so "Monday", "MON" and "mo" all give
    ''' Monday. Any other token throws ArgumentException.
    ''' </summary>
    Public Shared Function ParseDayOfWeek(token As String) As DayOfWeek
        Dim src As String = token.ToLower

        If src Like "mo*" Then
            Return DayOfWeek.Monday
        ElseIf src Like "tu*" Then
            Return DayOfWeek.Tuesday
        ElseIf src Like "we*" Then
            Return DayOfWeek.Wednesday
        ElseIf src Like "th*" Then
            Return DayOfWeek.Thursday
        ElseIf src Like "fr*" Then
            Return DayOfWeek.Friday
        ElseIf src Like "sa*" Then
            Return DayOfWeek.Saturday
        ElseIf src Like "su*" Then
            Return DayOfWeek.Sunday
        Else
            Throw New ArgumentException("Token not recognised as a day of the week")
        End If
    End Function

    ''' <summary>
    ''' Text is split on spaces with repeats collapsed. With a day token, the start is today's date
    ''' from the clock at the given time, stepped back a day at a time until it is not after
    ''' reference, then back until the weekday matches. For example, with reference Wednesday 10:00,
    ''' "MO 12:00" goes from Wednesday 12:00 to Tuesday 12:00 to Monday 12:00.
    ''' </summary>
    Public Shared Function GetLastOccurrence(reference As DateTime, timeText As String) As DateTime
        Dim line As String() = ScatsVolumeImport.DelimitedSplitter.SplitCollapsingRepeats(timeText, " "c)
        If line.Length > 1 Then
            Dim dayOfWeek As DayOfWeek = ScootFlowImport.ParseDayOfWeek(line(0))
            Dim dt As DateTime = New DateTime(Now.Year, Now.Month, Now.Day, DateTime.Parse(line(1)).Hour, DateTime.Parse(line(1)).Minute, DateTime.Parse(line(1)).Second)
            While dt > reference
                dt = dt.AddDays(-1)
            End While

            While dt.DayOfWeek <> dayOfWeek
                dt = dt.AddDays(-1)
            End While

            Return dt
        Else
            ' With no day token, DateTime.Parse fills in today's date for a bare time, then steps
            ' back whole days until the result is not after reference.
            Dim dt As DateTime = DateTime.Parse(line(0))
            While dt > reference
                dt = dt.AddDays(-1)
            End While

            Return dt
        End If
    End Function

    ''' <summary>
    ''' Lines must be newest first. The first line's time is placed at its latest occurrence not
    ''' after now, and each later line lands on the latest date not after the previous line. For
    ''' example, with lines at 00:05 and then 23:55, the second line moves to the day before.
    ''' </summary>
    Public Shared Function NormaliseTimestamps(lines As IEnumerable(Of String)) As List(Of String)
        ' First regex grouping assumes first name is "day" and the second is "time": http://stackoverflow.com/questions/10061137/is-it-possible-to-get-named-capture-group-on-regex
        Dim re As New Regex("(?'day'\w{2})?\s*(?'time'\d{2}:\d{2}:\d{2})") ' Matches "SU 01:23:32" anywhere in a string with a day component. Will also match "01:23:32" anywhere in the string with no day component.

        ' The first line must contain a token that DateTime.TryParse accepts, or ArgumentException
        ' is thrown.
        Dim m As IEnumerator(Of String) = lines.GetEnumerator
        m.MoveNext()
        Dim refStr As String = m.Current
        Dim timeStamp As DateTime = DateTime.Now
        Dim refTime As DateTime = DateTime.MinValue
        Dim found As Boolean = False
        Dim foundTime As String = ""
        Dim timeMatch As Match = re.Match(m.Current)
        Dim dayGroup As String = timeMatch.Groups("day").Value
        Dim timeGroup As String = timeMatch.Groups("time").Value
        For Each tok As String In ScatsVolumeImport.DelimitedSplitter.SplitCollapsingRepeats(refStr, " "c)
            If DateTime.TryParse(tok, refTime) Then
                found = True
                foundTime = tok
                Exit For
            End If
        Next

        If Not found Then
            Throw New ArgumentException("Could not parse time from input string")
        End If

        Dim lastTime As DateTime = New DateTime(timeStamp.Year, timeStamp.Month, timeStamp.Day, refTime.Hour, refTime.Minute, refTime.Second)
        While lastTime > timeStamp
            lastTime = lastTime.AddDays(-1)
        End While

        Dim ret As New List(Of String)
        ' Replace substitutes every occurrence of the matched token text in the line with the long
        ' date and long time.
        ret.Add(refStr.Replace(foundTime, lastTime.ToLongDateString & " " & lastTime.ToLongTimeString))
        While m.MoveNext
            ' If no token on a later line parses, refTime and foundTime keep the previous line's
            ' values.
            For Each tok As String In ScatsVolumeImport.DelimitedSplitter.SplitCollapsingRepeats(m.Current, " "c)
                If DateTime.TryParse(tok, refTime) Then
                    foundTime = tok
                    Exit For
                End If
            Next

            Dim newRefTime As New DateTime(lastTime.Year, lastTime.Month, lastTime.Day, refTime.Hour, refTime.Minute, refTime.Second)
            While newRefTime > lastTime
                newRefTime = newRefTime.AddDays(-1)
            End While
            lastTime = newRefTime

            ret.Add(m.Current.Replace(foundTime, lastTime.ToLongDateString & " " & lastTime.ToLongTimeString))
        End While

        Return ret
    End Function

    ''' <summary>
    ''' Reads the link M02 totals from a SCOOT log file. 
    ''' </summary>
    ''' <param name="fileName">The file to look in.</param>
    ''' <param name="messageCount">The maximum number of messages to use per link.</param>
    ''' <param name="excludeErrorCodes">True to skip all M02 messages flagged with a SCOOT fault.</param>
    ''' <returns>A set of links with a fault flag, the number of messages found and the average UnitFlowPCU.</returns>
    Public Shared Function ReadScootMessages(fileName As String, messageCount As Integer, excludeErrorCodes As Boolean) As Dictionary(Of String, Tuple(Of Boolean, Integer, UnitFlowPCU))
        ' All lines are read and then reversed so the last lines in the file are processed first,
        ' which makes the per-link cap keep the most recent messages.
        Dim fileLines As New List(Of String)
        Dim sr As New StreamReader(fileName)
        Do Until sr.EndOfStream
            fileLines.Add(sr.ReadLine)
        Loop
        sr.Close()

        fileLines.Reverse()

        Dim linkDataFound As New Dictionary(Of String, List(Of ScootMessage))
        For Each line In fileLines
            If ScootMessage.IsM02Message(line) Then
                ' The second non-empty piece of the line split on "M02" is parsed by ScootMessage,
                ' whose Link, Flt, Pd and Flow are used below.
                Dim pd As New ScootMessage(line.Split(New String() {"M02"}, StringSplitOptions.RemoveEmptyEntries)(1))
                If Not linkDataFound.ContainsKey(pd.Link) Then
                    linkDataFound.Add(pd.Link, New List(Of ScootMessage))
                End If
                ' Messages beyond messageCount for a link are ignored, so no list grows past the
                ' cap.
                If linkDataFound(pd.Link).Count < messageCount Then
                    linkDataFound(pd.Link).Add(pd)
                End If
            End If
        Next

        Dim links As New Dictionary(Of String, Tuple(Of Boolean, Integer, UnitFlowPCU))
        ' Can't find any M02 Data
        If linkDataFound.Count = 0 Then
            ' Return an empty set of links (no M02 data found).
            Return links
        End If

        ' Faulty messages are removed. A link left with none is reported with the fault flag, its
        ' count before removal and no flow, so a link with 3 messages, all faulty, gives (True, 3,
        ' Nothing).
        If excludeErrorCodes Then
            ' Exclude all links with any error codes.
            ' Removal of links with (too) small datasets is implicit in this rule.
            For Each linkName In New List(Of String)(linkDataFound.Keys)
                Dim expectedLength As Integer = linkDataFound(linkName).Count
                For Each dataPoint In New List(Of ScootMessage)(linkDataFound(linkName))
                    If dataPoint.Flt Then
                        linkDataFound(linkName).Remove(dataPoint)
                    End If
                Next
                If linkDataFound(linkName).Count = 0 Then
                    linkDataFound.Remove(linkName)
                    links.Add(linkName, New Tuple(Of Boolean, Integer, UnitFlowPCU)(True, expectedLength, Nothing)) ' Flag for no good data
                End If
            Next
        End If

        ' Record highest and lowest M02 count reached (i.e. size of largest set and size of set with most faults)
        Dim IncompleteLinks As New Dictionary(Of String, Integer)
        ' Counts faulty messages among each link's kept messages; any count above zero sets the
        ' link's fault flag.
        Dim ImperfectLinks As New Dictionary(Of String, Integer)
        For Each linkEntry As KeyValuePair(Of String, List(Of ScootMessage)) In linkDataFound
            Dim LinkTotal As Integer = 0
            Dim RawPeriodTotal As Integer = 0
            If linkEntry.Value.Count < messageCount Then
                IncompleteLinks.Add(linkEntry.Key, linkEntry.Value.Count)
            End If
            ' Because of the cap when reading, the Min always equals the list count.
            For t As Integer = 1 To Math.Min(linkEntry.Value.Count, messageCount)
                If linkEntry.Value(t - 1).Flt Then
                    If ImperfectLinks.ContainsKey(linkEntry.Key) Then
                        ImperfectLinks(linkEntry.Key) += 1
                    Else
                        ImperfectLinks.Add(linkEntry.Key, 1)
                    End If
                End If
            Next
            ' The flow is the mean of the kept messages. VB's / on integers gives a Double, so
            ' flows 600, 540 and 560 give 1700/3 = 566.67 per hour without truncation.
            Dim TMTotal As Integer = 0
            For Each tmp In linkEntry.Value
                RawPeriodTotal += tmp.Pd
                LinkTotal += tmp.Flow
                TMTotal += 1
                If TMTotal = messageCount Then
                    Exit For
                End If
            Next
            Dim UnitFlow As New UnitFlowPCU(LinkTotal / TMTotal, Cpdm.Units.Kind.Hours)
            Dim Flagged As Boolean = False
            If ImperfectLinks.ContainsKey(linkEntry.Key) Then
                If ImperfectLinks(linkEntry.Key) > 0 Then
                    Flagged = True
                End If
            End If
            ' Links added during fault exclusion were removed from linkDataFound, and this check
            ' keeps any existing entry from being overwritten.
            If Not links.ContainsKey(linkEntry.Key) Then
                links.Add(linkEntry.Key, New Tuple(Of Boolean, Integer, UnitFlowPCU)(Flagged, linkEntry.Value.Count, UnitFlow))
            End If
        Next

        Return links
    End Function

    Public Shared Sub Reset(dataFile As DataFileTransyt)
    End Sub
End Class
End Namespace
