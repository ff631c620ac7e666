' Draws a signal-timing diagram for one controller: a time axis across the cycle, one or more rows
' per phase with green, amber and blackout bands, resultant stages spanning the full height,
' delays, intergreen links, labels and an optional phase-type legend. Draw, SaveImage and the
' clipboard methods set Bounds to the target area and call Render. Render measures the labels,
' shrinks Bounds to the plot area, then paints periods, intergreens, the axis, labels, legend and
' watermarks in that order. DrawPeriods rebuilds Columns (phase ID to row record) and fills
' Regions with shapes whose object reference says what each one shows; later passes and the
' row-position maths depend on both. Every time is turned into x by adding CycleOffset and
' wrapping by the cycle time, so an interval that crosses the cycle end becomes two regions, one
' at each edge.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports App.Common
Imports App.FileLoading
Imports App.SignalDefaults
Imports Framework.FrameworkData
Imports Localisation
Imports SignalModel
Imports TransytSignals.Model
Imports TransytSignals.Validation

Namespace PhaseTimingsViews
''' <summary>
''' Display options are public fields: a caller sets Controller, the colours and the Show flags,
''' then calls Draw or one of the export methods; Bounds and Regions hold the last rendered state.
''' </summary>
Friend Class DiagramPainter

#Region "Nested Types"

    ''' <summary>
    ''' Wraps a green period so that its blackout regions can be told apart by type from the green
    ''' period's own regions, which hold the PhaseGreenPeriod directly; DrawPeriods fills regions of
    ''' this type with the blackout brush.
    ''' </summary>
    Public Class GreenPeriodTag
        Public ReadOnly GreenPeriod As PhaseGreenPeriod

        Public Sub New(ByVal greenPeriodIn As PhaseGreenPeriod)
            GreenPeriod = greenPeriodIn
        End Sub
    End Class

    ''' <summary>
    ''' Wraps a green period for an amber region and records which end of the green it belongs to,
    ''' which DrawPeriods reads to choose the gradient.
    ''' </summary>
    Public Class AmberPeriodTag
        Public ReadOnly GreenPeriod As PhaseGreenPeriod

        Public Sub New(ByVal greenPeriodIn As PhaseGreenPeriod, AmberType As DiagramPainter.AmberType)
            GreenPeriod = greenPeriodIn
            StartEndAmberType = AmberType
        End Sub

        Public Property StartEndAmberType As DiagramPainter.AmberType
    End Class

    ''' <summary>
    ''' StartAmber regions are filled with a gradient from AmberStartColor to AmberEndColor,
    ''' EndAmber regions with AmberStartColor alone.
    ''' </summary>
    Public Enum AmberType

        StartAmber = 0

        EndAmber = 1
    End Enum

    ''' <summary>
    ''' Returns the row names for a phase; BuildColumns gives each name its own row when
    ''' ListDelayItems is set, otherwise it shows only the count of names on a single row.
    ''' </summary>
    Public Delegate Function PhaseLabelProvider(ByVal phase As PlanPhase, ByVal controllerID As String) As List(Of String)

#End Region

    ''' <summary>
    ''' The label widths set here are only starting values, because Render calls MeasureLabelWidths
    ''' on every pass and overwrites both; Margin is kept and taken off the top and bottom of the
    ''' plot.
    ''' </summary>
    Public Sub New(Optional ByVal mode As DrawStyle = DrawStyle.Normal)
        Regions = New List(Of PickRegion)
        LabelWidth = 40
        RightLabelWidth = 40
        Margin = 20
    End Sub

    Protected Overrides Sub Finalize()
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Draws the baseline along the bottom of the plot and, if ShowTimeAxis is set, minor and
    ''' labelled ticks from 0 up to the cycle time inclusive.
    ''' </summary>
    Private Sub DrawTimeAxis(ByVal g As Graphics)
        g.DrawLine(Pens.Black, Bounds.Left, Bounds.Bottom, Bounds.Right, Bounds.Bottom)
        If ShowTimeAxis Then
            Dim font As Font = New Font("Arial", 10.0!)
            Dim stringFormat As StringFormat = New StringFormat()
            stringFormat.Alignment = StringAlignment.Center
            stringFormat.LineAlignment = StringAlignment.Near
            stringFormat.FormatFlags = StringFormatFlags.NoClip
            Dim tickStep As Integer
            Dim labelStep As Integer
            ' tickStep is the minor tick step and labelStep is the labelled step, both in seconds. Above 300
            ' s: 10 and 100. From 100 to 300 s: 2 and 20. Below 15 s: every second is labelled.
            ' Otherwise: 1 and 10.
            If Controller.Cycletime > 300 Then
                tickStep = 10
                labelStep = 100
            ElseIf Controller.Cycletime > 99 Then
                tickStep = 2
                labelStep = 20
            ElseIf Controller.Cycletime < 15 Then
                tickStep = 1
                labelStep = 1
            Else
                tickStep = 1
                labelStep = 10
            End If

            ' Ticks start at GetPhaseY(0), which is Bounds.Bottom, and the negative height below
            ' makes them rise from the baseline: 5 px for minor ticks, 10 px for labelled ones.
            Dim tickLength As Integer
            Dim cycletime As Integer = Controller.Cycletime
            For tickTime As Integer = 0 To cycletime Step tickStep
                tickLength = 5
                Dim point As Point = New Point(GetXForCycleTime(tickTime), GetPhaseY(0))
                If tickTime Mod labelStep = 0 Then
                    tickLength = 10
                    ' GetXForCycleTime wraps the cycle time itself back to the left edge. With no
                    ' offset the final label is moved to the right edge (cycle 60 s: time 60 would
                    ' map to x of time 0). With an offset, time 60 lands where time 0 already
                    ' sits, so it is skipped so that no position gets two labels.
                    If tickTime = Controller.Cycletime Then
                        If CycleOffset <> 0 Then Continue For
                        point.X = Bounds.Right
                    End If

                    g.DrawString(CStr(tickTime), font, Brushes.Black, point, stringFormat)
                End If

                g.DrawLine(Pens.Black, point, point + New Size(0, -tickLength))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes each row's phase ID right-aligned just left of the plot and its row name, if any,
    ''' left-aligned just right of it. It reads Columns, so it has to run after DrawPeriods in the
    ''' same render.
    ''' </summary>
    Private Sub DrawPhaseLabels(ByVal g As Graphics)
        Dim font As Font = GetLabelFont()
        Dim point As Point
        Dim namePoint As Point
        Dim stringFormat As StringFormat = New StringFormat()
        stringFormat.Alignment = StringAlignment.Far
        stringFormat.LineAlignment = StringAlignment.Center
        stringFormat.FormatFlags = StringFormatFlags.NoClip
        Dim sF As StringFormat = New StringFormat()
        sF.Alignment = StringAlignment.Near
        sF.LineAlignment = StringAlignment.Center
        sF.FormatFlags = StringFormatFlags.NoClip
        For Each record In Columns.Values
            For Each item In record._hits
                point.Y = GetPhaseY(item)
                point.X = Bounds.Left - 2
                namePoint.Y = GetPhaseY(item)
                namePoint.X = Bounds.Right + 2
                g.DrawString(record._phaseId, font, Brushes.Black, point, stringFormat)
                If record._names(item) <> "" Then g.DrawString(record._names(item), font, Brushes.Black, namePoint, sF)
            Next
        Next

        ' The red line marks cycle time 0, which lies on the left edge only when CycleOffset is
        ' zero.
        Dim redPen As Pen = New Pen(Color.Red, 2.0!)
        g.DrawLine(redPen, GetXForCycleTime(0), Bounds.Bottom, GetXForCycleTime(0), Bounds.Top)
        redPen.Dispose()
        font.Dispose()
    End Sub

    ''' <summary>
    ''' Lays out the phase-type legend below the plot as a flowing row of swatches and text. Entries
    ''' that do not fit before maxRight wrap to a new line at LabelWidth. It returns the height
    ''' used, one line plus one more per wrap. Render calls it with measureOnly True to reserve
    ''' space and again with False to paint; Bounds.Width is the same in both calls, so the wraps
    ''' agree.
    ''' </summary>
    Private Function DrawLegend(ByVal g As Graphics, ByVal measureOnly As Boolean) As Integer
        Dim font As Font = New Font("Arial", 8.0!)
        Dim location As Point = New Point(LabelWidth, Bounds.Bottom + 20)
        Dim size As Size = New Size(18, 13)
        Dim swatchGap As Integer = 21
        Dim entryGap As Integer = 12
        Dim lineHeight As Integer = 15
        Dim maxRight As Integer = Bounds.Width + RightLabelWidth
        ' The set is rebuilt from the controller on each call, so the legend lists only the phase
        ' types present now.
        _phaseTypes.Clear()
        For Each item In Controller.PhasesSorted
            If Not _phaseTypes.Contains(item.PhaseType) Then _phaseTypes.Add(item.PhaseType)
        Next

        ' Types that share a colour in GetPhaseTypeBrush share one swatch; the swatch is painted
        ' with the brush of the first type in the group.
        Dim totalHeight As Integer = lineHeight
        If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.NotSpecified) Or _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Traffic) Or _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Wigwag) Then
            Dim text = ""
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Traffic) Then text &= "Traffic, "
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.NotSpecified) Then text &= "Unspecified, "
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Wigwag) Then text &= "Wig-wag, "
            ' Removes the trailing ", " added after the last name; the enclosing test makes sure
            ' at least one name was added, so the string is never too short for this cut.
            text = text.Substring(0, text.Length - 2)
            Dim sizeF As SizeF = g.MeasureString(text, font)
            ' Wrap test, for example maxRight 540 (plot 500 + right labels 40): an entry 50 px
            ' wide starting at x 480 needs 50 + 21 + 480 = 551, so it moves to x = LabelWidth on
            ' the next line and the height grows by 15.
            If sizeF.Width + swatchGap + location.X > maxRight Then
                location.X = LabelWidth
                location.Y += lineHeight
                totalHeight += lineHeight
            End If

            Dim rectangle As Rectangle = New Rectangle(location, size)
            If measureOnly = False Then g.FillRectangle(GetPhaseTypeBrush(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Traffic), rectangle)
            location.X += swatchGap
            If measureOnly = False Then g.DrawString(text, font, Brushes.Black, location)
            location.X += CInt(sizeF.Width + entryGap)
        End If

        If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian) Then
            Dim text As String = "Pedestrian"
            Dim sizeF As SizeF = g.MeasureString(text, font)
            If sizeF.Width + swatchGap + location.X > maxRight Then
                location.X = LabelWidth
                location.Y += lineHeight
                totalHeight += lineHeight
            End If

            Dim rectangle As Rectangle = New Rectangle(location, size)
            If measureOnly = False Then g.FillRectangle(GetPhaseTypeBrush(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian), rectangle)
            location.X += swatchGap
            If measureOnly = False Then g.DrawString(text, font, Brushes.Black, location)
            location.X += CInt(sizeF.Width + entryGap)
        End If

        If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Indicativearrow) Or _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Filter) Then
            Dim text = ""
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Indicativearrow) Then text &= "Indicative arrow, "
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Filter) Then text &= "Filter, "
            text = text.Substring(0, text.Length - 2)
            Dim sizeF As SizeF = g.MeasureString(text, font)
            If sizeF.Width + swatchGap + location.X > maxRight Then
                location.X = LabelWidth
                location.Y += lineHeight
                totalHeight += lineHeight
            End If

            Dim rectangle As Rectangle = New Rectangle(location, size)
            If measureOnly = False Then g.FillRectangle(GetPhaseTypeBrush(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Indicativearrow), rectangle)
            location.X += swatchGap
            If measureOnly = False Then g.DrawString(text, font, Brushes.Black, location)
            location.X += CInt(sizeF.Width + entryGap)
        End If

        If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Bus) Or _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Cycle) Or _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.LRT) Or _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Tram) Then
            Dim text As String = ""
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Bus) Then text &= "Bus, "
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Cycle) Then text &= "Cycle, "
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.LRT) Then text &= "LRT, "
            If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Tram) Then text &= "Tram, "
            text = text.Substring(0, text.Length - 2)
            Dim sizeF As SizeF = g.MeasureString(text, font)
            If sizeF.Width + swatchGap + location.X > maxRight Then
                location.X = LabelWidth
                location.Y += lineHeight
                totalHeight += lineHeight
            End If

            Dim rectangle As Rectangle = New Rectangle(location, size)
            If measureOnly = False Then g.FillRectangle(GetPhaseTypeBrush(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Bus), rectangle)
            location.X += swatchGap
            If measureOnly = False Then g.DrawString(text, font, Brushes.Black, location)
            location.X += CInt(sizeF.Width + entryGap)
        End If

        ' Dummy is the last entry, so x is not advanced past it.
        If _phaseTypes.Contains(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy) Then
            Dim text As String = "Dummy"
            Dim sizeF As SizeF = g.MeasureString(text, font)
            If sizeF.Width + swatchGap + location.X > maxRight Then
                location.X = LabelWidth
                location.Y += lineHeight
                totalHeight += lineHeight
            End If

            Dim rectangle As Rectangle = New Rectangle(location, size)
            If measureOnly = False Then g.FillRectangle(GetPhaseTypeBrush(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy), rectangle)
            location.X += swatchGap
            If measureOnly = False Then g.DrawString(text, font, Brushes.Black, location)
        End If

        Return totalHeight
    End Function

    ''' <summary>
    ''' Returns a new brush on each call for the caller to dispose: solid colours for most groups, a
    ''' grey hatch for dummy phases, and Nothing for any type not listed.
    ''' </summary>
    Private Function GetPhaseTypeBrush(ByVal phaseType As MetaEnumerationPhaseTypes.MetaEnumPhaseTypes) As Brush
        Dim result As Brush = Nothing
        Select Case phaseType
            Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian
                result = New SolidBrush(Color.Blue)
            Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Indicativearrow, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Filter
                result = New SolidBrush(Color.DarkGreen)
            Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Tram, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Cycle, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.LRT, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Bus
                result = New SolidBrush(Color.Violet)
            Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy
                result = New HatchBrush(HatchStyle.Percent60, Color.FromArgb(158, 158, 158), Color.Transparent)
            Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Traffic, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Wigwag, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.NotSpecified
                result = New SolidBrush(DefaultBrushColor)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Used only when there is no controller: the translated Title is centred in red over the whole
    ''' Bounds.
    ''' </summary>
    Private Sub DrawTitleMessage(ByVal g As Graphics)
        Dim font As Font = New Font("Arial", 12.0!, FontStyle.Bold)
        Dim stringFormat As StringFormat = New StringFormat()
        stringFormat.Alignment = StringAlignment.Center
        stringFormat.LineAlignment = StringAlignment.Center
        stringFormat.FormatFlags = StringFormatFlags.NoClip
        g.DrawString(Translator.Translate(Title), font, Brushes.Red, Bounds, stringFormat)
        font.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a 3-px red line down the right edge of Bounds.
    ''' </summary>
    Private Sub DrawCycleEndLine(ByVal g As Graphics, ByVal top As Integer, ByVal bottom As Integer, Optional ByVal offset As Integer = 0)
        Dim solidBrush As SolidBrush = New SolidBrush(Color.Red)
        Dim pen As Pen = New Pen(Color.Red, 3.0!)
        g.DrawLine(pen, Bounds.X + Bounds.Width, Bounds.Y, Bounds.X + Bounds.Width, Bounds.Y + Bounds.Height)
        pen.Dispose()
        solidBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Gives each phase, in sorted order, one or more consecutive row numbers starting at 1 and a
    ''' name for each row. Example with ListDelayItems set: phase A with labels x and y gets rows 1
    ''' and 2; phase B with none gets row 3 with an empty name. Without the flag A gets row 1 named
    ''' "2 Items" and B row 2. The row numbers become y positions through GetPhaseY, and
    ''' Dictionary.Add throws if two phases share an ID.
    ''' </summary>
    Private Function BuildColumns() As Dictionary(Of String, PickPhaseRecord)
        Dim num As Integer = 1
        Dim dictionary As Dictionary(Of String, PickPhaseRecord) = New Dictionary(Of String, PickPhaseRecord)()
        For Each item In Controller.PhasesSorted
            Dim record As PickPhaseRecord = New PickPhaseRecord(item, Controller.DataFile)
            Dim list As List(Of String) = New List(Of String)()
            ' Without a provider the list stays empty, so every phase gets exactly one unnamed
            ' row.
            If LabelProvider IsNot Nothing Then list = LabelProvider.Invoke(item, Controller.SignalControllerId)
            If ListDelayItems Then
                If list.Count = 0 Then
                    record._hits.Add(num)
                    record._names.Add(num, "")
                    num += 1
                Else
                    For Each rowName In list
                        record._hits.Add(num)
                        record._names.Add(num, rowName)
                        num += 1
                    Next
                End If
            ElseIf list.Count = 0 Then
                record._hits.Add(num)
                record._names.Add(num, "")
                num += 1
            Else
                record._hits.Add(num)
                record._names.Add(num, String.Format("{0} {1}", list.Count, If(list.Count = 1, Translator.Translate("Item"), Translator.Translate("Items"))))
                num += 1
            End If

            dictionary.Add(item.Id, record)
        Next

        Return dictionary
    End Function

    ''' <summary>
    ''' Builds Columns and all Regions for this render, then paints them in separate passes by
    ''' object type: greens, stages drawn over them, blackouts, ambers, losing delays, gaining
    ''' delays, then the optional gap hatch, gap labels and minimum hatch. The order of passes
    ''' decides what covers what.
    ''' </summary>
    Private Sub DrawPeriods(ByVal g As Graphics)
        ' Columns must be rebuilt first, because every region builder below finds row positions
        ' through GetPhaseOffsets and VisiblePhaseCount, which read it.
        Columns = BuildColumns()
        For Each phase In Controller.PhasesSorted
            For Each period In phase.GreenPeriods
                Regions.AddRange(GetGreenPeriodRegions(period))
            Next
        Next

        For Each resultantStage In Controller.ResultantStages
            Regions.AddRange(GetStageRegions(resultantStage))
        Next

        If ShowDelays Then
            For Each delay In Controller.Delays
                Regions.AddRange(GetDelayRegions(delay))
            Next
        End If

        For Each phase In Controller.PhasesSorted
            Regions.AddRange(GetPhaseRowRegions(phase))
        Next

        For Each phase In Controller.PhasesSorted
            For Each period In phase.GreenPeriods
                Regions.AddRange(GetBlackoutRegions(period))
            Next
        Next

        ' Pedestrian phases get no amber regions in either of the two amber blocks.
        If ShowStartAmbers Then
            For Each phase In Controller.PhasesSorted
                If phase.PhaseType = MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then Continue For
                For Each period In phase.GreenPeriods
                    Regions.AddRange(GetAmberRegions(period, AmberType.EndAmber))
                Next
            Next
        End If

        If ShowEndAmbers Then
            For Each phase In Controller.PhasesSorted
                For Each period In phase.GreenPeriods
                    If phase.PhaseType <> MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then Regions.AddRange(GetAmberRegions(period, AmberType.StartAmber))
                Next
            Next
        End If

        Dim brush As Brush = New SolidBrush(DefaultBrushColor)
        Dim blackoutBrush As Brush = New SolidBrush(GreenPeriodColor)
        Dim effectiveGreenBrush As Brush = New SolidBrush(EffectiveGreenColor)
        Dim dummyBrush As Brush = GetPhaseTypeBrush(MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy)
        Dim hatchBrush As HatchBrush = New HatchBrush(HatchStyle.Percent60, Color.FromArgb(190, 190, 255), Color.Transparent)
        Dim font As Font = New Font("Arial", 7.0!, FontStyle.Regular)
        Dim font2 As Font = New Font("Arial", 9.0!, FontStyle.Bold)
        Dim stageLabelFont As Font = New Font("Arial", 12.0!, FontStyle.Bold)
        Dim delayLabelFont As Font = New Font("Arial", 9.0!, FontStyle.Bold)
        Dim timingLabelFont As Font = New Font("Arial", 7.0!, FontStyle.Regular)
        Dim sF As StringFormat = New StringFormat(StringFormatFlags.NoClip)
        Dim fillBrush As Brush = Brushes.Black
        ' Green pass: only regions whose reference is the period itself. Blackout and amber
        ' regions hold wrapper tags and are skipped here.
        For Each pick In Regions
            If TypeOf pick._objectRef Is PhaseGreenPeriod Then
                Dim isDummy As Boolean = False
                ' With ShowPhaseTypes, the fill brush is replaced by the phase type's brush for
                ' each region and the previous one is disposed; without it every green uses
                ' DefaultBrushColor.
                If ShowPhaseTypes Then
                    Dim phaseType As MetaEnumerationPhaseTypes.MetaEnumPhaseTypes = Controller.Phases(CType(pick._objectRef, PhaseGreenPeriod).Phase).PhaseType
                    If phaseType = MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy Then
                        isDummy = True
                    Else
                        isDummy = False
                        If brush IsNot Nothing Then brush.Dispose()
                        brush = GetPhaseTypeBrush(phaseType)
                    End If
                End If

                ' "Eff" marks the thin effective-green strips from GetGreenPeriodRegions; dummy
                ' phases get the light hatch there instead of EffectiveGreenColor.
                If pick._tag = "Eff" Then
                    g.FillRegion(CType(IIf(isDummy, hatchBrush, effectiveGreenBrush), Brush), pick._region)
                Else
                    g.FillRegion(CType(IIf(isDummy, dummyBrush, brush), Brush), pick._region)
                    ' The marker is a line along the bottom edge of the green: black 3 px when the
                    ' length equals the phase minimum, and when it is shorter a 4-px or 5-px line
                    ' in an application colour, chosen by ShowBelowMinimumHighlight.
                    If ShowMinimumMarkers Then
                        Dim period As PhaseGreenPeriod = CType(pick._objectRef, PhaseGreenPeriod)
                        Dim periodBounds As RectangleF = pick._region.GetBounds(g)
                        Dim point As PointF = New PointF(periodBounds.X, periodBounds.Y + periodBounds.Height)
                        Dim point2 As PointF = New PointF(periodBounds.X + periodBounds.Width, periodBounds.Y + periodBounds.Height)
                        If period.Length = Controller.Phases(period.Phase).Minimum Then
                            g.DrawLine(New Pen(Color.Black, 3.0!), point, point2)
                        ElseIf period.Length < Controller.Phases(period.Phase).Minimum Then
                            If ShowBelowMinimumHighlight Then
                                g.DrawLine(New Pen(AppState.TitleTextColor.GetColor, 4.0!), point, point2)
                            Else
                                g.DrawLine(New Pen(AppState.LabelTextColor.GetColor, 5.0!), point, point2)
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Stage pass. Wrapped stages have two pieces, and each piece is filled, labelled and
        ' outlined on its own.
        For Each pick In Regions
            If Not TypeOf pick._objectRef Is GuiResultantStage OrElse pick._region.IsEmpty(g) Then Continue For
            Dim stage As GuiResultantStage = CType(pick._objectRef, GuiResultantStage)
            Dim stageBrush As Brush
            Dim startColor As Color
            Dim endColor As Color
            ' Base stages get a translucent gradient or a solid blend of the same two colours;
            ' other stages get a 50% hatch.
            If stage.IsBaseStage Then
                startColor = BaseStageColor
                endColor = Color.FromArgb(36, 255, 255, 255)
                If UseSolidBaseFill Then
                    stageBrush = New SolidBrush(Color.FromArgb(50, App.FileLoading.ColorPalette.BlendColors(startColor, endColor, 0.5)))
                Else
                    stageBrush = New LinearGradientBrush(Rectangle.Truncate(pick._region.GetBounds(g)), startColor, endColor, LinearGradientMode.Horizontal)
                End If
            Else
                startColor = Color.FromArgb(0, 50, 50, 50)
                endColor = Color.FromArgb(255, 255, 255, 255)
                stageBrush = New HatchBrush(HatchStyle.Percent50, endColor, startColor)
            End If

            g.FillRegion(stageBrush, pick._region)
            Dim stageRect As Rectangle = Rectangle.Truncate(pick._region.GetBounds(g))
            Dim isStartPiece As Boolean = False
            ' isStartPiece is true only for the piece whose left edge is the stage's real start. The
            ' continuation of a wrapped stage at the left edge fails this test, so the start time
            ' is labelled once.
            If Math.Abs(GetCycleTimeAtX(stageRect.X) Mod Controller.Cycletime - stage.StartTime) < 0.5R Then isStartPiece = True
            Dim isEndPiece As Boolean = False
            ' isEndPiece marks the piece that holds the stage's real end. The end label and the
            ' banned-change marker are drawn only on that piece.
            If Math.Abs(GetCycleTimeAtX(stageRect.X + stageRect.Width) Mod Controller.Cycletime - stage.EndTime) < 0.5R Then isEndPiece = True
            ' Moves the stage ID 3 px in from the top-left corner of the piece.
            stageRect.Offset(3, 3)
            Dim libraryStageID As String = stage.LibraryStageID
            g.DrawString(libraryStageID, stageLabelFont, Brushes.Black, stageRect, New StringFormat(StringFormatFlags.NoClip))
            If ShowStageIndex Then
                Dim indexRect As Rectangle = New Rectangle(stageRect.Location, stageRect.Size)
                ' The index is placed after the ID, allowing about 10 px per character of the ID.
                indexRect.Offset(3 + 10 * libraryStageID.Length, 0)
                g.DrawString("(" & stage.Index.ToString() & ")", font, Brushes.Black, indexRect, New StringFormat(StringFormatFlags.NoClip))
                stageRect.Offset(-3, -3)
            End If

            ' Timing labels sit just above the stage; start and end labels go only on the pieces
            ' that hold the real start and end.
            If _showTimingLabels Then
                Dim startLabel As String = stage.StartTime.ToString()
                Dim endLabel As String = stage.EndTime.ToString()
                Dim lengthLabel As String = String.Format("({0})", stage.Length.ToString())
                Dim sizeF As SizeF = g.MeasureString(startLabel, timingLabelFont, stageRect.Location, sF)
                Dim lengthLabelSize As SizeF = g.MeasureString(lengthLabel, timingLabelFont, stageRect.Location, sF)
                Dim endLabelSize As SizeF = g.MeasureString(endLabel, timingLabelFont, stageRect.Location, sF)
                Dim labelY As Integer = CInt(stageRect.Y - 3 - lengthLabelSize.Height / 2.0F)
                If isStartPiece Then App.FileLoading.ColorPalette.DrawLabel(g, startLabel, timingLabelFont, fillBrush, stageRect.X, stageRect.X, labelY)
                If isEndPiece Then App.FileLoading.ColorPalette.DrawLabel(g, endLabel, timingLabelFont, fillBrush, stageRect.X + stageRect.Width, stageRect.X + stageRect.Width, labelY)
                ' The length label is tried only when the piece is wider than half the length
                ' label plus half the end label plus 5 px.
                If stageRect.Width - (lengthLabelSize.Width / 2.0F + endLabelSize.Width / 2.0F + 5.0F) > 0 Then
                    Dim pieceStart As Double = GetCycleTimeAtX(stageRect.X)
                    Dim pieceEnd As Double = GetCycleTimeAtX(stageRect.X + stageRect.Width)
                    ' A piece that reaches the right edge reads back as time 0 there, so its end
                    ' is lifted by one cycle. Example, 60 s cycle: piece 50..0 becomes 50..60.
                    If pieceEnd < pieceStart Then pieceEnd += Controller.Cycletime
                    Dim stageStart As Double = stage.StartTime
                    Dim stageEnd As Double = stage.EndTime
                    If stageEnd < stageStart Then stageEnd += Controller.Cycletime

                    ' midFraction is where the stage midpoint falls within this piece, as a fraction from
                    ' 0 to 1. Example: stage 50→10 in a 60 s cycle has midpoint 0. On the piece
                    ' 50..60 the fraction is -5, so nothing is drawn. On the piece 0..10 it is 0,
                    ' so the label goes at its left edge. This keeps the length label to one
                    ' piece.
                    Dim midFraction As Double = ((stageStart + (stageEnd - stageStart) / 2.0R) Mod Controller.Cycletime - pieceStart) / (pieceEnd - pieceStart)
                    If midFraction >= 0 And midFraction < 1 Then App.FileLoading.ColorPalette.DrawLabel(g, lengthLabel, timingLabelFont, fillBrush, CInt(Math.Round(stageRect.X + stageRect.Width * midFraction)), CInt(Math.Round(stageRect.X + stageRect.Width * midFraction)), labelY)
                End If
            End If

            ' Outline of this piece, drawn after the fill and the labels.
            g.DrawRectangle(New Pen(Color.Black, 1.0!), Rectangle.Truncate(pick._region.GetBounds(g)))
            ' When the change from this stage to the next is banned, a red line is drawn on the
            ' right edge of the end piece and the message is rotated 90 degrees to run along it,
            ' centred on its midpoint. ResetTransform then puts g back to the identity transform.
            If Controller.BannedStageChanges(stage.LibraryStage)(stage.FindNextStage(Controller.ResultantStages).LibraryStage) AndAlso isEndPiece Then
                Dim rightEdgeX As Single = pick._region.GetBounds(g).Right
                Dim midY As Single = pick._region.GetBounds(g).Top + pick._region.GetBounds(g).Height / 2.0F
                g.DrawLine(New Pen(Color.Red, 2.0!), pick._region.GetBounds(g).Right, pick._region.GetBounds(g).Top, pick._region.GetBounds(g).Right, pick._region.GetBounds(g).Top + pick._region.GetBounds(g).Height)
                g.TranslateTransform(rightEdgeX, midY)
                g.RotateTransform(90.0F)
                g.TranslateTransform(-g.MeasureString(String.Format(Translator.Translate("Banned Stage Change {0} -> {1}"), stage.LibraryStageID, stage.FindNextStage(Controller.ResultantStages).LibraryStageID), stageLabelFont).Width / 2.0F, -g.MeasureString("Banned", stageLabelFont).Height)
                g.DrawString(String.Format(Translator.Translate("Banned Stage Change {0} -> {1}"), stage.LibraryStageID, stage.FindNextStage(Controller.ResultantStages).LibraryStageID), stageLabelFont, Brushes.Red, 0.0F, 0.0F)
                g.ResetTransform()
            End If

            ' A stage whose library stage is not in the file is covered with a translucent white
            ' panel and a red message, worded differently for dummy and non-dummy stages.
            If Not stage.LibraryStageExistsInFile Then
                If stage.LibraryStage.Dummy Then
                    Dim messageFont As Font = New Font("Arial", 12.0!, FontStyle.Bold)
                    Dim stringFormat As StringFormat = New StringFormat()
                    stringFormat.Alignment = StringAlignment.Center
                    stringFormat.LineAlignment = StringAlignment.Center
                    stringFormat.FormatFlags = StringFormatFlags.NoClip
                    Dim panelRect As Rectangle = Rectangle.Truncate(pick._region.GetBounds(g))
                    Dim solidBrush As SolidBrush = New SolidBrush(Color.FromArgb(200, 255, 255, 255))
                    g.FillRectangle(solidBrush, panelRect)
                    g.DrawString(String.Format(Translator.Translate("Missing Library Stage{0}{0}Please remove this Library Stage from the sequence or create the Library Stage"), vbCrLf), messageFont, Brushes.Red, panelRect, stringFormat)
                    solidBrush.Dispose()
                    messageFont.Dispose()
                Else
                    Dim messageFont As Font = New Font("Arial", 12.0!, FontStyle.Bold)
                    Dim messageFormat As StringFormat = New StringFormat()
                    messageFormat.Alignment = StringAlignment.Center
                    messageFormat.LineAlignment = StringAlignment.Center
                    messageFormat.FormatFlags = StringFormatFlags.NoClip
                    Dim panelRect As Rectangle = Rectangle.Truncate(pick._region.GetBounds(g))
                    Dim panelBrush As SolidBrush = New SolidBrush(Color.FromArgb(200, 255, 255, 255))
                    g.FillRectangle(panelBrush, panelRect)
                    g.DrawString(String.Format(Translator.Translate("New Library Stage{0}{0}auto-generated."), vbCrLf), messageFont, Brushes.Red, panelRect, messageFormat)
                    panelBrush.Dispose()
                    messageFont.Dispose()
                End If
            End If
        Next

        ' Blackout regions, tagged with GreenPeriodTag, are filled with a brush made from
        ' GreenPeriodColor.
        For Each pick In Regions
            If TypeOf pick._objectRef Is GreenPeriodTag Then g.FillRegion(blackoutBrush, pick._region)
        Next

        ' Amber gradients run from the top to the bottom of each region; any amber kind other than
        ' the two known ones throws.
        For Each pick In Regions
            If TypeOf pick._objectRef Is AmberPeriodTag Then
                Dim bounds2 As RectangleF = pick._region.GetBounds(g)
                Dim amberBrush As LinearGradientBrush = Nothing
                Select Case CType(pick._objectRef, AmberPeriodTag).StartEndAmberType
                    Case AmberType.StartAmber
                        amberBrush = New LinearGradientBrush(New Point(0, CInt(Math.Round(bounds2.Top))), New Point(0, CInt(Math.Round(bounds2.Bottom))), AmberStartColor, AmberEndColor)
                    Case AmberType.EndAmber
                        amberBrush = New LinearGradientBrush(New Point(0, CInt(Math.Round(bounds2.Top))), New Point(0, CInt(Math.Round(bounds2.Bottom))), AmberStartColor, AmberStartColor)
                    Case Else
                        Throw New NotImplementedException("Unknown Amber Type")
                End Select

                g.FillRegion(amberBrush, pick._region)
            End If
        Next

        ' Losing delays are filled in translucent grey, with their length centred on the region.
        Dim losingDelayBrush As SolidBrush = New SolidBrush(Color.FromArgb(150, 100, 100, 100))
        For Each pick In Regions
            If Not TypeOf pick._objectRef Is LosingDelay Then Continue For
            g.FillRegion(losingDelayBrush, pick._region)
            If _showTimingLabels Then
                Dim bounds2 As RectangleF = pick._region.GetBounds(g)
                Dim centreX As Single = bounds2.Left + bounds2.Width / 2.0F
                Dim midY As Single = pick._region.GetBounds(g).Top + pick._region.GetBounds(g).Height / 2.0F
                g.TranslateTransform(centreX, midY)
                Dim lengthLabel As String = String.Format("{0}", CType(pick._objectRef, LosingDelay).Length)
                g.TranslateTransform(-g.MeasureString(lengthLabel, delayLabelFont).Width / 2.0F, -g.MeasureString(lengthLabel, delayLabelFont).Height / 2.0F)
                g.DrawString(lengthLabel, delayLabelFont, Brushes.Black, 0.0F, 0.0F)
                g.ResetTransform()
            End If
        Next

        losingDelayBrush.Dispose()
        ' Gaining delays are drawn as a dashed line at mid-height of their 10-px region. The label
        ' is shifted up by its full height so that it sits above the line, and it shows "?" if the
        ' delay type is neither Relative nor Absolute.
        Dim pen As Pen = New Pen(Color.DarkGreen, 2.0!)
        For Each pick In Regions
            If Not TypeOf pick._objectRef Is GainingDelay Then Continue For
            Dim bounds2 As RectangleF = pick._region.GetBounds(g)
            pen.DashStyle = DashStyle.Dash
            Dim lineY As Integer = CInt(Math.Round(bounds2.Y + bounds2.Height / 2.0F))
            g.DrawLine(pen, bounds2.X, CSng(lineY), bounds2.Right, CSng(lineY))
            If _showTimingLabels Then
                Dim centreX As Single = bounds2.Left + bounds2.Width / 2.0F
                Dim midY As Single = pick._region.GetBounds(g).Top + pick._region.GetBounds(g).Height / 2.0F
                g.TranslateTransform(centreX, midY)
                Dim lengthLabel As String = "?"
                Select Case Controller.GainingDelayType
                    Case Flag.Relative
                        lengthLabel = String.Format("{0}", CType(pick._objectRef, GainingDelay).LengthRelative)
                    Case Flag.Absolute
                        lengthLabel = String.Format("{0}", CType(pick._objectRef, GainingDelay).LengthAbsolute)
                End Select

                g.TranslateTransform(-g.MeasureString(lengthLabel, delayLabelFont).Width / 2.0F, -g.MeasureString(lengthLabel, delayLabelFont).Height)
                g.DrawString(lengthLabel, delayLabelFont, Brushes.Black, 0.0F, 0.0F)
                g.ResetTransform()
            End If
        Next

        pen.Dispose()
        ' Hatches the full height between each stage's end and the next stage's start; contiguous
        ' stages are skipped, and a gap across the cycle end yields two regions.
        If ShowGapHatch Then
            Dim gapHatchBrush As Brush = New HatchBrush(HatchStyle.LightUpwardDiagonal, Color.Black, Color.Transparent)
            For Each resultantStage In Controller.ResultantStages
                Dim nextStage As GuiResultantStage = resultantStage.FindNextStage(Controller.ResultantStages)
                If resultantStage.EndTime = nextStage.StartTime Then Continue For
                For Each region In GetTimeRegions(resultantStage.EndTime, nextStage.StartTime, Bounds.Top, Bounds.Bottom)
                    g.FillRegion(gapHatchBrush, region)
                Next
            Next

            gapHatchBrush.Dispose()
        End If

        If ShowGapLabels Then
            For Each resultantStage In Controller.ResultantStages
                Dim nextStage As GuiResultantStage = resultantStage.FindNextStage(Controller.ResultantStages)
                If resultantStage.EndTime = nextStage.StartTime Then Continue For
                ' Only gaps longer than 1 s that do not wrap get a label. It is centred 5 px right
                ' of the gap's middle, in a 30 × 20 box made by inflating a zero-size rectangle by
                ' 15 and 10.
                If nextStage.StartTime - resultantStage.EndTime > 1 AndAlso GetXForCycleTime(resultantStage.EndTime) < GetXForCycleTime(nextStage.StartTime) Then
                    Dim gapCentreX As Single = CSng((GetXForCycleTime(resultantStage.EndTime) + GetXForCycleTime(nextStage.StartTime)) / 2.0R)
                    Dim labelY As Single = 32.0F
                    Dim rectF As RectangleF = New RectangleF(gapCentreX + 5.0F, labelY, 0.0F, 0.0F)
                    rectF = RectangleF.Inflate(rectF, 15.0F, 10.0F)
                    g.DrawString("(" & CStr(nextStage.StartTime - resultantStage.EndTime) & ")", timingLabelFont, Brushes.Black, rectF)
                End If
            Next
        End If

        ' Hatches each stage from its start for StageMinimum seconds across the full height.
        If ShowMinimumHatch Then
            Dim minimumHatchBrush As Brush = New HatchBrush(HatchStyle.LightDownwardDiagonal, Color.Black, Color.Transparent)
            For Each resultantStage In Controller.ResultantStages
                Dim intermediateGuiResultantStage As GuiResultantStage = resultantStage

                For Each region In GetTimeRegions(intermediateGuiResultantStage.StartTime, intermediateGuiResultantStage.StartTime + intermediateGuiResultantStage.StageMinimum, Bounds.Top, Bounds.Bottom)
                    g.FillRegion(minimumHatchBrush, region)
                Next
            Next

            minimumHatchBrush.Dispose()
        End If

        ' fillBrush is the shared Brushes.Black and is not disposed; only the fonts and brushes
        ' created here are.
        font.Dispose()
        font2.Dispose()
        stageLabelFont.Dispose()
        delayLabelFont.Dispose()
        timingLabelFont.Dispose()
        blackoutBrush.Dispose()
        brush.Dispose()
        effectiveGreenBrush.Dispose()
        dummyBrush.Dispose()
        hatchBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Paints losing and gaining delays directly rather than through Regions. It covers each
    ''' stage-to-next-stage transition that matches a delay's from and to stages.
    ''' </summary>
    Private Sub DrawDelays(ByVal g As Graphics)
        Dim solidBrush As SolidBrush = New SolidBrush(Color.FromArgb(150, 100, 100, 100))
        For Each resultantStage In Controller.ResultantStages
            Dim nextStage As GuiResultantStage = resultantStage.FindNextStage(Controller.ResultantStages)
            For Each delay In Controller.Delays
                ' Phases without rows are skipped, because GetPhaseOffsets indexes Columns and
                ' would throw for a missing ID.
                If Not Columns.ContainsKey(delay.Phase) Then Continue For
                If TypeOf delay Is LosingDelay Then
                    Dim losing As LosingDelay = CType(delay, LosingDelay)
                    If delay.FromStage = resultantStage.LibraryStageID And delay.ToStage = nextStage.LibraryStageID Then
                        For Each item In GetPhaseOffsets(delay.Phase)
                            Dim delayStart As Integer = resultantStage.EndTime
                            Dim delayEnd As Integer = delayStart + losing.Length
                            For Each region In GetTimeRegions(delayStart, delayEnd, GetRowTop(item), GetRowBottom(item))
                                g.FillRegion(solidBrush, region)
                            Next
                        Next
                    End If
                End If

                If Not TypeOf delay Is GainingDelay Then Continue For
                Dim gaining As GainingDelay = CType(delay, GainingDelay)
                If delay.FromStage = resultantStage.LibraryStageID And delay.ToStage = nextStage.LibraryStageID Then
                    For Each item In GetPhaseOffsets(delay.Phase)
                        Dim delayStart As Integer = 0
                        Dim delayEnd As Integer = 0
                        If Controller.GainingDelayType = Flag.Absolute Then
                            delayStart = resultantStage.EndTime
                            delayEnd = delayStart + gaining.LengthAbsolute
                        End If

                        ' A relative gaining delay starts after the phase's transition time, as
                        ' worked out by DelayCalculator; an absolute one starts at the stage end.
                        If Controller.GainingDelayType = Flag.Relative Then
                            delayStart = resultantStage.EndTime + DelayCalculator.CalculatePhaseTransitionTime(Controller, resultantStage.LibraryStage, nextStage.LibraryStage, Controller.Phases(delay.Phase), False)
                            delayEnd = delayStart + gaining.LengthRelative
                        End If

                        ' Top and bottom are both the row's y, so each region has zero height and
                        ' the dashed line runs flat along the row.
                        For Each region In GetTimeRegions(delayStart, delayEnd, CInt(Math.Round(item)), CInt(Math.Round(item)))
                            Dim regionBounds As RectangleF = region.GetBounds(g)
                            Dim pen As Pen = New Pen(Color.DarkGreen, 2.0!)
                            pen.DashStyle = DashStyle.Dash
                            g.DrawLine(pen, regionBounds.X, regionBounds.Y, regionBounds.Right, regionBounds.Bottom)
                        Next
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' For each ordered pair of phases with an intergreen entry of zero or more, and for each green
    ''' of the from-phase, it may draw a line from the from-row at the green's end to the to-row at
    ''' end plus intergreen, with a dot at that target. Example: green ends at 20, intergreen 5, so
    ''' the dot is at time 25.
    ''' </summary>
    Private Sub DrawIntergreens(ByVal g As Graphics)
        Dim pen As Pen = New Pen(Color.Green, 1.0!)
        Dim issuePen As Pen = New Pen(Color.Red, 1.0!)
        Dim fillBrush As Brush = Brushes.Green
        Dim fillBrush2 As Brush = Brushes.Red
        Dim font As Font = New Font("Arial", 8.0!)
        For Each phaseFrom In Controller.Phases.Values
            For Each phaseTo In Controller.Phases.Values
                If Not Controller.Intergreens.ContainsKey(phaseFrom) OrElse Not Controller.Intergreens(phaseFrom).ContainsKey(phaseTo) Then Continue For
                Dim intergreenTime As Integer = Controller.Intergreens(phaseFrom)(phaseTo)
                If intergreenTime < 0 Then Continue For
                For Each period In phaseFrom.GreenPeriods
                    period.EndStage.FindPreviousStage(Controller.ResultantStages)
                    Dim toPhaseInEndStage As Boolean = period.EndStage.LibraryStage.PhaseIds.Contains(phaseTo.Id)
                    Dim hasIssue As Boolean = SignalsValidation.CheckIntergreen(Controller, phaseFrom, phaseTo, period) <> SignalsValidation.IntergreenCheckResult.None
                    ' A link is shown when the to-phase runs in the stage where this green ends,
                    ' when validation reports an issue, or when ShowAllIntergreens is set. Zero
                    ' intergreens are hidden unless there is an issue or ShowZeroIntergreens is
                    ' set.
                    If toPhaseInEndStage Or hasIssue Or ShowAllIntergreens Then
                        If intergreenTime = 0 And Not hasIssue And Not ShowZeroIntergreens Then Continue For
                        For Each fromRowY In GetPhaseOffsets(phaseFrom.Id)
                            Dim fromTime As Integer = period.EndTime
                            Dim toTime As Integer = fromTime + intergreenTime
                            For Each toRowY In GetPhaseOffsets(phaseTo.Id)
                                Dim rectF As RectangleF = New RectangleF(GetXForCycleTime(toTime), CInt(Math.Round(toRowY)), 0.0F, 0.0F)
                                rectF = RectangleF.Inflate(rectF, 3.0F, 3.0F)
                                ' Issues use red for the dot and the line and add a "from-to"
                                ' phase ID label next to the dot.
                                If Not hasIssue Then
                                    g.FillEllipse(fillBrush, rectF)
                                Else
                                    g.FillEllipse(fillBrush2, rectF)
                                End If

                                If hasIssue Then
                                    Dim id = phaseFrom.Id
                                    Dim id2 = phaseTo.Id
                                    g.DrawString(String.Concat(id, "-", id2), font, Brushes.Black, rectF.Left + 5.0F, rectF.Top + 5.0F)
                                End If

                                ' splitHeight divides a line that wraps past the cycle end into
                                ' two segments whose heights match each piece's share of the
                                ' width; allowZeroWidth keeps a zero intergreen as a vertical
                                ' line.
                                For Each region In GetTimeRegions(fromTime, toTime, CInt(Math.Round(fromRowY)), CInt(Math.Round(toRowY)), True, True)
                                    Dim regionBounds As RectangleF = region.GetBounds(g)
                                    ' Each segment runs from the region's top-left to its
                                    ' bottom-right corner, so the two pieces of a wrapped link
                                    ' join into one slanted line.
                                    Dim point As PointF = PointF.Add(regionBounds.Location, regionBounds.Size)
                                    If Not hasIssue Then
                                        g.DrawLine(pen, regionBounds.Location, point)
                                    Else
                                        g.DrawLine(issuePen, regionBounds.Location, point)
                                    End If
                                Next
                            Next
                        Next
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' After this call Bounds holds the inner plot rectangle, because Render shrinks it.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal area As Rectangle)
        Bounds = area
        Render(g)
    End Sub

    ''' <summary>
    ''' Renders the diagram at the given pixel size and saves it to a file. For EMF the bitmap only
    ''' provides a reference device context for a metafile written straight to fileName; for other
    ''' formats Render paints the bitmap, which is then saved. The HDC is released before the
    ''' bitmap's Graphics is disposed and replaced.
    ''' </summary>
    Public Sub SaveImage(ByVal format As ImageFormat, ByVal fileName As String, ByVal size As Size)
        Dim image As Bitmap = New Bitmap(size.Width, size.Height)
        Dim gr As Graphics = Graphics.FromImage(image)
        gr.SmoothingMode = SmoothingMode.AntiAlias
        Bounds = Rectangle.Round(image.GetBounds(GraphicsUnit.Pixel))
        If format Is ImageFormat.Emf Then
            Dim hdc As IntPtr = gr.GetHdc()
            Dim metafile As Metafile = New Metafile(fileName, hdc, Bounds, MetafileFrameUnit.Pixel)
            gr.ReleaseHdc(hdc)
            gr.Dispose()
            gr = Graphics.FromImage(metafile)
            Render(gr)
            gr.Dispose()
            metafile.Dispose()
        Else
            Render(gr)
            image.Save(fileName, format)
            gr.Dispose()
        End If
        image.Dispose()
    End Sub

    ''' <summary>
    ''' Clears the surface and Regions, then, if a controller is set, shrinks Bounds in steps.
    ''' Example: area 800 × 600, labels 60 and 80, margin 20, legend 30 gives a plot 660 wide and
    ''' 530 high at x + 60, y + 20. The content is drawn in a fixed order, and a final region for
    ''' the whole plot that refers to the controller is added last.
    ''' </summary>
    Private Sub Render(ByVal g As Graphics)
        g.SmoothingMode = SmoothingMode.HighQuality
        g.Clear(Color.White)
        Regions.Clear()
        If Controller Is Nothing Then
            DrawTitleMessage(g)
            Return
        End If

        ' Label widths are measured before Bounds is narrowed, because the narrowing uses them.
        MeasureLabelWidths(g)
        Bounds.Width -= LabelWidth + RightLabelWidth
        Bounds.Height -= Margin * 2
        If ShowLegend And ShowPhaseTypes Then
            LegendHeight = DrawLegend(g, True)
            Bounds.Height -= LegendHeight
        End If

        Bounds.X += LabelWidth
        Bounds.Y += Margin
        ' If the labels, margins or legend leave no room, only the white clear remains and Regions
        ' stays empty.
        If Bounds.Height <= 0 Or Bounds.Width <= 0 Then Return
        g.FillRectangle(New SolidBrush(Color.FromArgb(240, 240, 240)), Bounds)
        DrawPeriods(g)
        DrawIntergreens(g)
        DrawTimeAxis(g)
        DrawPhaseLabels(g)
        If ShowLegend And ShowPhaseTypes Then DrawLegend(g, False)
        ' The application's Demo and Student flags tile translucent text over the plot.
        If AppHost.ElvitroApplication.Demo Then DrawWatermark(g, Translator.Translate("DEMO"), Color.FromArgb(100, 255, 255, 255))
        If AppHost.ElvitroApplication.Student Then DrawWatermark(g, Translator.Translate("STUDENT"), Color.FromArgb(15, 255, 255, 255))
        Dim region As Region = New Region(Bounds)
        Regions.Add(New PickRegion(region, Controller, ""))
    End Sub

    ''' <summary>
    ''' Counts rows from a fresh BuildColumns, which calls LabelProvider again, and sizes a bold
    ''' font to the row pitch minus 3, limited to 1..12. Example: height 300 with 40 rows gives
    ''' CInt(7.5) = 8, minus 3, so 5 pt. The caller disposes the font.
    ''' </summary>
    Private Function GetLabelFont() As Font
        Dim rowCount As Integer = 0
        For Each record In BuildColumns().Values
            Dim recordRows As Integer = Math.Max(1, record._names.Count)
            rowCount += recordRows
        Next

        Dim fontSize As Integer = Math.Max(1, Math.Min(12, CInt(Bounds.Height / CDbl(Math.Max(rowCount, 1))) - 3))
        Dim font As Font = New Font("Arial", fontSize, FontStyle.Bold)
        Return font
    End Function

    ''' <summary>
    ''' Each label width is the widest phase ID (left) or row name (right) plus 10 px padding, with
    ''' a floor of 20 px.
    ''' </summary>
    Private Sub MeasureLabelWidths(ByVal g As Graphics)
        Dim font As Font = GetLabelFont()
        LabelWidth = 20
        RightLabelWidth = 20
        For Each record In BuildColumns().Values
            LabelWidth = Math.Max(LabelWidth, CInt(App.FileLoading.ColorPalette.MeasureText(record._phaseId, font, g).Width + 10.0!))
            For Each text As String In record._names.Values
                RightLabelWidth = Math.Max(RightLabelWidth, CInt(App.FileLoading.ColorPalette.MeasureText(text, font, g).Width + 10.0!))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Tiles the text every 150 px across and 50 px down, shifting every other row 50 px to stagger
    ''' it.
    ''' </summary>
    Private Sub DrawWatermark(ByVal g As Graphics, ByVal text As String, ByVal textColor As Color)
        Dim flag As Boolean
        For y As Integer = Bounds.Top To Bounds.Bottom Step 50
            flag = Not flag
            For x As Integer = Bounds.Left To Bounds.Right Step 150
                g.DrawString(text, New Font("Arial", 26.0!, FontStyle.Bold, GraphicsUnit.Pixel), New SolidBrush(textColor), CSng(x + CInt(IIf(flag, 0, 50))), CSng(y))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Records the diagram into an enhanced metafile sized like Bitmap and hands it to
    ''' ClipboardHelper; Bitmap has to be set, because only its size is used.
    ''' </summary>
    Public Sub CopyMetafileToClipboard()
        Dim bitmapWidth As Integer = Bitmap.Width
        Dim bitmapHeight As Integer = Bitmap.Height
        Dim refImage As Bitmap = New Bitmap(bitmapWidth, bitmapHeight)
        Dim gr As Graphics = Graphics.FromImage(refImage)
        Dim hdc As IntPtr = gr.GetHdc()
        Dim rectangleF As RectangleF = New RectangleF(0.0F, 0.0F, bitmapWidth, bitmapHeight)
        Dim metafile As Metafile = New Metafile(hdc, rectangleF, MetafileFrameUnit.Pixel)
        gr.ReleaseHdc(hdc)
        gr.Dispose()
        gr = Graphics.FromImage(metafile)
        Draw(gr, Rectangle.Round(rectangleF))
        gr.Dispose()
        ClipboardHelper.PutEnhMetafileOnClipboard(IntPtr.Zero, metafile)
        metafile.Dispose()
        refImage.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the diagram over a copy of Bitmap, sized to that copy, and puts the result on the
    ''' clipboard as an image.
    ''' </summary>
    Public Sub CopyImageToClipboard()
        Dim image As Bitmap = New Bitmap(Bitmap)
        Dim gr As Graphics = Graphics.FromImage(image)
        Draw(gr, Rectangle.Round(image.GetBounds(GraphicsUnit.Display)))
        Clipboard.Clear()
        Clipboard.SetImage(image)
        gr.Dispose()
    End Sub

#Region "Fields"

    ''' <summary>
    ''' Alpha 90 keeps base stages translucent over the phase greens painted before them.
    ''' </summary>
    Public BaseStageColor As Color = Color.FromArgb(90, 0, 50, 255)
    ''' <summary>
    ''' When Nothing, Render shows only the title message and GetXForCycleTime and GetCycleTimeAtX
    ''' return 0.
    ''' </summary>
    Public Controller As SignalControllerModel
    Public Bitmap As Bitmap
    ''' <summary>
    ''' Set to the whole target area by Draw or SaveImage, then reduced by Render to the plot area.
    ''' All coordinate helpers read it.
    ''' </summary>
    Public Bounds As Rectangle
    Public LabelWidth As Integer
    Public RightLabelWidth As Integer
    Public Margin As Integer
    ''' <summary>
    ''' Seconds added to every time before wrapping by the cycle time, which shifts the whole
    ''' diagram to the right.
    ''' </summary>
    Public CycleOffset As Integer
    Public UseSolidBaseFill As Boolean
    Public ShowAllIntergreens As Boolean
    Public ShowZeroIntergreens As Boolean
    Public ShowEffectiveGreen As Boolean
    Public ListDelayItems As Boolean
    Public ShowDelays As Boolean
    Public ShowTimeAxis As Boolean = True
    Public ShowGapLabels As Boolean = True
    Public ShowGapHatch As Boolean
    Public ShowMinimumHatch As Boolean
    Public DefaultBrushColor As Color
    Public GreenPeriodColor As Color
    Public EffectiveGreenColor As Color
    Public AmberStartColor As Color
    Public AmberEndColor As Color
    ''' <summary>
    ''' Cleared at the start of each render and refilled by DrawPeriods and Render; each entry pairs
    ''' a region with the object it shows and an optional tag.
    ''' </summary>
    Public Regions As List(Of PickRegion)
    ''' <summary>
    ''' Phase ID to row record, rebuilt by DrawPeriods and read by the row-position helpers and
    ''' DrawPhaseLabels.
    ''' </summary>
    Public Columns As Dictionary(Of String, PickPhaseRecord)
    Public ShowStartAmbers As Boolean = False
    Public ShowEndAmbers As Boolean = False
    Public ShowPhaseTypes As Boolean = False
    Public ShowStageIndex As Boolean = True
    Public ShowLegend As Boolean = False
    Public LegendHeight As Integer = 0
    ''' <summary>
    ''' Total number of rows across all phases; Columns must already be built by DrawPeriods.
    ''' </summary>
    Public ReadOnly Property VisiblePhaseCount As Integer
        Get
            Dim num As Integer = 0
            For Each record In Columns.Values
                For Each hit In record._hits
                    num += 1
                Next
            Next

            Return num
        End Get
    End Property

    Public ShowMinimumMarkers As Boolean
    Public ShowBelowMinimumHighlight As Boolean = False
    Public LabelProvider As PhaseLabelProvider = Nothing
    Public Title As String = String.Empty

    ''' <summary>
    ''' Phase types found by the last DrawLegend call.
    ''' </summary>
    Private _phaseTypes As HashSet(Of MetaEnumerationPhaseTypes.MetaEnumPhaseTypes) = New HashSet(Of MetaEnumerationPhaseTypes.MetaEnumPhaseTypes)()
    Private _showTimingLabels As Boolean = True

