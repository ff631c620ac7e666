' Draws a signals-check diagram for one controller stream and up to four sampled flow movements
' onto a bitmap shown in PictureBox1, and redraws the same picture into metafiles and print pages.
' Each row pairs a check box chkTs1–chkTs4 with source and destination text boxes that are found
' by name. setFlowMovements saves the checked rows into the lane simulation options as "source" or
' "source-destination" strings, and setFlowMovementsGui restores them when the form is built.
' Every option change goes through chkOptions_CheckedChanged to setSignals, which sizes a new
' bitmap and draws the controller stream and then the flows. DrawFlows builds fresh
' LaneQueueTrackers through getTsPhaseInfo and steps them second by second, so each redraw, copy
' or print recomputes the traces.
Imports LaneQueueModel
Imports Localisation
Imports Cpdm.Units
Imports App.Common
Imports App.FileLoading

Namespace TRANSYT_GUI.Forms
Partial Public Class frmSignalsCheck
    Private Partial Class SignalGroup
        ''' <summary>
        ''' Both streams are looked up by UniqueID text from the row's boxes. DestinationStream
        ''' stays Nothing when the destination box names no stream.
        ''' </summary>
        Public SourceStream, DestinationStream As TRANSYTDataModel.TRANSYTData.TrafficStream
        ''' <summary>
        ''' getTsPhaseInfo adds one tracker, for the first lane of the source stream. DrawFlows sums
        ''' flows over every entry but reads the queue from the first entry only.
        ''' </summary>
        Public LaneFlows As List(Of LaneQueueTracker)
        Public Tag As String

        ''' <summary>
        ''' Creating the list here lets getTsPhaseInfo add to LaneFlows straight after construction.
        ''' </summary>
        Public Sub New()
            LaneFlows = New List(Of LaneQueueTracker)
        End Sub

        ''' <summary>
        ''' The movement as flow sampling names it: "source-destination".
        ''' </summary>
        Public ReadOnly Property ShortString As String
            Get
                ' Both streams must be set, since each is cast and dereferenced. getTsPhaseInfo
                ' reads this only after finding the destination. Streams "3" and "7" give "3-7".
                Return String.Format("{0}-{1}", CType(SourceStream, Core.IUniquelyIdentified).UniqueID.Value, CType(DestinationStream, Core.IUniquelyIdentified).UniqueID.Value)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Counted in setSignals from the four row check boxes. Each checked row adds 200 px of bitmap
    ''' height, which matches the 200 px step between flow panels in DrawFlows.
    ''' </summary>
    Private checkedMovementCount As Integer
    Private signalsBitmap As Bitmap
    ''' <summary>
    ''' Seconds drawn along the x axis, capped at 900 by setSignals.
    ''' </summary>
    Private totalSeconds As Integer
    ''' <summary>
    ''' Pixels per simulated second, taken from TrackBar1 (2–20).
    ''' </summary>
    Private spacing As Integer
    ''' <summary>
    ''' Together with yOrigin, offsets every flow and legend coordinate.
    ''' </summary>
    Private xOrigin As Integer
    Private yOrigin As Integer
    ''' <summary>
    ''' Gates both pnlFlows visibility and the call to DrawFlows. It starts True.
    ''' </summary>
    Private showFlows As Boolean = True
    ''' <summary>
    ''' Base height unit: the bitmap's top margin, the flow x offset, and 2.5 times it per phase row
    ''' in ComputeDiagramHeight.
    ''' </summary>
    Private Const PhaseUnit As Integer = 10

    Public ReadOnly Property datafiletransyt As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return DataFile
        End Get
    End Property

    ''' <summary>
    ''' A refresh only redraws. Data changes reach the picture through setSignals re-reading the
    ''' data file.
    ''' </summary>
    Protected Overrides Sub OnRefresh(isLoading As Boolean, sender As Object)
        setSignals()
    End Sub

    Sub New(ByVal datafileIn As Framework.DataFileNS.DataFile)
        MyBase.New(datafileIn)
        InitializeComponent()
        ' Only check boxes that sit directly in Panel2 are wired here; chkEffectiveGreens is wired
        ' on its own below.
        For Each Item As Object In Panel2.Controls
            If TypeOf (Item) Is System.Windows.Forms.CheckBox Then
                AddHandler CType(Item, CheckBox).CheckedChanged, AddressOf chkOptions_CheckedChanged
            End If
        Next
        AddHandler chkEffectiveGreens.CheckedChanged, AddressOf chkOptions_CheckedChanged

        ' Scroll fires on user moves, not when Value is set in code, so setting the range and
        ' Value below does not redraw. The explicit call at the end draws the first picture.
        AddHandler TrackBar1.Scroll, AddressOf chkOptions_CheckedChanged

        ' With the 900 s cap, spacing 5 gives 30 + 901 × 5 = 4535 px, while spacing 6 would need
        ' 5436 px, so from 6 upward the 5000 px width clamp in setSignals cuts the right side off.
        TrackBar1.Minimum = 2
        TrackBar1.Maximum = 20
        TrackBar1.Value = 3

        ' Saved movements are restored before the first draw so the opening picture already
        ' includes them.
        setFlowMovementsGui()

        Call chkOptions_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub chkOptions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        pnlFlows.Visible = showFlows
        setSignals()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole bitmap: counts the checked rows, sizes the canvas from time and phase
    ''' count, then draws the controller stream and the flows onto it.
    ''' </summary>
    Private Sub setSignals()
        checkedMovementCount = 0
        If chkTs1.Checked Then checkedMovementCount += 1
        If chkTs2.Checked Then checkedMovementCount += 1
        If chkTs3.Checked Then checkedMovementCount += 1
        If chkTs4.Checked Then checkedMovementCount += 1

        ' Total simulated time is segment length × segment count.
        Dim totalDuration As Duration = datafiletransyt.TimeSegmentManager.TimeSegmentLength * datafiletransyt.TimeSegmentManager.NumberOfTimeSegments
        totalSeconds = CInt(totalDuration.second)
        ' Four 15-minute segments give 3600 s, of which only the first 900 s are drawn.
        totalSeconds = Math.Min(totalSeconds, 15 * 60)

        spacing = TrackBar1.Value

        Dim totalHeight As Integer = PhaseUnit

        ' Exact match on UniqueID text. Empty or unknown text gives Nothing, and then only the
        ' flows are drawn.
        Dim controllerStream = (From cs In datafiletransyt.TransytData.Network.ControllerStreams.ControllerStreams
                                Where cs.UniqueID.Value = txtController.Text
                                Select cs).FirstOrDefault
        If controllerStream IsNot Nothing Then
            totalHeight += ComputeDiagramHeight(controllerStream)
        End If
        ' Bitmap width allows for the 30 px left offset of the columns and the final second.
        Dim oldBitmap As Bitmap = signalsBitmap
        ' Width is 30 + (seconds + 1) × spacing, capped at 5000. At 900 s and spacing 3 that gives
        ' 30 + 901 × 3 = 2733 px. Height reserves 200 px for every checked row, even one whose
        ' source stream is not found.
        signalsBitmap = New Bitmap(Math.Min(5000, 30 + (totalSeconds + 1) * spacing), totalHeight + checkedMovementCount * 200)

        Dim g As Graphics = Graphics.FromImage(signalsBitmap)
        g.Clear(Color.Black)
        Panel1.BackColor = Color.Black

        If controllerStream IsNot Nothing Then
            DrawControllerStream(controllerStream, g)
        End If

        If showFlows Then
            DrawFlows(g)
        End If

        ' The new image is assigned before the old bitmap is disposed, so the picture box never
        ' shows a disposed image.
        PictureBox1.Image = signalsBitmap
        ' The Graphics and the previous bitmap are disposed. The new bitmap stays referenced for display and for copying.
        g.Dispose()
        If oldBitmap IsNot Nothing Then oldBitmap.Dispose()
    End Sub

    ''' <summary>
    ''' Counts the distinct phase names used by signal-controlled traffic streams and pedestrian
    ''' crossings on this controller, at 25 px each plus 50. Three phases give 3 × 25 + 50 = 125. A
    ''' phase shared by a stream and a crossing counts once.
    ''' </summary>
    Public Function ComputeDiagramHeight(ByVal controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream) As Integer
        Dim listPhases As New List(Of String)

        Dim listMovements = From arm In datafiletransyt.TransytData.Network.Arms.Arms
                            From ts In arm.TrafficStreams.TrafficStreams
                            Where ts.IsSignalControlled.IsTrue AndAlso ts.Signals.ControllerStream.Value = controllerStream.UniqueID.Value
                            Select ts

        Dim listPedestrianCrossings = From pedx In datafiletransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                                      Where pedx.Signals.ControllerStream.Value = controllerStream.UniqueID.Value
                                      Select pedx

        For Each move As TRANSYTDataModel.TRANSYTData.TrafficStream In listMovements
            If Not listPhases.Contains(move.Signals.Phase.Value) Then listPhases.Add(move.Signals.Phase.Value)
        Next

        For Each pedx In listPedestrianCrossings
            If Not listPhases.Contains(pedx.Signals.Phase.Value) Then listPhases.Add(pedx.Signals.Phase.Value)
        Next

        Dim phaseHeight = PhaseUnit
        Dim phaseHeightMultiplier As Double = 2.5
        Dim height As Integer = 0

        For Each Phase In listPhases
            height += phaseHeight * phaseHeightMultiplier
        Next
        height += 50

        Return height
    End Function

    Private Sub DrawFlows(g As Graphics)
        Dim drawMeasuredOutline As Boolean = chkMeasuredOutline.Checked
        Dim drawMeasuredFilled As Boolean = chkMeasuredFilled.Checked
        Dim drawMeasuredDots As Boolean = chkMeasuredDots.Checked
        Dim drawMaxOutline As Boolean = chkMaxOutline.Checked
        Dim drawMaxFilled As Boolean = chkMaxFilled.Checked
        Dim drawMaxDots As Boolean = chkMaxDots.Checked
        Dim drawResultOutline As Boolean = chkResultOutline.Checked
        Dim drawResultFilled As Boolean = chkResultFilled.Checked
        Dim drawResultDots As Boolean = chkResultDots.Checked
        Dim drawLongTermOutline As Boolean = chkLongtermOutline.Checked
        Dim drawLongTermFilled As Boolean = chkLongtermFilled.Checked
        Dim drawLongTermDots As Boolean = chkLongtermDots.Checked
        Dim drawQueueOutline As Boolean = chkQueueOutline.Checked
        Dim drawQueueFilled As Boolean = chkQueueFilled.Checked
        Dim drawQueueDots As Boolean = chkQueueDots.Checked

        ' Rows are read in fixed order, and unchecked or unresolved rows are skipped, so panel i
        ' belongs to the i-th valid row rather than to check box i.
        Dim flowMovements As New List(Of SignalGroup)
        Dim flowMovementCheckBoxesNamesList As New List(Of String) From {"chkTs1", "chkTs2", "chkTs3", "chkTs4"}

        For Each flowMovementCheckBoxesName As String In flowMovementCheckBoxesNamesList
            Dim tsPhaseInfo As SignalGroup = getTsPhaseInfo(flowMovementCheckBoxesName)
            If tsPhaseInfo IsNot Nothing Then flowMovements.Add(tsPhaseInfo)
        Next


        ' fs is advanced before each use, so second 0 samples the trackers at 1 s.
        Dim fs As Duration = Duration.Zero
        Dim xOffset As Integer = PhaseUnit
        ' Bar width leaves a 1 px gap between seconds, except at spacing 2, where bars fill the
        ' full width. Spacing 3 gives 2 px bars.
        Dim yOffset As Integer = spacing - If(spacing < 3, 0, 1)
        Dim font As New Font("Arial", 7)

        ' Each array holds the previous y of every panel so outline segments join consecutive
        ' seconds. VB sizes these arrays Count + 1.
        Dim lastYMeasured(flowMovements.Count) As Single
        Dim lastYMax(flowMovements.Count) As Single
        Dim lastYResult(flowMovements.Count) As Single
        Dim lastYLongTerm(flowMovements.Count) As Single
        Dim lastYQueue(flowMovements.Count) As Single

        Dim seconds As Integer = totalSeconds
        ' The inclusive loop draws totalSeconds + 1 columns, which matches the + 1 in the bitmap
        ' width.
        For second As Integer = 0 To seconds
            fs = fs + New Duration(1.0, Kind.Seconds)
            ' Columns start 30 px in from xOrigin. lastX is the previous column and is used only
            ' when second > 0.
            Dim x As Integer = xOrigin + (30 + (second * spacing))
            Dim lastX As Integer = xOrigin + (30 + ((second - 1) * spacing))
            ' The first panel's baseline is 180 px down, and each further panel sits 200 px lower.
            Dim yOff = yOrigin + 180
            ' 3 px per pcu/minute, so a flow of 20 pcu/min plots 60 px above the baseline.
            Dim mult As Integer = 3
            For i As Integer = 0 To flowMovements.Count - 1
                With flowMovements(i)
                    Dim yResult As Integer = 0
                    Dim yMeasured As Integer = 0
                    Dim yMax As Integer = 0
                    Dim yLongTerm As Integer = 0

                    For Each pd As LaneQueueTracker In .LaneFlows
                        ' Update must run for fs before the Flow properties are read, so
                        ' the reads reflect this second.
                        pd.Update(fs, Nothing, Nothing, False)

                        ' Each lane's flow is converted to pixels with CInt before summing, so the
                        ' total is a sum of rounded values.
                        yResult += CInt(pd.FlowResult.pcu.minute * mult)
                        yMeasured += CInt(pd.FlowMeasured.pcu.minute * mult)
                        yMax += CInt(pd.FlowMax.pcu.minute * mult)
                        yLongTerm += CInt(pd.FlowLongTerm.pcu.minute * mult)
                    Next

                    ' Queue height is 4 px per entry, taken from the first tracker only.
                    Dim queueLength = .LaneFlows.First.Queue.Count * 4
                    Dim queuePendingArrivals = .LaneFlows.First.QueuePendingArrivals.Count

                    ' The time axis is labelled every 60 s, below the baseline.
                    If second Mod 60 = 0 Then g.DrawString(second.ToString, font, Brushes.White, x, yOff + 5)
                    ' Grid lines at the baseline and at 30 × mult = 90 px above it.
                    g.FillRectangle(Brushes.DarkGray, x, yOff, yOffset, 1)
                    g.FillRectangle(Brushes.DarkGray, x, yOff - (30 * mult), yOffset, 1)
                    If second = 0 Then g.DrawString("1800", font, Brushes.White, x - 28, yOff - (30 * mult) - 3)

                    ' Each series follows the same pattern: a 2 px dot, a bar down to the
                    ' baseline, or a line from the previous second. The outline's previous y is
                    ' stored only while its outline option is on.
                    If drawMeasuredDots Then g.FillRectangle(Brushes.Red, x, yOff - yMeasured, 2, 2)
                    If drawMeasuredFilled Then g.FillRectangle(Brushes.Red, x, yOff - yMeasured, yOffset, yMeasured)
                    If drawMeasuredOutline Then
                        If second > 0 Then g.DrawLine(Pens.Red, lastX, yOff - lastYMeasured(i), x, yOff - yMeasured)
                        lastYMeasured(i) = yMeasured
                    End If

                    If drawMaxDots Then g.FillRectangle(Brushes.CornflowerBlue, x, yOff - yMax, 2, 2)
                    If drawMaxFilled Then g.FillRectangle(Brushes.CornflowerBlue, x, yOff - yMax, yOffset, yMax)
                    If drawMaxOutline Then
                        If second > 0 Then g.DrawLine(Pens.CornflowerBlue, lastX, yOff - lastYMax(i), x, yOff - yMax)
                        lastYMax(i) = yMax
                    End If

                    If drawResultDots Then g.FillRectangle(Brushes.Yellow, x, yOff - yResult, 2, 2)
                    If drawResultFilled Then g.FillRectangle(Brushes.Yellow, x, yOff - yResult, yOffset, yResult)
                    If drawResultOutline Then
                        If second > 0 Then g.DrawLine(Pens.Yellow, lastX, yOff - lastYResult(i), x, yOff - yResult)
                        lastYResult(i) = yResult
                    End If

                    If drawLongTermDots Then g.FillRectangle(Brushes.Orange, x, yOff - yLongTerm, 2, 2)
                    If drawLongTermFilled Then g.FillRectangle(Brushes.Orange, x, yOff - yLongTerm, yOffset, yLongTerm)
                    If drawLongTermOutline Then
                        If second > 0 Then g.DrawLine(Pens.Orange, lastX, yOff - lastYLongTerm(i), x, yOff - yLongTerm)
                        lastYLongTerm(i) = yLongTerm
                    End If

                    If drawQueueDots Then g.FillRectangle(Brushes.Lime, x, yOff - queueLength, 2, 2)
                    If drawQueueFilled Then g.FillRectangle(Brushes.Lime, x, yOff - queueLength, yOffset, queueLength)
                    If drawQueueOutline Then
                        If second > 0 Then g.DrawLine(Pens.Lime, lastX, yOff - lastYQueue(i), x, yOff - queueLength)
                        lastYQueue(i) = queueLength
                    End If

                    ' Moves down to the next movement's panel.
                    yOff += 200
                End With
            Next
        Next

        ' The legend stacks one 12 px line at the top left for each series that has any style
        ' checked.
        Dim xLegend As Integer = 5 + xOrigin
        Dim yLegend As Integer = yOrigin
        Dim legendFontHeight As Integer = 12
        Dim legendFont As New Font("Arial", 8)
        If drawMeasuredOutline Or drawMeasuredFilled Or drawMeasuredDots Then
            g.DrawString("Measured", legendFont, Brushes.Red, xLegend, yLegend)
            yLegend += legendFontHeight
        End If
        If drawMaxOutline Or drawMaxFilled Or drawMaxDots Then
            g.DrawString("Max", legendFont, Brushes.CornflowerBlue, xLegend, yLegend)
            yLegend += legendFontHeight
        End If
        If drawResultOutline Or drawResultFilled Or drawResultDots Then
            g.DrawString("Result", legendFont, Brushes.Yellow, xLegend, yLegend)
            yLegend += legendFontHeight
        End If
        If drawLongTermOutline Or drawLongTermFilled Or drawLongTermDots Then
            g.DrawString("Longterm", legendFont, Brushes.Orange, xLegend, yLegend)
            yLegend += legendFontHeight
        End If
        If drawQueueOutline Or drawQueueFilled Or drawQueueDots Then
            g.DrawString("Queue", legendFont, Brushes.Lime, xLegend, yLegend)
            yLegend += legendFontHeight
        End If
        font.Dispose()
        legendFont.Dispose()
    End Sub

    ''' <summary>
    ''' Derives the box names from the check box name: "chkTs2" gives "txtTs2Src" and "txtTs2Dest".
    ''' Returns Nothing for an unchecked row or an unknown source.
    ''' </summary>
    Private Function getTsPhaseInfo(ByVal checkBoxName As String) As SignalGroup
        Dim cb As CheckBox = CType(Me.Controls.Find(checkBoxName, True).FirstOrDefault, CheckBox)

        If cb Is Nothing Then Return Nothing

        Dim textBoxSourceName = "txt" & checkBoxName.Substring(3) & "Src"
        Dim textBoxDestinationName = "txt" & checkBoxName.Substring(3) & "Dest"
        ' The boxes must exist, since First throws when nothing is found.
        Dim textBoxSource As TextBox = CType(Me.Controls.Find(textBoxSourceName, True).First, TextBox)
        Dim textBoxDestination As TextBox = CType(Me.Controls.Find(textBoxDestinationName, True).First, TextBox)

        If cb.Checked Then

            ' Streams are searched across every arm, and the first UniqueID match wins.
            Dim info As New SignalGroup With {
                    .SourceStream = (From arm In datafiletransyt.TransytData.Network.Arms.Arms
                                     From ts In arm.TrafficStreams.TrafficStreams
                                     Where CType(ts, Core.IUniquelyIdentified).UniqueID.Value = textBoxSource.Text
                                     Select ts).FirstOrDefault,
                    .DestinationStream = (From arm In datafiletransyt.TransytData.Network.Arms.Arms
                                          From ts In arm.TrafficStreams.TrafficStreams
                                          Where CType(ts, Core.IUniquelyIdentified).UniqueID.Value = textBoxDestination.Text
                                          Select ts).FirstOrDefault
                }

            If info.SourceStream IsNot Nothing Then
                If info.DestinationStream IsNot Nothing Then
                    ' The tracker follows the source's first lane against the last run's lane
                    ' results. The movement name is passed only when the destination stream was
                    ' found, otherwise an empty string is passed.
                    info.LaneFlows.Add(New LaneQueueTracker(info.SourceStream.Lanes.Lanes.First, datafiletransyt.LastRunLaneAnalysisResults, "", "", info.ShortString))
                Else
                    info.LaneFlows.Add(New LaneQueueTracker(info.SourceStream.Lanes.Lanes.First, datafiletransyt.LastRunLaneAnalysisResults, "", "", ""))
                End If

                Return info
            End If
        End If
        Return Nothing
    End Function

    Private Sub mnuCopyAsBitmap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuCopyAsBitmap.Click
        CopyToClipboard()
    End Sub

    Private Sub mnuCopyAsMetafile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuCopyAsMetafile.Click
        ' An empty bitmap of the picture's size supplies a device context that sizes the metafile
        ' in pixels. That context is released and the bitmap disposed before drawing starts.
        Dim width As Integer = signalsBitmap.Width
        Dim height As Integer = signalsBitmap.Height
        Dim referenceBitmap As New Bitmap(width, height)
        Dim nonGlassGraphics As Graphics = Graphics.FromImage(referenceBitmap)
        Dim hdc As IntPtr = nonGlassGraphics.GetHdc()
        Dim rect As Rectangle = New Rectangle(0, 0, width, height)
        Dim m As Imaging.Metafile = New Imaging.Metafile(hdc, rect, Imaging.MetafileFrameUnit.Pixel)
        nonGlassGraphics.ReleaseHdc(hdc)
        nonGlassGraphics.Dispose()
        referenceBitmap.Dispose()
        nonGlassGraphics = Graphics.FromImage(m)
        nonGlassGraphics.Clear(Color.Black)
        ' The log is redrawn into the metafile rather than copied from signalsBitmap.
        DrawLog(nonGlassGraphics)

        nonGlassGraphics.Dispose()
        ClipboardHelper.PutEnhMetafileOnClipboard(IntPtr.Zero, m)
        m.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the log afresh, so the flows are recalculated: the controller stream named in the box
    ''' (matched by UniqueID text; with no match, only the flows), then the flows if shown.
    ''' </summary>
    Private Sub DrawLog(ByVal g As Graphics)
        ' DrawLog does not clear the surface: the metafile caller clears it to black and the print
        ' caller to light gray before calling it.
        Dim controllerStream = (From cs In datafiletransyt.TransytData.Network.ControllerStreams.ControllerStreams
                                Where cs.UniqueID.Value = txtController.Text
                                Select cs).FirstOrDefault
        If controllerStream IsNot Nothing Then
            DrawControllerStream(controllerStream, g)
        End If

        If showFlows Then
            DrawFlows(g)
        End If
    End Sub

    Private Sub CopyToClipboard()
        Clipboard.Clear()
        ' Copies the last bitmap drawn by setSignals. Its flows are not recomputed.
        Clipboard.SetImage(signalsBitmap)
    End Sub

    Public Overrides ReadOnly Property CanCopy As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The picture goes to the clipboard, and the returned text is empty.
    ''' </summary>
    Public Overrides Function CopyData(Optional Quiet As Boolean = False) As String
        CopyToClipboard()
        Return ""
    End Function

    Public Overrides ReadOnly Property CanPrintPreview As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanPrint As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub PrintPreview()
        ' The page handler is attached only for the duration of the call on the shared
        ' PrintDocument, and Finally detaches it even if the preview throws.
        AddHandler AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        Try
            PrintHelper.PrintPreview()
        Finally
            RemoveHandler AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        End Try
    End Sub

    Public Overrides Sub Print()
        ' Same attach-and-detach pattern as PrintPreview.
        AddHandler AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        Try
            PrintHelper.PrintDirect()
        Finally
            RemoveHandler AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        End Try
    End Sub

    ''' <summary>
    ''' This draws the page afresh instead of reusing the bitmap, so the flows are recalculated. The
    ''' whole page, heading included, is drawn as a picture.
    ''' </summary>
    Public Sub OnPrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        PrintHelper.DrawAsPicture(e.Graphics, e.PageBounds, Sub(g, bounds)
                                                                 g.Clear(Color.LightGray)
                                                                 DrawLog(g)
                                                                 ' The heading stands at the top of the margin box.
                                                                 PrintHelper.DrawLogo(g, New Rectangle(e.MarginBounds.Left, e.MarginBounds.Top + 40, e.MarginBounds.Width, e.MarginBounds.Height - 40), DataFile, Translator.Translate("Signals log"), "")
                                                             End Sub)
    End Sub

    Private Sub txtController_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles txtController.TextChanged
        ' Runs on every keystroke, so the controller match and the whole bitmap are redone each
        ' time.
        chkOptions_CheckedChanged(Me, e)
    End Sub

    Private Sub TrackBar1_ValueChanged(sender As Object, e As EventArgs)
        chkOptions_CheckedChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Checking a row succeeds only when its source box has text, and a source-destination row also
    ''' warns if flow sampling is off. A checked row is unchecked. The rows are then saved and the
    ''' diagram redrawn.
    ''' </summary>
    Private Sub chkTs1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles chkTs1.Click, chkTs2.Click, chkTs3.Click, chkTs4.Click
        Dim chk As CheckBox = CType(sender, CheckBox)

        If chk.Checked = False Then
            Dim s As String = getFlowMovementString(chk.Name)
            If Not String.IsNullOrEmpty(s) Then
                chk.Checked = True
                If s.Contains("-") Then CheckFlowSampleSetting()
            End If
        Else
            chk.Checked = False
        End If

        setFlowMovements()
        chkOptions_CheckedChanged(Me, e)
    End Sub

    Private Function CheckFlowSampleSetting() As Boolean
        ' Warns when DoFlowSampling is off. The result does not stop the row from being checked.
        If datafiletransyt.TransytData.Options.LaneSimulationOptions.DoFlowSampling.IsFalse Then

            MsgBox(
                "DoFlowSampling in Simulation Options is currently turned off, so no flow data will be collected.",
                vbExclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns "" with a message when the source is empty, the source alone when there is no
    ''' destination, and otherwise "source-destination", so "3" and "7" give "3-7".
    ''' </summary>
    Private Function getFlowMovementString(ByVal checkBoxName As String) As String

        Dim textBoxSourceName = "txt" & checkBoxName.Substring(3) & "Src"
        Dim textBoxDestinationName = "txt" & checkBoxName.Substring(3) & "Dest"

        Dim textBoxSource As TextBox = CType(Me.Controls.Find(textBoxSourceName, True).First, TextBox)
        Dim textBoxDestination As TextBox = CType(Me.Controls.Find(textBoxDestinationName, True).First, TextBox)

        'Only accept valid entries
        If String.IsNullOrEmpty(textBoxSource.Text) Then
            MsgBox("A source traffic stream must be entered.", vbExclamation)
            Return String.Empty
        ElseIf String.IsNullOrEmpty(textBoxDestination.Text) Then
            Return textBoxSource.Text
        Else
            Return String.Format("{0}-{1}", textBoxSource.Text, textBoxDestination.Text)
        End If
    End Function

    ''' <summary>
    ''' Checked rows with no source are unchecked, with a message for each. If no valid row remains,
    ''' the saved list is cleared.
    ''' </summary>
    Private Sub setFlowMovements()
        ' Collects the valid checked rows in chkTs1–chkTs4 order. Checked rows with no source are
        ' unchecked, which can show a message per row.
        Dim listFms As New List(Of String)

        Dim listCheckBoxNames As New List(Of String) From {"chkTs1", "chkTs2", "chkTs3", "chkTs4"}

        For Each Name As String In listCheckBoxNames
            Dim cb As CheckBox = CType(Me.Controls.Find(Name, True).FirstOrDefault, CheckBox)
            If cb.Checked Then
                Dim fmString As String = getFlowMovementString(Name)
                'Only accept valid entries
                If Not String.IsNullOrEmpty(fmString) Then
                    listFms.Add(fmString)
                Else
                    cb.Checked = False
                End If
            End If
        Next
        ' The list replaces the saved movements as a whole.
        datafiletransyt.TransytData.Options.LaneSimulationOptions.FlowSamplingMovements.ValueCsv =
            listFms
    End Sub

    ''' <summary>
    ''' The i-th saved movement fills the i-th row, so at most four saved entries fit the four
    ''' names.
    ''' </summary>
    Private Sub setFlowMovementsGui()
        Dim listCheckBoxNames As New List(Of String) From {"chkTs1", "chkTs2", "chkTs3", "chkTs4"}
        Dim listFms As List(Of String) =
                datafiletransyt.TransytData.Options.LaneSimulationOptions.FlowSamplingMovements.ValueCsv
        For i As Integer = 0 To listFms.Count - 1
            Dim fm As String = listFms(i)
            Dim checkBoxName As String = listCheckBoxNames(i)
            Dim textBoxSourceName = "txt" & checkBoxName.Substring(3) & "Src"
            Dim textBoxDestinationName = "txt" & checkBoxName.Substring(3) & "Dest"

            Dim textBoxSource As TextBox = CType(Me.Controls.Find(textBoxSourceName, True).First, TextBox)
            Dim textBoxDestination As TextBox = CType(Me.Controls.Find(textBoxDestinationName, True).First, TextBox)

            ' "3-7" splits into source "3" and destination "7". "3" leaves the destination box as
            ' it was, and so does an ID containing "-", which yields more than two parts.
            Dim streams() As String = fm.Split("-")

            Dim cb As CheckBox = CType(Me.Controls.Find(checkBoxName, True).FirstOrDefault, CheckBox)
            cb.Checked = True
            textBoxSource.Text = streams(0)
            If streams.Count = 2 Then textBoxDestination.Text = streams(1)
        Next
    End Sub

    ''' <summary>
    ''' Leaving any source or destination box saves the rows and redraws, so typed edits are stored
    ''' without clicking the check box.
    ''' </summary>
    Private Sub txtTs_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtTs4Src.LostFocus, txtTs3Src.LostFocus, txtTs2Src.LostFocus, txtTs1Src.LostFocus,
             txtTs1Dest.LostFocus, txtTs2Dest.LostFocus, txtTs3Dest.LostFocus, txtTs4Dest.LostFocus
        setFlowMovements()
        chkOptions_CheckedChanged(Me, e)
    End Sub

End Class
End Namespace
