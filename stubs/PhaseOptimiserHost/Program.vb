' Stand-in for the outside phase optimiser that PerformanceCalculation/PhaseOptimiser.vb starts by
' name (the launcher program the program copies this one to, beside App.exe). Like the real one it
' takes no useful arguments: it reads the card file RESERVE#.ISG from the temporary folder (where
' the program writes it, naming that folder to its outside program in the registry), works out
' green times for each stage sequence of the card file and writes them, with their delay, as
' RESERVE#.XML in the same folder. The last line it prints is its return code (1: no error).
'
' The timings come from a plain calculation: each sequence's green time (cycle less interstages)
' is shared out between its stages in proportion to the highest flow ratio (flow / saturation flow)
' of their phases, no stage getting less than its minimum; each phase is green from the start of
' the first stage it runs in to the end of the last; each stream's delay is Webster's uniform plus
' random delay for that green. Sequences that overload a stream give warning 26 instead of a run.

Imports System.Globalization
Imports System.IO
Imports System.Xml

Module Program

    Private Const NoError As Integer = 1
    Private Const InvalidCharacter As Integer = 3
    Private Const NoFeasibleCycle As Integer = 4
    Private Const FixedCycleTimeZero As Integer = 6
    Private Const InputFileNotFound As Integer = 8
    Private Const OverloadedWarning As Integer = 26
    Private Const IncompatibleWarning As Integer = 25

    Private Class Stream
        Public Phase As Integer
        Public Flow As Double
        Public SaturationFlow As Double
    End Class

    Private Class CardFile
        Public CycleTime As Integer
        Public PhaseCount As Integer
        Public Streams As New List(Of Stream)
        Public MinimumGreens As New Dictionary(Of Integer, Integer)
        Public Intergreens As New Dictionary(Of Tuple(Of Integer, Integer), Integer)
        Public StagePhases As New Dictionary(Of Integer, List(Of Integer))
        Public Sequences As New List(Of Tuple(Of List(Of Integer), List(Of Integer)))
    End Class

    Sub Main()
        Dim folder As String = Path.GetTempPath()

        Dim code As Integer
        Try
            Dim inputFile As String = Path.Combine(folder, "RESERVE#.ISG")
            If Not File.Exists(inputFile) Then
                code = InputFileNotFound
            Else
                code = Optimise(Read(File.ReadAllLines(inputFile)), Path.Combine(folder, "RESERVE#.XML"))
            End If
        Catch ex As FormatException
            code = InvalidCharacter
        End Try
        Console.WriteLine(code)
    End Sub

    ''' <summary>
    ''' A field of a card, by its 1-based column and width as the card layout gives them.
    ''' </summary>
    Private Function Field(ByVal line As String, ByVal column As Integer, ByVal width As Integer) As String
        If line.Length < column Then Return ""
        Return line.Substring(column - 1, Math.Min(width, line.Length - column + 1)).Trim()
    End Function

    Private Function Number(ByVal text As String) As Integer
        Return Integer.Parse(text, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture)
    End Function

    Private Function PhaseOfLetter(ByVal letter As String) As Integer
        Return AscW(letter(0)) - AscW("A"c) + 1
    End Function

    Private Function Read(ByVal lines As String()) As CardFile
        Dim card As New CardFile()
        Dim countsRead As Boolean = False
        Dim intergreenLines As New List(Of String)
        Dim pendingSequence As List(Of Integer) = Nothing

        ' The first line is the title and the second the options; the cards follow.
        For Each line In lines.Skip(2)
            Select Case Field(line, 5, 1)
                Case "1"
                    If Not countsRead Then
                        card.CycleTime = Number(Field(line, 8, 3))
                        card.PhaseCount = Number(Field(line, 54, 2))
                        countsRead = True
                    End If
                    ' Later type 1 cards hold the phases' maximum greens, which bound nothing
                    ' this calculation does.
                Case "2"
                    card.Streams.Add(New Stream With {.Phase = PhaseOfLetter(Field(line, 15, 1)), .Flow = Number(Field(line, 16, 5)), .SaturationFlow = Number(Field(line, 21, 5))})
                Case "3"
                    For slot As Integer = 0 To 13
                        Dim letter As String = Field(line, 7 + slot * 5, 1)
                        If letter <> "" Then card.MinimumGreens(PhaseOfLetter(letter)) = Number(Field(line, 9 + slot * 5, 2))
                    Next
                Case "4"
                    intergreenLines.Add(line)
                Case "5"
                    Dim phases As New List(Of Integer)
                    Dim position As Integer = 15
                    While Field(line, position, 1) <> ""
                        phases.Add(PhaseOfLetter(Field(line, position, 1)))
                        position += 5
                    End While
                    card.StagePhases(Number(Field(line, 9, 2))) = phases
                Case "6"
                    pendingSequence = New List(Of Integer)
                    For index As Integer = 0 To Number(Field(line, 14, 2)) - 1
                        pendingSequence.Add(Number(Field(line, 17 + index * 3, 2)))
                    Next
                Case "7"
                    Dim minimums As New List(Of Integer)
                    For index As Integer = 0 To pendingSequence.Count - 1
                        minimums.Add(Number(Field(line, 17 + index * 3, 2)))
                    Next
                    card.Sequences.Add(Tuple.Create(pendingSequence, minimums))
            End Select
        Next

        ' One intergreen row per phase, split over two cards beyond 14 phases.
        Dim linesPerRow As Integer = If(card.PhaseCount > 14, 2, 1)
        For fromPhase As Integer = 1 To card.PhaseCount
            For toPhase As Integer = 1 To card.PhaseCount
                Dim rowLine As String = intergreenLines((fromPhase - 1) * linesPerRow + If(toPhase < 15, 0, 1))
                Dim slot As Integer = If(toPhase < 15, toPhase, toPhase - 14)
                Dim value As Integer = Number(Field(rowLine, 6 + (slot - 1) * 5, 5))
                If value >= 0 Then card.Intergreens(Tuple.Create(fromPhase, toPhase)) = value
            Next
        Next
        Return card
    End Function

    Private Function Intergreen(ByVal card As CardFile, ByVal fromPhase As Integer, ByVal toPhase As Integer) As Integer
        Dim value As Integer = 0
        card.Intergreens.TryGetValue(Tuple.Create(fromPhase, toPhase), value)
        Return value
    End Function

    ''' <summary>
    ''' Writes one run per sequence that the junction can serve and returns the return code.
    ''' </summary>
    Private Function Optimise(ByVal card As CardFile, ByVal outputFile As String) As Integer
        If card.CycleTime <= 0 Then Return FixedCycleTimeZero

        Dim document As New XmlDocument()
        Dim root As XmlElement = document.AppendChild(document.CreateElement("PhaseOptimisation"))

        For sequenceNumber As Integer = 1 To card.Sequences.Count
            Dim stages As List(Of Integer) = card.Sequences(sequenceNumber - 1).Item1
            Dim stageMinimums As List(Of Integer) = card.Sequences(sequenceNumber - 1).Item2
            Dim count As Integer = stages.Count
            Dim phasesOf = Function(position As Integer) card.StagePhases(stages((position + count) Mod count))

            ' Every phase must run somewhere in the sequence.
            If Enumerable.Range(1, card.PhaseCount).Any(Function(phase) Not stages.Any(Function(stage) card.StagePhases(stage).Contains(phase))) Then
                AddWarning(document, IncompatibleWarning)
                Continue For
            End If

            ' Interstage after each stage: the longest intergreen from a phase losing right of way
            ' to a phase gaining it.
            Dim interstages(count - 1) As Integer
            For position As Integer = 0 To count - 1
                Dim losing = phasesOf(position).Except(phasesOf(position + 1))
                Dim gaining = phasesOf(position + 1).Except(phasesOf(position))
                For Each fromPhase In losing
                    For Each toPhase In gaining
                        interstages(position) = Math.Max(interstages(position), Intergreen(card, fromPhase, toPhase))
                    Next
                Next
            Next

            ' Flow ratio of each phase and the run of stages it is green in.
            Dim flowRatio As New Dictionary(Of Integer, Double)
            For Each stream In card.Streams
                Dim ratio As Double = If(stream.SaturationFlow > 0, stream.Flow / stream.SaturationFlow, 0)
                flowRatio(stream.Phase) = Math.Max(If(flowRatio.ContainsKey(stream.Phase), flowRatio(stream.Phase), 0), ratio)
            Next
            Dim stagesRunning = Function(phase As Integer) Enumerable.Range(0, count).Where(Function(position) phasesOf(position).Contains(phase)).Count()

            Dim minimums(count - 1) As Double
            Dim weights(count - 1) As Double
            For position As Integer = 0 To count - 1
                minimums(position) = Math.Max(0, stageMinimums(position))
                For Each phase In phasesOf(position)
                    Dim running As Integer = stagesRunning(phase)
                    If running = 1 AndAlso card.MinimumGreens.ContainsKey(phase) Then minimums(position) = Math.Max(minimums(position), card.MinimumGreens(phase))
                    If flowRatio.ContainsKey(phase) Then weights(position) = Math.Max(weights(position), flowRatio(phase) / running)
                Next
            Next

            Dim available As Double = card.CycleTime - interstages.Sum()
            If available < minimums.Sum() Then
                AddWarning(document, IncompatibleWarning)
                Continue For
            End If
            Dim greens As Integer() = ShareGreen(available, minimums, weights)

            ' Stage i is green from starts(i) to starts(i) + greens(i); the cycle starts with the
            ' first stage.
            Dim starts(count - 1) As Integer
            For position As Integer = 1 To count - 1
                starts(position) = starts(position - 1) + greens(position - 1) + interstages(position - 1)
            Next

            Dim settings As XmlElement = document.CreateElement("SignalSettings")
            Dim weightedDelay As Double = 0
            Dim overloaded As Boolean = False
            For phase As Integer = 1 To card.PhaseCount
                Dim periods As List(Of Tuple(Of Integer, Integer)) = GreenPeriods(phase, count, phasesOf, starts, greens, card.CycleTime)
                Dim effectiveGreen As Double = periods.Sum(Function(period) If(period.Item2 > period.Item1, period.Item2 - period.Item1, period.Item2 + card.CycleTime - period.Item1))

                For Each stream In card.Streams.Where(Function(candidate) candidate.Phase = phase)
                    Dim delay As Double = WebsterDelay(card.CycleTime, effectiveGreen, stream.Flow, stream.SaturationFlow)
                    If Double.IsInfinity(delay) Then overloaded = True Else weightedDelay += stream.Flow * delay / 3600.0
                Next

                Dim phaseElement As XmlElement = settings.AppendChild(document.CreateElement("Phase"))
                phaseElement.SetAttribute("Number", phase.ToString(CultureInfo.InvariantCulture))
                AddValue(document, phaseElement, "StartTime", If(periods.Count > 0, periods(0).Item1.ToString(CultureInfo.InvariantCulture), ""))
                AddValue(document, phaseElement, "EndTime", If(periods.Count > 0, periods(0).Item2.ToString(CultureInfo.InvariantCulture), ""))
                AddValue(document, phaseElement, "StartTime2", If(periods.Count > 1, periods(1).Item1.ToString(CultureInfo.InvariantCulture), ""))
                AddValue(document, phaseElement, "EndTime2", If(periods.Count > 1, periods(1).Item2.ToString(CultureInfo.InvariantCulture), ""))
            Next

            If overloaded Then
                AddWarning(document, OverloadedWarning)
                Continue For
            End If

            Dim run As XmlElement = root.AppendChild(document.CreateElement("Run"))
            run.SetAttribute("Sequence", sequenceNumber.ToString(CultureInfo.InvariantCulture))
            Dim objective As XmlElement = run.AppendChild(document.CreateElement("Objective"))
            objective.SetAttribute("Type", "MINIMUM DELAY")
            AddValue(document, objective, "CycleTime", card.CycleTime.ToString(CultureInfo.InvariantCulture))
            Dim summary As XmlElement = objective.AppendChild(document.CreateElement("Summary"))
            AddValue(document, summary, "WeightedDelay", weightedDelay.ToString("0.000", CultureInfo.InvariantCulture))
            objective.AppendChild(settings)
        Next

        document.Save(outputFile)
        Return If(card.Sequences.Count > 0, NoError, NoFeasibleCycle)
    End Function

    ''' <summary>
    ''' Shares the green time out in proportion to the weights, in whole seconds, giving each
    ''' stage at least its minimum; stages held at their minimum give up their share to the rest.
    ''' </summary>
    Private Function ShareGreen(ByVal available As Double, ByVal minimums As Double(), ByVal weights As Double()) As Integer()
        Dim count As Integer = minimums.Length
        Dim atMinimum(count - 1) As Boolean
        Dim shares(count - 1) As Double
        Do
            Dim free As Double = available - Enumerable.Range(0, count).Where(Function(i) atMinimum(i)).Sum(Function(i) minimums(i))
            Dim weightTotal As Double = Enumerable.Range(0, count).Where(Function(i) Not atMinimum(i)).Sum(Function(i) weights(i))
            Dim freeStages As Integer = atMinimum.Count(Function(fixed) Not fixed)
            Dim changed As Boolean = False
            For i As Integer = 0 To count - 1
                If atMinimum(i) Then
                    shares(i) = minimums(i)
                Else
                    shares(i) = If(weightTotal > 0, free * weights(i) / weightTotal, free / freeStages)
                    If shares(i) < minimums(i) Then atMinimum(i) = True : changed = True
                End If
            Next
            If Not changed Then Exit Do
        Loop

        Dim greens As Integer() = shares.Select(Function(share) CInt(Math.Floor(share))).ToArray()
        ' The seconds lost to rounding go to the stage with the largest share.
        Dim largest As Integer = Array.IndexOf(shares, shares.Max())
        greens(largest) += CInt(Math.Round(available)) - greens.Sum()
        Return greens
    End Function

    ''' <summary>
    ''' The phase's green periods: one per run of consecutive stages (round the cycle) it is
    ''' in, from the start of the run's first stage to the end of its last.
    ''' </summary>
    Private Function GreenPeriods(ByVal phase As Integer, ByVal count As Integer, ByVal phasesOf As Func(Of Integer, List(Of Integer)), ByVal starts As Integer(), ByVal greens As Integer(), ByVal cycleTime As Integer) As List(Of Tuple(Of Integer, Integer))
        Dim periods As New List(Of Tuple(Of Integer, Integer))
        If Enumerable.Range(0, count).All(Function(position) phasesOf(position).Contains(phase)) Then
            periods.Add(Tuple.Create(0, cycleTime))
            Return periods
        End If
        For position As Integer = 0 To count - 1
            If phasesOf(position).Contains(phase) AndAlso Not phasesOf(position - 1).Contains(phase) Then
                Dim last As Integer = position
                While phasesOf(last + 1).Contains(phase)
                    last += 1
                End While
                Dim lastStage As Integer = last Mod count
                periods.Add(Tuple.Create(starts(position), (starts(lastStage) + greens(lastStage)) Mod cycleTime))
            End If
        Next
        Return periods
    End Function

    ''' <summary>
    ''' Webster's uniform plus random delay per vehicle in seconds; infinite at or above capacity.
    ''' </summary>
    Private Function WebsterDelay(ByVal cycleTime As Double, ByVal effectiveGreen As Double, ByVal flow As Double, ByVal saturationFlow As Double) As Double
        If flow <= 0 Then Return 0
        Dim greenRatio As Double = effectiveGreen / cycleTime
        Dim capacity As Double = greenRatio * saturationFlow
        If capacity <= flow Then Return Double.PositiveInfinity
        Dim saturation As Double = flow / capacity
        Dim uniform As Double = cycleTime * (1 - greenRatio) ^ 2 / (2 * (1 - greenRatio * saturation))
        Dim random As Double = saturation ^ 2 / (2 * (flow / 3600.0) * (1 - saturation))
        Return uniform + random
    End Function

    Private Sub AddValue(ByVal document As XmlDocument, ByVal parent As XmlElement, ByVal name As String, ByVal text As String)
        parent.AppendChild(document.CreateElement(name)).InnerText = text
    End Sub

    Private Sub AddWarning(ByVal document As XmlDocument, ByVal code As Integer)
        Dim warning As XmlElement = document.DocumentElement.AppendChild(document.CreateElement("Warning"))
        AddValue(document, warning, "Code", code.ToString(CultureInfo.InvariantCulture))
    End Sub

End Module