#End Region

#Region "Mathmatics"

    ''' <summary>
    ''' Returns the y of each row that belongs to the phase, in row order; throws if the phase has
    ''' no entry in Columns.
    ''' </summary>
    Public Function GetPhaseOffsets(ByVal phaseId As String) As List(Of Double)
        Dim list As List(Of Double) = New List(Of Double)()
        For Each item In Columns(phaseId)._hits
            list.Add(CDbl(GetPhaseY(item)))
        Next

        Return list
    End Function

    ''' <summary>
    ''' Index 0 is the baseline at the bottom. Row n sits at n × height/(rows + 1) below the top, so
    ''' rows stay off both edges. Example: top 20, height 400, 3 rows gives 120, 220 and 320.
    ''' </summary>
    Public Function GetPhaseY(ByVal index As Integer, Optional ByVal ignoreOffset As Boolean = False, Optional ByVal ignoreWrap As Boolean = False) As Integer
        If index = 0 Then
            Return Bounds.Bottom
        Else
            Return CInt(Bounds.Top + Bounds.Height / (VisiblePhaseCount + 1) * index)
        End If
    End Function

    ''' <summary>
    ''' Maps seconds to x after adding CycleOffset and wrapping by the cycle time. Example: left 40,
    ''' width 600, cycle 60, offset 10, time 55: 65 mod 60 = 5, so x = 40 + 10 × 5 = 90. A time
    ''' equal to the cycle therefore wraps to the left edge, and a zero cycle returns 0.
    ''' </summary>
    Public Function GetXForCycleTime(ByVal time As Double, Optional ByVal ignoreOffset As Boolean = False, Optional ByVal ignoreWrap As Boolean = False) As Integer
        If Controller Is Nothing Then
            Return 0
        ElseIf Controller.Cycletime = 0 Then
            Return 0
        Else
            Dim num As Double = time
            If Not ignoreOffset Then num += CycleOffset
            If Not ignoreWrap Then
                num = num Mod Controller.Cycletime
            End If

            Return CInt(Bounds.Left + Bounds.Width / CDbl(Controller.Cycletime) * num)
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetXForCycleTime, rounded to 0.1 s. Example with the same setup: x 90 gives
    ''' 50/600 × 60 − 10 = −5, lifted to 55.
    ''' </summary>
    Public Function GetCycleTimeAtX(ByVal x As Double) As Double
        If Controller Is Nothing Then
            Return 0.0R
        Else
            Dim num As Double = (x - Bounds.Left) / Bounds.Width * Controller.Cycletime - CycleOffset
            If num < 0 Then num += Controller.Cycletime
            num = num Mod Controller.Cycletime
            num = Math.Round(num, 1)
            Return num
        End If
    End Function

#End Region

#Region "GreenPeriod Regions"

    ''' <summary>
    ''' One full-height region per stage, or two when the stage crosses the cycle end.
    ''' </summary>
    Private Function GetStageRegions(ByVal stage As GuiResultantStage) As List(Of PickRegion)
        Dim list As List(Of PickRegion) = New List(Of PickRegion)()
        Dim enumerable As IEnumerable(Of Region) = GetTimeRegions(stage.StartTime, stage.EndTime, Bounds.Top, Bounds.Bottom)
        For Each region In enumerable
            list.Add(New PickRegion(region, stage, ""))
        Next

        Return list
    End Function

    ''' <summary>
    ''' For each row of the phase, adds the green band between GetRowTop and GetRowBottom. With
    ''' ShowEffectiveGreen it also adds an "Eff" strip just above, for the effective interval or the
    ''' whole cycle. Example: height 400 with 4 rows gives halfRow 50, so the strip runs from y − 25
    ''' to y − 8, and GetRowTop then starts the green at y − 8.
    ''' </summary>
    Private Function GetGreenPeriodRegions(ByVal period As PhaseGreenPeriod) As List(Of PickRegion)
        Dim list As List(Of PickRegion) = New List(Of PickRegion)()
        Dim enumerable As IEnumerable(Of Double) = GetPhaseOffsets(period.Phase)
        For Each item In enumerable
            Dim greenRegions As IEnumerable(Of Region) = GetTimeRegions(period.StartTime, period.EndTime, GetRowTop(item), GetRowBottom(item))
            For Each region In greenRegions
                list.Add(New PickRegion(region, period, ""))
            Next

            If Not ShowEffectiveGreen Then Continue For
            Dim effectiveState As EffectiveGreenState = period.GetEffectiveGreenState
            Dim effectiveStart As Integer = period.StartTimeEffective
            Dim effectiveEnd As Integer = period.EndTimeEffective
            Select Case effectiveState
                Case EffectiveGreenState.Exists
                    Dim halfRow As Double = Bounds.Height / CDbl(VisiblePhaseCount) / 2.0R
                    Dim effectiveRegions As IEnumerable(Of Region) = GetTimeRegions(effectiveStart, effectiveEnd, CInt(Math.Round(item - halfRow / 2.0R)), CInt(Math.Round(item - halfRow / 6.0R)))
                    For Each region2 In effectiveRegions
                        list.Add(New PickRegion(region2, period, "Eff"))
                    Next

                Case EffectiveGreenState.FullCycle
                    Dim halfRow As Double = Bounds.Height / CDbl(VisiblePhaseCount) / 2.0R
                    Dim effectiveRegions As IEnumerable(Of Region) = GetTimeRegions(0, Controller.Cycletime, CInt(Math.Round(item - halfRow / 2.0R)), CInt(Math.Round(item - halfRow / 6.0R)))
                    For Each region3 In effectiveRegions
                        list.Add(New PickRegion(region3, period, "Eff"))
                    Next
            End Select
        Next

        Return list
    End Function

#End Region

#Region "End Amber"

    ''' <summary>
    ''' Only pedestrian phases with a positive BlackoutTime get a band, running from the end of
    ''' green for BlackoutTime seconds. It is tagged with GreenPeriodTag so that DrawPeriods fills
    ''' it in the blackout colour.
    ''' </summary>
    Private Function GetBlackoutRegions(ByVal period As PhaseGreenPeriod) As List(Of PickRegion)
        Dim list As List(Of PickRegion) = New List(Of PickRegion)()
        For Each item In GetPhaseOffsets(period.Phase)
            Dim phase As PlanPhase = Controller.Phases(period.Phase)
            If phase.PhaseType <> MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian OrElse phase.BlackoutTime <= 0 Then Continue For
            For Each region In GetTimeRegions(period.EndTime, period.EndTime + phase.BlackoutTime, GetRowTop(item), GetRowBottom(item))
                list.Add(New PickRegion(region, New GreenPeriodTag(period), ""))
            Next
        Next

        Return list
    End Function

    ''' <summary>
    ''' A start amber covers the StartingRedWithAmber seconds before green and is skipped when that
    ''' is zero. A start before 0 wraps into the cycle: start 1 with 2 s and a 60 s cycle begins at
    ''' 59, giving two pieces. An end amber covers Amber seconds after green, only when Amber is
    ''' positive.
    ''' </summary>
    Private Function GetAmberRegions(ByVal period As PhaseGreenPeriod, ByVal amberKind As AmberType) As List(Of PickRegion)
        Dim list As List(Of PickRegion) = New List(Of PickRegion)()
        For Each item In GetPhaseOffsets(period.Phase)
            Dim phase As PlanPhase = Controller.Phases(period.Phase)
            Select Case amberKind
                Case AmberType.StartAmber
                    Dim amberStart As Double = period.StartTime - phase.StartingRedWithAmber
                    If amberStart < 0 Then
                        amberStart = Controller.Cycletime + amberStart
                    End If
                    If phase.StartingRedWithAmber <> 0 Then
                        For Each region In GetTimeRegions(amberStart, period.StartTime, GetRowTop(item), GetRowBottom(item))
                            list.Add(New PickRegion(region, New AmberPeriodTag(period, AmberType.StartAmber), ""))
                        Next
                    End If
                Case AmberType.EndAmber
                    If phase.Amber > 0 Then
                        For Each region In GetTimeRegions(period.EndTime, period.EndTime + phase.Amber, GetRowTop(item), GetRowBottom(item))
                            list.Add(New PickRegion(region, New AmberPeriodTag(period, AmberType.EndAmber), ""))
                        Next
                    End If
                Case Else
                    Throw New NotImplementedException("Unknown Amber type !")
            End Select
        Next

        Return list
    End Function

#End Region

#Region "Intergreens Regions"

    ''' <summary>
    ''' A full-cycle band for each row, referencing the phase; these regions go into Regions, but
    ''' DrawPeriods has no fill pass for them.
    ''' </summary>
    Private Function GetPhaseRowRegions(ByVal phase As PlanPhase) As List(Of PickRegion)
        Dim list As List(Of PickRegion) = New List(Of PickRegion)()
        For Each item In GetPhaseOffsets(phase.Id)
            For Each region In GetTimeRegions(0, Controller.Cycletime, GetRowTop(item), GetRowBottom(item))
                list.Add(New PickRegion(region, phase, ""))
            Next
        Next

        Return list
    End Function

#End Region

#Region "Delay Regions"

    ''' <summary>
    ''' Adds regions only for stage transitions that match the delay's from and to stages. A losing
    ''' delay needs its phase in the current stage, a gaining delay needs it in the next stage. A
    ''' zero length returns at once with no regions, since the length is the same in every
    ''' iteration.
    ''' </summary>
    Private Function GetDelayRegions(ByVal delay As PhaseDelayBase) As List(Of PickRegion)
        Dim list As List(Of PickRegion) = New List(Of PickRegion)()
        If Not Columns.ContainsKey(delay.Phase) Then Return list
        For Each resultantStage In Controller.ResultantStages
            Dim nextStage As GuiResultantStage = resultantStage.FindNextStage(Controller.ResultantStages)
            If TypeOf delay Is LosingDelay Then
                Dim losing As LosingDelay = CType(delay, LosingDelay)
                If losing.Length = 0 Then Return list
                If delay.FromStage = resultantStage.LibraryStageID And delay.ToStage = nextStage.LibraryStageID And resultantStage.LibraryStage.PhaseIds.Contains(delay.Phase) Then
                    For Each item In GetPhaseOffsets(delay.Phase)
                        Dim delayStart As Integer = resultantStage.EndTime
                        Dim delayEnd As Integer = delayStart + losing.Length
                        For Each region In GetTimeRegions(delayStart, delayEnd, GetRowTop(item), GetRowBottom(item))
                            list.Add(New PickRegion(region, delay, ""))
                        Next
                    Next
                End If
            End If

            If TypeOf delay Is GainingDelay Then
                Dim gaining As GainingDelay = CType(delay, GainingDelay)
                Select Case Controller.GainingDelayType
                    Case Flag.Relative
                        If gaining.LengthRelative = 0 Then Return list
                    Case Flag.Absolute
                        If gaining.LengthAbsolute = 0 Then Return list
                End Select

                If delay.FromStage = resultantStage.LibraryStageID And delay.ToStage = nextStage.LibraryStageID And nextStage.LibraryStage.PhaseIds.Contains(delay.Phase) Then
                    For Each item In GetPhaseOffsets(delay.Phase)
                        Dim delayStart As Integer = 0
                        Dim delayEnd As Integer = 0
                        If Controller.GainingDelayType = Flag.Absolute Then
                            delayStart = resultantStage.EndTime
                            delayEnd = delayStart + gaining.LengthAbsolute
                        End If

                        If Controller.GainingDelayType = Flag.Relative Then
                            delayStart = resultantStage.EndTime + DelayCalculator.CalculatePhaseTransitionTime(Controller, resultantStage.LibraryStage, nextStage.LibraryStage, Controller.Phases(delay.Phase), False)
                            delayEnd = delayStart + gaining.LengthRelative
                        End If

                        ' Gaining delays get a 10-px band centred on the row, which DrawPeriods
                        ' draws as a dashed line at its mid-height.
                        For Each region In GetTimeRegions(delayStart, delayEnd, CInt(item) - 5, CInt(item) + 5)
                            list.Add(New PickRegion(region, delay, ""))
                        Next
                    Next
                End If
            End If
        Next

        Return list
    End Function

#End Region

#Region "Start End Gaps"

    ''' <summary>
    ''' Half of an even row share. Example: height 400 with 4 rows gives 50, so the band top is y −
    ''' 25, or y − 8 when ShowEffectiveGreen leaves space for the strip above.
    ''' </summary>
    Private Function GetRowTop(ByVal y As Double) As Integer
        Dim num As Double = Bounds.Height / CDbl(VisiblePhaseCount) / 2.0R
        Return CInt(Math.Round(y - num / CInt(IIf(ShowEffectiveGreen, 6, 2))))
    End Function

    Private Function GetRowBottom(ByVal y As Double) As Integer
        Dim num As Double = Bounds.Height / CDbl(VisiblePhaseCount) / 2.0R
        Return CInt(Math.Round(y + num / 2.0R))
    End Function

#End Region

#Region "Others"

    ''' <summary>
    ''' Distance from a value to the nearest multiple of step. Example: 23 and 10 give 3; 25 and 10
    ''' give 5, because Math.Round takes 2.5 to 2.
    ''' </summary>
    Private Function DistanceToNearestMultiple(ByVal value As Integer, ByVal [step] As Integer) As Integer
        Return Math.Abs(value - [step] * CInt(Math.Round(CDbl(value) / CDbl([step]))))
    End Function

    Private Function GetTimeRegions(ByVal startTime As Double, ByVal endTime As Double, ByVal top As Integer, ByVal bottom As Integer, Optional ByVal splitHeight As Boolean = False, Optional ByVal allowZeroWidth As Boolean = False) As List(Of Region)
        Dim output As List(Of Region) = New List(Of Region)()
        output.AddRange(BuildWrappedRegions(allowZeroWidth, splitHeight, top, bottom, startTime, endTime))
        Return output
    End Function

    ''' <summary>
    ''' Turns a time interval into one rectangle, or two when the end maps left of the start.
    ''' Example: left 0, width 600, cycle 60, 50 to 10 gives x 500 and width −400, split into
    ''' 500..600 and 0..100. With splitHeight, the fraction (600 − 500)/(600 − 400) = 0.5 gives the
    ''' first piece the top half and the second the rest.
    ''' </summary>
    Private Function BuildWrappedRegions(ByVal allowZeroWidth As Boolean, ByVal splitHeight As Boolean, ByVal top As Integer, ByVal bottom As Integer, ByVal startTime As Double, ByVal endTime As Double) As List(Of Region)
        Dim output As List(Of Region) = New List(Of Region)()
        Dim rect As Rectangle
        rect.X = GetXForCycleTime(startTime)
        ' Equal start and end draw a zero-width rectangle if allowZeroWidth is set. Otherwise
        ' width −1 sends the interval through the wrap branch, which then spans the whole plot
        ' width except one pixel.
        If startTime = endTime Then
            If allowZeroWidth Then
                rect.Width = 0
            Else
                rect.Width = -1
            End If
        Else
            rect.Width = GetXForCycleTime(endTime) - rect.X
        End If

        rect.Y = top
        rect.Height = bottom - top
        ' An interval ending exactly at the cycle end also comes here, because its end wraps to
        ' the left edge: 50 to 60 gives a piece from 500 to the right edge and a zero-width piece
        ' at the left edge.
        If rect.Width <= 0 AndAlso Not (allowZeroWidth And rect.Width = 0) Then
            Dim original = rect
            rect.Width = Bounds.Right - original.Left
            Dim num As Double = (Bounds.Right - original.X) / (CDbl(Bounds.Width) + CDbl(original.Width))
            If splitHeight Then rect.Height = CInt((bottom - top) * num)
            output.Add(New Region(rect))
            rect.X = Bounds.Left
            rect.Width = original.Right - Bounds.Left
            If splitHeight Then
                rect.Y = rect.Bottom
                rect.Height = CInt((bottom - top) * (1.0R - num))
            End If

            output.Add(New Region(rect))
        Else
            output.Add(New Region(rect))
        End If

        Return output
    End Function

#End Region

End Class
End Namespace
