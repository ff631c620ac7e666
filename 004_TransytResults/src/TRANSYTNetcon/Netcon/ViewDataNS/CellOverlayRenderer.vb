' Draws per-cell result overlays, flow arrows, source markers, flow labels and animated PCU boxes
' on links, lanes and straight end-point pairs in an OpenGL network view. It also works out
' overlay box colours and the per-path flow figures behind the labels. The cell and arrow methods
' share one pattern. They pick a FlowSeries from a FlowSample by display mode and choose a window
' of its values from a proportion and a band flag. They then step a start fraction along the
' segment by 1/count, build BoundingQuad or BoundingTriangle shapes, and pass the whole list to
' DrawCellList or DrawArrowList for immediate-mode GL drawing. Flow labels come from
' GetFlowEntriesByMode, which gathers coloured entries through GetOverlayPaths and AddPathFlow.
' Every method shown is Shared, and the only field they read is the read-only LocationColours
' table, so each call reads the view's options and current time segment afresh.
Imports Framework.DataModel
Imports Framework.FileValidation
Imports Framework.GenericClasses.Geometry
Imports TRANSYTDataModel.TRANSYTData
Imports App.Common
Imports App.FileLoading
Imports App.Utilities
Imports App.Views
Imports ArrowStyling
Imports Core
Imports Cpdm.Timing
Imports Cpdm.Units
Imports DiagramNodes
Imports DiagramRendering
Imports FlowOverlay
Imports Rendering
Imports TransytDiagram
Imports TransytResults
Imports TransytResults.LinkDisplayOption
Imports TransytResults.OverlayBoxOption
Imports TransytResults.TrafficModelSetting
Imports Utilities.DataModelUtilities
Imports ValidationResults


Namespace TRANSYTNetcon.Netcon.ViewDataNS
Partial Public Class CellOverlayRenderer

    ''' <summary>
    ''' Turns a percentage scaler from the graphics options into a size multiplier for cells and
    ''' arrows. Flow reads LinkCtmFlowScaler, while Queues, Occupancy and Traffic all read
    ''' LinkCtmOccupancyScaler. Compact divides Flow by a further 5 and Occupancy and Traffic by 20,
    ''' but leaves Queues unchanged. For a scaler of 150, Flow gives 1.5, or 0.3 when compact, and
    ''' Occupancy gives 1.5, or 0.075 when compact. None gives 1, and any other mode throws, so a
    ''' new LinkDisplayMode must be handled here before any draw method can use it.
    ''' </summary>
    Public Shared Function GetStyleScale(netconView As TransytNetconView, displayMode As LinkDisplayMode, Optional compact As Boolean = False) As Double
        Dim scale As Double = 1.0#
        Select Case displayMode
            Case LinkDisplayMode.Flow
                ' The scaler is a percentage, so 100 leaves values at their raw size and 50 halves
                ' them.
                scale = netconView.GraphicsOptionsFileTransyt.LinkCtmFlowScaler.Value / 100
                If compact Then
                    scale /= 5
                End If
            Case LinkDisplayMode.Queues
                scale = netconView.GraphicsOptionsFileTransyt.LinkCtmOccupancyScaler.Value / 100
            Case LinkDisplayMode.Occupancy
                scale = netconView.GraphicsOptionsFileTransyt.LinkCtmOccupancyScaler.Value / 100
                If compact Then
                    scale /= 20
                End If
            Case LinkDisplayMode.Traffic
                scale = netconView.GraphicsOptionsFileTransyt.LinkCtmOccupancyScaler.Value / 100
                If compact Then
                    scale /= 20
                End If
            Case LinkDisplayMode.None
                scale = 1.0#
            Case Else
                Throw New System.NotImplementedException("Unknown Cell Style")
        End Select
        Return scale
    End Function

    ''' <summary>
    ''' Draws one box per shown cell value along a lane segment, coloured by display mode, then
    ''' outlines every box in one pass. The value window and box spacing follow the same rules as
    ''' the link, reversed and curve variants. Unlike the link variant, values are not filtered at
    ''' 0.1, and quads come from BuildLaneCellQuads, which has no lateral boundary offset.
    ''' </summary>
    Public Shared Sub DrawOverlayCellsOnLane(netconView As TransytNetconView, displayMode As LinkDisplayMode, smallBoxGaps As NetconSegment, Cell As FlowSample, ProportionCellMeasurementToShow As Double, ShowCellInOverLayCentralBand As Boolean, ShowCellSplitInOutFlows As Boolean)

        ' Full (non-compact) scale. It is read before the None check, and None gives 1, so the
        ' early exit loses nothing.
        Dim MarginZero As Double = GetStyleScale(netconView, displayMode, False)

        If displayMode = LinkDisplayMode.None Then
            Exit Sub
        End If

        Dim CellInputsToShowList As FlowSeries = Nothing
        ' Traffic sizes its boxes from OccupancyData just as Occupancy does; only its colour
        ' differs, because it mixes in QueueData further down.
        Select Case displayMode
            Case LinkDisplayMode.Flow
                CellInputsToShowList = Cell.FlowData
            Case LinkDisplayMode.Queues
                CellInputsToShowList = Cell.QueueData
            Case LinkDisplayMode.Occupancy
                CellInputsToShowList = Cell.OccupancyData
            Case LinkDisplayMode.Traffic
                CellInputsToShowList = Cell.OccupancyData
            Case LinkDisplayMode.None
                Exit Sub
            Case Else
                Throw New System.NotImplementedException("Unknown Option")
        End Select
        ' Fixed palette: blue for Occupancy, green for Flow and red for Queues. Traffic blends
        ' channel by channel between the blue and red entries.
        Dim ColourinputQueue As Colour = New Colour(0, 0, 255)
        Dim ColourinputProcessed As Colour = New Colour(0, 255, 0)
        Dim ColourinputQueued As Colour = New Colour(255, 0, 0)
        ' For an empty series this stays -1, and the whole drawing block below is skipped, so
        ' nothing is drawn or outlined.
        Dim EndCellInputIndex As Integer = -1
        If CellInputsToShowList.Values.Count > 0 Then
            EndCellInputIndex = Cell.FlowData.Values.Count - 1
        End If

        If EndCellInputIndex >= 0 Then

            Dim StartShowingFromCellInputIndex As Integer = -1
            Dim stopShowingAtCellInputIndex As Integer = -1
            Dim cellsToShowCount As Integer = -1

            ' There are two ways to choose the window. Without the central band the window is the
            ' tail of the series: with 11 values (end index 10) and a proportion of 0.3, start =
            ' Ceiling(10 × 0.7) = 7 and stop = 10, giving 4 boxes. A proportion above 1 makes the
            ' start negative, so it is clamped to 0. A proportion below 0 pushes the start past
            ' the end, so the stop is raised to meet it, keeping at least one box.
            If ShowCellInOverLayCentralBand = False Then
                StartShowingFromCellInputIndex = Math.Ceiling(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If StartShowingFromCellInputIndex < 0 Then
                    StartShowingFromCellInputIndex = 0
                End If
                stopShowingAtCellInputIndex = EndCellInputIndex
                If stopShowingAtCellInputIndex < StartShowingFromCellInputIndex Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If

                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            Else
                StartShowingFromCellInputIndex = 0


                ' With the central band the window runs from 0 to Floor(end × (1 - proportion)).
                ' For 11 values and 0.3 that is Floor(7) = 7, giving 8 boxes. A proportion of 1
                ' leaves just index 0, and anything above 1 goes negative and is reset to the
                ' start index.
                stopShowingAtCellInputIndex = Math.Floor(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If stopShowingAtCellInputIndex < 0 Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If
                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            End If

            ' Each box takes an equal share of the whole segment, however many values were left
            ' out. For example, 4 boxes get 0.25 each and are laid from fraction 0 to 1. Both
            ' branches above leave the count at 1 or more, so this division never divides by zero.
            Dim BoxToBoxGap As Double = 1 / cellsToShowCount

            ' This is the start fraction of the current box. It advances after every value, drawn
            ' or not, so each value keeps its own slot even when its box is skipped.
            Dim StartPositionFraction As Double = 0

            ' only draw the inputs we have decided to - based on the start and stop index and the proportion of cell to measurement
            Dim LanePolys As New List(Of BoundingQuad)
            For cellAt As Integer = StartShowingFromCellInputIndex To stopShowingAtCellInputIndex

                ' The value is scaled by the mode's multiplier. It becomes the box's width, or its
                ' height when flows are split, so changing a scaler resizes every box.
                Dim CellValue As Double = CellInputsToShowList.Values(cellAt) * MarginZero
                Dim CellHeight As Double = 0.0#
                Dim CellYOffest As Double = 0.0#
                Dim CELLthickness As Double = 0.0#
                Dim columnColour As Colour
                ' Split mode draws a band of fixed width, 20 × OverlayBoxWidth, centred on the
                ' line, and raises the box to a height equal to the scaled value. Otherwise the
                ' box is flat and the value sets its width, from -value to +value across the line.
                ' The quad builders multiply offsets by 0.1, so a scaled value of 10 spans 1 unit
                ' on each side of the line.
                If ShowCellSplitInOutFlows = True Then
                    CellHeight = CellValue
                    Dim BandwidthOfBand As Double = 20 * netconView.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value
                    CellYOffest = -(BandwidthOfBand / 2)
                    CELLthickness = BandwidthOfBand
                Else
                    CellHeight = 0
                    CellYOffest = -CellValue
                    CELLthickness = CellValue * 2
                End If
                columnColour = Nothing

                Select Case displayMode
                    Case LinkDisplayMode.Flow
                        columnColour = ColourinputProcessed
                    Case LinkDisplayMode.Queues
                        columnColour = ColourinputQueued
                    Case LinkDisplayMode.Occupancy
                        columnColour = ColourinputQueue
                    Case LinkDisplayMode.Traffic
                        ' Traffic colours each box by the share of its occupancy that is queued,
                        ' reading the same index in OccupancyData and QueueData. With occupancy 10
                        ' and queue 4 the fraction is 0.4, giving red 102, green 0 and blue 153,
                        ' part way from the occupancy blue to the queue red. The division runs
                        ' before the zero test, and a zero occupancy then forces the fraction to
                        ' 0, pure blue. An empty QueueData leaves the queued part at 0.
                        Dim InputFlow As Double = 0
                        Dim OutputFlow As Double = 0
                        If Cell.OccupancyData.Values.Count > 0 Then
                            InputFlow = Cell.OccupancyData.Values(cellAt)
                        End If
                        If Cell.QueueData.Values.Count > 0 Then
                            OutputFlow = Cell.QueueData.Values(cellAt)
                        End If
                        Dim FractionOfQueue As Double = OutputFlow / InputFlow
                        If InputFlow = 0 Then
                            FractionOfQueue = 0
                        End If
                        columnColour = New Colour(ColourinputQueue.RedGdi * (1 - FractionOfQueue) + ColourinputQueued.RedGdi * FractionOfQueue, ColourinputQueue.GreenGdi * (1 - FractionOfQueue) + ColourinputQueued.GreenGdi * FractionOfQueue, ColourinputQueue.BlueGdi * (1 - FractionOfQueue) + ColourinputQueued.BlueGdi * FractionOfQueue, 0, Colour.ColourSpace.Gdi)
                    Case LinkDisplayMode.None
                    Case Else
                        Throw New System.NotImplementedException("Unknown Option")
                End Select

                ' When the segment's HasState check is true, the fill goes through BlendWithWhite.
                ' The black outline gets the same treatment after the loop, so fill and border
                ' fade together.
                If smallBoxGaps.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                    columnColour = columnColour.BlendWithWhite()
                End If
                ' Values at or below 0.0001 after scaling build no quad, but the slot is still
                ' stepped over below. With zOffset 0 and a CellHeight of 0 the builder returns one
                ' flat quad; a split-mode height returns an open-bottomed five-face box instead.
                If CellInputsToShowList.Values.Count > 0 And CellValue > 0.0001 Then
                    LanePolys.AddRange(BuildLaneCellQuads(smallBoxGaps, CellYOffest, CellYOffest, CELLthickness, CELLthickness, StartPositionFraction, StartPositionFraction + BoxToBoxGap, 0, CellHeight, False, columnColour, ""))
                End If
                StartPositionFraction += BoxToBoxGap
            Next

            Dim colourborder As Colour = New Colour(0, 0, 0)
            If smallBoxGaps.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                colourborder = colourborder.BlendWithWhite()
            End If
            ' All fills are drawn first and all outlines afterwards, so each outline is drawn over
            ' the fills.
            DrawCellList(LanePolys, colourborder, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Link counterpart of DrawOverlayCellsOnLane for a NetconLineSegment. It uses the same window,
    ''' spacing, colours and dimming, but values of 0.1 or less after scaling are dropped before any
    ''' geometry is built. Quads come from BuildLinkCellQuads with boundary offset 0, the
    ''' single-colour test off, an empty label and alpha 1.
    ''' </summary>
    Public Shared Sub DrawOverlayCellsOnLink(netconView As TransytNetconView, displayMode As LinkDisplayMode, smallBoxGaps As NetconLineSegment, Cell As FlowSample, ProportionCellMeasurementToShow As Double, ShowCellInOverLayCentralBand As Boolean, ShowCellSplitInOutFlows As Boolean)

        If displayMode = LinkDisplayMode.None Then
            Exit Sub
        End If

        Dim MarginZero As Double = GetStyleScale(netconView, displayMode, False)

        Dim CellInputsToShowList As FlowSeries = Nothing
        Select Case displayMode
            Case LinkDisplayMode.Flow
                CellInputsToShowList = Cell.FlowData
            Case LinkDisplayMode.Queues
                CellInputsToShowList = Cell.QueueData
            Case LinkDisplayMode.Occupancy
                CellInputsToShowList = Cell.OccupancyData
            Case LinkDisplayMode.Traffic
                CellInputsToShowList = Cell.OccupancyData
            Case LinkDisplayMode.None
                Exit Sub
            Case Else
                Throw New System.NotImplementedException("Unknown Option")
        End Select
        Dim ColourinputQueue As Colour = New Colour(0, 0, 255)
        Dim ColourinputProcessed As Colour = New Colour(0, 255, 0)
        Dim ColourinputQueued As Colour = New Colour(255, 0, 0)
        Dim EndCellInputIndex As Integer = -1
        If CellInputsToShowList.Values.Count > 0 Then
            EndCellInputIndex = CellInputsToShowList.Values.Count - 1
        End If

        If EndCellInputIndex >= 0 Then

            Dim StartShowingFromCellInputIndex As Integer = -1
            Dim stopShowingAtCellInputIndex As Integer = -1
            Dim cellsToShowCount As Integer = -1

            If ShowCellInOverLayCentralBand = False Then
                StartShowingFromCellInputIndex = Math.Ceiling(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If StartShowingFromCellInputIndex < 0 Then
                    StartShowingFromCellInputIndex = 0
                End If
                stopShowingAtCellInputIndex = EndCellInputIndex
                If stopShowingAtCellInputIndex < StartShowingFromCellInputIndex Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If

                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            Else
                StartShowingFromCellInputIndex = 0


                stopShowingAtCellInputIndex = Math.Floor(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If stopShowingAtCellInputIndex < 0 Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If
                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            End If

            Dim BoxToBoxGap As Double = 1 / cellsToShowCount

            Dim StartPositionFraction As Double = 0

            ' only draw the inputs we have decided to - based on the start and stop index and the proportion of cell to measurement
            Dim Lanepolys As New List(Of BoundingQuad)
            For cellAt As Integer = StartShowingFromCellInputIndex To stopShowingAtCellInputIndex

                Dim CellValue As Double = CellInputsToShowList.Values(cellAt) * MarginZero

                ' A value at or below 0.1 gets no box, but its slot along the link is still
                ' reserved by the advance at the bottom of the loop.
                If CellValue > 0.1 Then
                    Dim CellHeight As Double = 0.0#
                    Dim CellYOffest As Double = 0.0#
                    Dim CELLthickness As Double = 0.0#
                    Dim columnColour As Colour

                    If ShowCellSplitInOutFlows = True Then
                        CellHeight = CellValue
                        Dim BandwidthOfBand As Double = 20 * netconView.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value
                        CellYOffest = -(BandwidthOfBand / 2)
                        CELLthickness = BandwidthOfBand
                    Else
                        CellHeight = 0
                        CellYOffest = -CellValue
                        CELLthickness = CellValue * 2
                    End If
                    columnColour = Nothing

                    Select Case displayMode
                        Case LinkDisplayMode.Flow
                            columnColour = ColourinputProcessed
                        Case LinkDisplayMode.Queues
                            columnColour = ColourinputQueued
                        Case LinkDisplayMode.Occupancy
                            columnColour = ColourinputQueue
                        Case LinkDisplayMode.Traffic
                            Dim InputFlow As Double = 0
                            Dim OutputFlow As Double = 0
                            If Cell.OccupancyData.Values.Count > 0 Then
                                InputFlow = Cell.OccupancyData.Values(cellAt)
                            End If
                            If Cell.QueueData.Values.Count > 0 Then
                                OutputFlow = Cell.QueueData.Values(cellAt)
                            End If
                            Dim FractionOfQueue As Double = OutputFlow / InputFlow
                            If InputFlow = 0 Then
                                FractionOfQueue = 0
                            End If
                            columnColour = New Colour(ColourinputQueue.RedGdi * (1 - FractionOfQueue) + ColourinputQueued.RedGdi * FractionOfQueue, ColourinputQueue.GreenGdi * (1 - FractionOfQueue) + ColourinputQueued.GreenGdi * FractionOfQueue, ColourinputQueue.BlueGdi * (1 - FractionOfQueue) + ColourinputQueued.BlueGdi * FractionOfQueue, 0, Colour.ColourSpace.Gdi)
                        Case LinkDisplayMode.None
                        Case Else
                            Throw New System.NotImplementedException("Unknown Option")
                    End Select
                    If smallBoxGaps.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                        columnColour = columnColour.BlendWithWhite()
                    End If
                    If CellInputsToShowList.Values.Count > 0 And CellValue > 0.0001 Then
                        ' The trailing arguments keep the band on the link's line (offset 0), skip
                        ' the near-range test used for text anchors, and give an opaque fill with
                        ' no label.
                        Lanepolys.AddRange(BuildLinkCellQuads(smallBoxGaps, CellYOffest, CellYOffest, CELLthickness, CELLthickness, StartPositionFraction, StartPositionFraction + BoxToBoxGap, 0, CellHeight, False, columnColour, 0, False, "", 1))
                    End If
                End If
                StartPositionFraction += BoxToBoxGap
            Next
            Dim colourborder As Colour = New Colour(0, 0, 0)
            If smallBoxGaps.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                colourborder = colourborder.BlendWithWhite()
            End If
            DrawCellList(Lanepolys, colourborder, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Draws cells along a line segment using the compact scale, with each box set to one side of
    ''' the line instead of straddling it. ShowInFlowDirection decides both the order the values are
    ''' read and the side the boxes fall on. In flow direction, slot i shows value i; otherwise the
    ''' series is read from its end, so slot i shows value EndCellInputIndex - i.
    ''' </summary>
    Public Shared Sub DrawOverlayCellsReversed(netconView As TransytNetconView, displayMode As LinkDisplayMode, smallBoxGaps As NetconLineSegment _
        , Cell As FlowSample _
        , ProportionCellMeasurementToShow As Double _
       , ShowCellInOverLayCentralBand As Boolean _
       , ShowInFlowDirection As Boolean _
       , ShowCellSplitInOutFlows As Boolean)

        If displayMode = LinkDisplayMode.None Then
            Exit Sub
        End If

        ' Compact scale: compared with the lane and link variants, Flow values shrink by a further
        ' factor of 5 and Occupancy or Traffic values by 20.
        Dim MarginZero As Double = GetStyleScale(netconView, displayMode, True)

        Dim CellInputsToShowList As FlowSeries = Nothing
        Select Case displayMode
            Case LinkDisplayMode.Flow
                CellInputsToShowList = Cell.FlowData
            Case LinkDisplayMode.Queues
                CellInputsToShowList = Cell.QueueData
            Case LinkDisplayMode.Occupancy
                CellInputsToShowList = Cell.OccupancyData
            Case LinkDisplayMode.Traffic
                CellInputsToShowList = Cell.OccupancyData
            Case LinkDisplayMode.None
                Exit Sub
            Case Else
                Throw New System.NotImplementedException("Unknown Option")
        End Select
        Dim ColourinputQueue As Colour = New Colour(0, 0, 255)
        Dim ColourinputProcessed As Colour = New Colour(0, 255, 0)
        Dim ColourinputQueued As Colour = New Colour(255, 0, 0)
        Dim EndCellInputIndex As Integer = -1
        If CellInputsToShowList.Values.Count > 0 Then
            EndCellInputIndex = CellInputsToShowList.Values.Count - 1
        End If

        If EndCellInputIndex >= 0 Then

            Dim StartShowingFromCellInputIndex As Integer = -1
            Dim stopShowingAtCellInputIndex As Integer = -1
            Dim cellsToShowCount As Integer = -1

            If ShowCellInOverLayCentralBand = False Then
                StartShowingFromCellInputIndex = Math.Ceiling(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If StartShowingFromCellInputIndex < 0 Then
                    StartShowingFromCellInputIndex = 0
                End If
                stopShowingAtCellInputIndex = EndCellInputIndex
                If stopShowingAtCellInputIndex < StartShowingFromCellInputIndex Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If

                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            Else
                StartShowingFromCellInputIndex = 0


                stopShowingAtCellInputIndex = Math.Floor(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If stopShowingAtCellInputIndex < 0 Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If
                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            End If

            Dim BoxToBoxGap As Double = 1 / cellsToShowCount

            Dim StartPositionFraction As Double = 0

            ' only draw the inputs we have decided to - based on the start and stop index and the proportion of cell to measurement
            Dim Lanepolys As New List(Of BoundingQuad)
            For cellat As Integer = StartShowingFromCellInputIndex To stopShowingAtCellInputIndex

                Dim CellValue As Double = -1
                ' With 11 values and ShowInFlowDirection off, slot 0 reads value 10 and slot 10
                ' reads value 0. The window bounds still count slots, so a tail window of slots 7
                ' to 10 shows values 3 down to 0.
                If ShowInFlowDirection = True Then
                    CellValue = CellInputsToShowList.Values(cellat) * MarginZero
                Else
                    CellValue = CellInputsToShowList.Values(EndCellInputIndex - cellat) * MarginZero
                End If

                ' Only positive values are drawn. There is no 0.1 floor here, only the 0.0001 test
                ' before the quad is built.
                If CellValue > 0 Then
                    Dim CellHeight As Double = 0.0#
                    Dim CellYOffest As Double = 0.0#
                    Dim CELLthickness As Double = CellValue
                    Dim columnColour As Colour

                    If ShowCellSplitInOutFlows = True Then
                        CellHeight = CellValue
                        Dim BandwidthOfBand As Double = 20 * netconView.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value
                        CellYOffest = -(BandwidthOfBand / 2)
                        CELLthickness = BandwidthOfBand
                    Else
                        CellHeight = 0
                        CellYOffest = -CellValue
                        CELLthickness = CellValue * 2
                    End If
                    ' This block replaces the offset and thickness set just above, so only
                    ' CellHeight still depends on the split setting. In flow direction the box
                    ' runs from the line (offset 0) to -0.1 × value across it. Otherwise an offset
                    ' of -value puts the box between +0.1 × value and the line, on the other side.
                    ' A scaled value of 10 gives a box 1 unit wide either way.
                    If ShowInFlowDirection = True Then
                        CellYOffest = 0
                        CELLthickness = CellValue
                    Else
                        CellYOffest = -CellValue
                        CELLthickness = CellValue
                    End If

                    columnColour = Nothing

                    Select Case displayMode
                        Case LinkDisplayMode.Flow
                            columnColour = ColourinputProcessed
                        Case LinkDisplayMode.Queues
                            columnColour = ColourinputQueued
                        Case LinkDisplayMode.Occupancy
                            columnColour = ColourinputQueue
                        Case LinkDisplayMode.Traffic
                            Dim InputFlow As Double = 0
                            Dim OutputFlow As Double = 0
                            If Cell.OccupancyData.Values.Count > 0 Then
                                ' Colour reads the same possibly reversed index as the size value,
                                ' so a box's colour and its size always describe the same cell.
                                InputFlow = Cell.OccupancyData.Values(If(ShowInFlowDirection, cellat, EndCellInputIndex - cellat))
                            End If
                            If Cell.QueueData.Values.Count > 0 Then
                                OutputFlow = Cell.QueueData.Values(If(ShowInFlowDirection, cellat, EndCellInputIndex - cellat))
                            End If
                            Dim FractionOfQueue As Double = OutputFlow / InputFlow
                            If InputFlow = 0 Then
                                FractionOfQueue = 0
                            End If
                            columnColour = New Colour(ColourinputQueue.RedGdi * (1 - FractionOfQueue) + ColourinputQueued.RedGdi * FractionOfQueue, ColourinputQueue.GreenGdi * (1 - FractionOfQueue) + ColourinputQueued.GreenGdi * FractionOfQueue, ColourinputQueue.BlueGdi * (1 - FractionOfQueue) + ColourinputQueued.BlueGdi * FractionOfQueue, 0, Colour.ColourSpace.Gdi)
                        Case LinkDisplayMode.None
                        Case Else
                            Throw New System.NotImplementedException("Unknown Option")
                    End Select
                    If smallBoxGaps.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                        columnColour = columnColour.BlendWithWhite()
                    End If
                    If CellInputsToShowList.Values.Count > 0 And CellValue > 0.0001 Then
                        Lanepolys.AddRange(BuildLinkCellQuads(smallBoxGaps, CellYOffest, CellYOffest, CELLthickness, CELLthickness, StartPositionFraction, StartPositionFraction + BoxToBoxGap, 0, CellHeight, False, columnColour, 0, False, "", 1))
                    End If
                End If


                StartPositionFraction += BoxToBoxGap
            Next
            Dim colourborder As Colour = New Colour(0, 0, 0)
            If smallBoxGaps.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                colourborder = colourborder.BlendWithWhite()
            End If
            DrawCellList(Lanepolys, colourborder, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Draws cells along the straight line between two given end points rather than a network
    ''' segment, using the compact scale. ReverseCells reads the series from its end, as
    ''' ShowInFlowDirection = False does in the reversed variant, and dimming follows the Dimmed
    ''' flag instead of a segment state. Each value yields one flat quad from BuildCurveQuad. A quad
    ''' returned as Nothing is still added to the list, and DrawCellList passes over it.
    ''' </summary>
    Public Shared Sub DrawOverlayCellsOnCurve(netconView As TransytNetconView, displayMode As LinkDisplayMode _
                                , segmentEnds As Tuple(Of Vector3D, Vector3D) _
                                , Cell As FlowSample _
                                , ProportionCellMeasurementToShow As Double _
                                , ShowCellInOverLayCentralBand As Boolean _
                                , ReverseCells As Boolean _
                                , Dimmed As Boolean _
                                , ShowCellSplitInOutFlows As Boolean)

        If displayMode = LinkDisplayMode.None Then
            Exit Sub
        End If

        Dim MarginZero As Double = GetStyleScale(netconView, displayMode, True)

        Dim CellInputsToShowList As FlowSeries = Nothing
        Select Case displayMode
            Case LinkDisplayMode.Flow
                CellInputsToShowList = Cell.FlowData
            Case LinkDisplayMode.Queues
                CellInputsToShowList = Cell.QueueData
            Case LinkDisplayMode.Occupancy
                CellInputsToShowList = Cell.OccupancyData
            Case LinkDisplayMode.Traffic
                CellInputsToShowList = Cell.OccupancyData
        End Select
        Dim ColourinputQueue As Colour = New Colour(0, 0, 255)
        Dim ColourinputProcessed As Colour = New Colour(0, 255, 0)
        Dim ColourinputQueued As Colour = New Colour(255, 0, 0)
        Dim EndCellInputIndex As Integer = -1
        If CellInputsToShowList.Values.Count > 0 Then
            EndCellInputIndex = CellInputsToShowList.Values.Count - 1
        End If

        If EndCellInputIndex >= 0 Then

            Dim StartShowingFromCellInputIndex As Integer = -1
            Dim stopShowingAtCellInputIndex As Integer = -1
            Dim cellsToShowCount As Integer = -1

            If ShowCellInOverLayCentralBand = False Then
                StartShowingFromCellInputIndex = Math.Ceiling(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If StartShowingFromCellInputIndex < 0 Then
                    StartShowingFromCellInputIndex = 0
                End If
                stopShowingAtCellInputIndex = EndCellInputIndex
                If stopShowingAtCellInputIndex < StartShowingFromCellInputIndex Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If

                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            Else
                StartShowingFromCellInputIndex = 0


                stopShowingAtCellInputIndex = Math.Floor(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                If stopShowingAtCellInputIndex < 0 Then
                    stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                End If
                cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
            End If

            Dim BoxToBoxGap As Double = 1 / cellsToShowCount

            Dim StartPositionFraction As Double = 0

            ' only draw the inputs we have decided to - based on the start and stop index and the proportion of cell to measurement
            Dim Lanepolys As New List(Of BoundingQuad)
            For cellat As Integer = StartShowingFromCellInputIndex To stopShowingAtCellInputIndex

                Dim CellValue As Double = -1
                If ReverseCells = False Then
                    ' Forward reading: slot i shows value i. The reversed branch maps slot i to
                    ' value EndCellInputIndex - i, as in DrawOverlayCellsReversed.
                    CellValue = CellInputsToShowList.Values(cellat) * MarginZero
                Else
                    CellValue = CellInputsToShowList.Values(EndCellInputIndex - cellat) * MarginZero
                End If

                If CellValue > 0 Then
                    Dim CellHeight As Double = 0.0#
                    Dim CellYOffest As Double = 0.0#
                    Dim CELLthickness As Double = CellValue
                    Dim columnColour As Colour

                    If ShowCellSplitInOutFlows = True Then
                        CellHeight = CellValue
                        Dim BandwidthOfBand As Double = 20 * netconView.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value
                        CellYOffest = -(BandwidthOfBand / 2)
                        CELLthickness = BandwidthOfBand
                    Else
                        CellHeight = 0
                        ' Non-split boxes straddle the line. BuildCurveQuad applies the same 0.1
                        ' factor, so a scaled value of 10 spans from -1 to +1 across the line.
                        CellYOffest = -CellValue
                        CELLthickness = CellValue * 2
                    End If
                    columnColour = Nothing

                    Select Case displayMode
                        Case LinkDisplayMode.Flow
                            columnColour = ColourinputProcessed
                        Case LinkDisplayMode.Queues
                            columnColour = ColourinputQueued
                        Case LinkDisplayMode.Occupancy
                            columnColour = ColourinputQueue
                        Case LinkDisplayMode.Traffic
                            Dim InputFlow As Double = 0
                            Dim OutputFlow As Double = 0
                            If Cell.OccupancyData.Values.Count > 0 Then
                                InputFlow = Cell.OccupancyData.Values(If(ReverseCells, EndCellInputIndex - cellat, cellat))
                            End If
                            If Cell.QueueData.Values.Count > 0 Then
                                OutputFlow = Cell.QueueData.Values(If(ReverseCells, EndCellInputIndex - cellat, cellat))
                            End If
                            Dim FractionOfQueue As Double = OutputFlow / InputFlow
                            If InputFlow = 0 Then
                                FractionOfQueue = 0
                            End If
                            columnColour = New Colour(ColourinputQueue.RedGdi * (1 - FractionOfQueue) + ColourinputQueued.RedGdi * FractionOfQueue, ColourinputQueue.GreenGdi * (1 - FractionOfQueue) + ColourinputQueued.GreenGdi * FractionOfQueue, ColourinputQueue.BlueGdi * (1 - FractionOfQueue) + ColourinputQueued.BlueGdi * FractionOfQueue, 0, Colour.ColourSpace.Gdi)
                        Case LinkDisplayMode.None
                        Case Else
                            Throw New System.NotImplementedException("Unknown Option")
                    End Select
                    ' Dimmed blends fill and border with white, the same effect the segment's
                    ' HasState check has in the other variants.
                    If Dimmed Then
                        columnColour = columnColour.BlendWithWhite()
                    End If
                    If CellInputsToShowList.Values.Count > 0 And CellValue > 0.0001 Then
                        Lanepolys.Add(BuildCurveQuad(segmentEnds, CellYOffest, CellYOffest, CELLthickness, CELLthickness, StartPositionFraction, StartPositionFraction + BoxToBoxGap, 0, CellHeight, False, columnColour))
                    End If
                End If


                StartPositionFraction += BoxToBoxGap
            Next
            Dim colourborder As Colour = New Colour(0, 0, 0)
            If Dimmed Then
                colourborder = colourborder.BlendWithWhite()
            End If
            DrawCellList(Lanepolys, colourborder, Nothing)
        End If


    End Sub

    ''' <summary>
    ''' Builds one flat quad between two fractions of the straight line from segmentEnds.Item1 to
    ''' Item2. The side vector is the normalised line direction crossed with +Z, and every offset is
    ''' scaled by 0.1. At each end the first corner sits at the opposite-side offset, and the second
    ''' lies a further thickness along the same side vector. With offset -10 and thickness 20 the
    ''' quad spans from -1 to +1 across the line. Returns Nothing when either end point is Nothing.
    ''' </summary>
    Private Shared Function BuildCurveQuad(segmentEnds As Tuple(Of Vector3D, Vector3D) _
                                      , SmallBoxOppositeSideCornerOffsetposition As Double, SmallBoxOppositeSideCornerOffsetposition2 As Double, SmallBoxTowardsArrowCornerOffsetposition As Double, SmallBoxTowardsArrowCornerOffsetposition2 As Double, StartLateralPosition As Double, EndLateralPosition As Double, zOffset As Double, tNoramlOffset As Double, Reversesmallboxes As Boolean, CellOverlayColur As Colour) As BoundingQuad

        Dim columnBoxPoly As BoundingQuad
        ' Reversing mirrors the range about the middle: 0.2 to 0.5 becomes 0.5 to 0.8, so the box
        ' keeps its length but is measured from the other end.
        If Reversesmallboxes = True Then
            Dim temp As Double = EndLateralPosition
            EndLateralPosition = 1.0# - StartLateralPosition
            StartLateralPosition = 1.0# - temp
        End If

        ' Fractions outside 0 to 1 are held at the end points by PointAlongPair, so a box never
        ' reaches past either end of the pair.
        Dim p1 As Vector3D = PointAlongPair(StartLateralPosition, PositionMode.ExtendStart, segmentEnds)
        Dim p2 As Vector3D = PointAlongPair(EndLateralPosition, PositionMode.ExtendEnd, segmentEnds)
        Dim VectorZero As New Vector3D(0, 0, 1)

        If p1 IsNot Nothing And p2 IsNot Nothing Then

            ' One side vector serves all four corners, taken at right angles to the box's own run
            ' in the XY plane, so the quad is a parallelogram.
            Dim VectorDirectionSegment As Vector3D = (p2 - p1).Normalized().Cross(New Vector3D(0, 0, 1))
            Dim point4 As Vector3D = p1 + VectorDirectionSegment * (SmallBoxOppositeSideCornerOffsetposition * 0.1)
            Dim point3 As Vector3D = point4 + VectorDirectionSegment * (SmallBoxTowardsArrowCornerOffsetposition * 0.1)
            Dim point2 As Vector3D
            Dim point1 As Vector3D = p2 + VectorDirectionSegment * (SmallBoxOppositeSideCornerOffsetposition2 * 0.1)
            point2 = point1 + VectorDirectionSegment * (SmallBoxTowardsArrowCornerOffsetposition2 * 0.1)
            ' The corners go start-first, start-second, end-second, end-first, so the four
            ' vertices go round the quad without crossing, as the GL_QUADS fill and GL_LINE_LOOP
            ' outline in DrawCellList need.
            columnBoxPoly = New BoundingQuad With {.Normal = VectorZero, .Vertex0 = point4, .Vertex1 = point3, .Vertex2 = point2, .Vertex3 = point1, .Source = CellOverlayColur}
        Else
            columnBoxPoly = Nothing
        End If

        Return columnBoxPoly
    End Function

    ''' <summary>
    ''' Linear interpolation between the two end points. A fraction at or below 0 returns Item1, one
    ''' at or above 1 returns Item2, and 0.25 on a pair from (0,0,0) to (8,0,0) gives (2,0,0).
    ''' </summary>
    Private Shared Function PointAlongPair(fraction As Double, positionMode As PositionMode, segmentEnds As Tuple(Of Vector3D, Vector3D)) As Vector3D
        Dim point As Vector3D
        If fraction <= 0 Then
            point = segmentEnds.Item1
        ElseIf fraction >= 1 Then
            point = segmentEnds.Item2
        Else
            point = segmentEnds.Item1 + (segmentEnds.Item2 - segmentEnds.Item1) * fraction
        End If
        Return point
    End Function

    ''' <summary>
    ''' Turns a stretch of a NetconLineSegment, given as fractions along its LineSegment, into
    ''' quads. Each outer corner is the point at that fraction moved along VectorPerpendicular by
    ''' BoundaryOffset minus 0.1 × the opposite-side offset. Each inner corner lies a further 0.1 ×
    ''' thickness back. With BoundaryOffset 0, offset -10 and thickness 20, outer is at +1 and inner
    ''' at -1, a band 2 wide centred on the line. Returns an empty list when the range misses the
    ''' segment.
    ''' </summary>
    Private Shared Function BuildLinkCellQuads(linknet As NetconLineSegment _
                                      , SmallBoxOppositeSideCornerOffsetposition As Double _
                                      , SmallBoxOppositeSideCornerOffsetposition2 As Double _
                                      , SmallBoxTowardsArrowCornerOffsetposition As Double _
                                      , SmallBoxTowardsArrowCornerOffsetposition2 As Double _
                                      , StartLateralPosition As Double _
                                      , EndLateralPosition As Double _
                                      , zOffset As Double _
                                      , tNoramlOffset As Double _
                                      , Reversesmallboxes As Boolean _
                                      , CellOverlayColur As Colour _
                                      , Optional ColourBandLeftoffset As Double = 0.0#, Optional singlecolour As Boolean = False, Optional ColourBandOverlayString As String = "", Optional CellOverlayAlpha As Double = 1) As List(Of BoundingQuad)
        Dim columnbuildercell As New List(Of BoundingQuad)

        ' Same mirroring as BuildCurveQuad. DrawTrafficStreamFlow passes True so that its PCU
        ' counts run from the far end of the line.
        If Reversesmallboxes = True Then
            Dim temp As Double = EndLateralPosition
            EndLateralPosition = 1.0# - StartLateralPosition
            StartLateralPosition = 1.0# - temp
        End If

        ' BoundaryOffset shifts the whole band sideways. The label and animation callers pass the
        ' value from ParentArm.GetCachedDistance here, and the overlay callers pass 0.
        Dim BoundaryOffset As Double = 0.0#
        BoundaryOffset = ColourBandLeftoffset

        ' In single-colour mode the range must also pass LineSegment.IsNearRange, or nothing is
        ' returned. DrawFlowLabels and DrawFlowAnimation call in this mode to get the quad that
        ' anchors their text, and they draw no text when the list comes back empty.
        If Not linknet.LineSegment.OverlapsRange(StartLateralPosition, EndLateralPosition) Then
            Return columnbuildercell
        ElseIf singlecolour AndAlso Not linknet.LineSegment.IsNearRange(StartLateralPosition, EndLateralPosition) Then
            Return columnbuildercell
        End If

        Dim StartOuter As Vector3D
        Dim EndOuter As Vector3D
        Dim EndInner As Vector3D
        Dim StartInner As Vector3D

        ' When a segment precedes this one and the start fraction is not contained in this
        ' segment, the start corners come from GeometryRenderer.InterpolateBendPosition across the
        ' preceding segment's LineSegment and this one, at the same lateral offsets. Otherwise
        ' they are the point at the fraction plus the perpendicular offset.
        If linknet.StartBend.StartSegment IsNot Nothing Then
            If linknet.LineSegment.ContainsFraction(StartLateralPosition) Then
                Dim startPoint As Vector3D = linknet.LineSegment.GetPositionAt(StartLateralPosition, PositionMode.ExtendBoth).Position
                StartOuter = startPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1)
                StartInner = startPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1 - SmallBoxTowardsArrowCornerOffsetposition * 0.1)
            Else
                StartOuter = GeometryRenderer.InterpolateBendPosition(linknet.StartBend.StartSegment.LineSegment, linknet.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1)
                StartInner = GeometryRenderer.InterpolateBendPosition(linknet.StartBend.StartSegment.LineSegment, linknet.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1 - SmallBoxTowardsArrowCornerOffsetposition * 0.1)
            End If
        Else
            Dim startPoint As Vector3D = linknet.LineSegment.GetPositionAt(StartLateralPosition, PositionMode.ExtendBoth).Position
            StartOuter = startPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1)
            StartInner = startPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1 - SmallBoxTowardsArrowCornerOffsetposition * 0.1)
        End If

        ' End corners follow the same rule with the following segment and the offsets ending in 2.
        ' Giving the two ends different offsets would taper the box, but every call shown here
        ' passes equal pairs.
        If linknet.EndBend.EndSegment IsNot Nothing Then
            If linknet.LineSegment.ContainsFraction(EndLateralPosition) Then
                Dim endPoint As Vector3D = linknet.LineSegment.GetPositionAt(EndLateralPosition, PositionMode.ExtendBoth).Position
                EndOuter = endPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1)
                EndInner = endPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1 - SmallBoxTowardsArrowCornerOffsetposition2 * 0.1)
            Else
                EndOuter = GeometryRenderer.InterpolateBendPosition(linknet.LineSegment, linknet.EndBend.EndSegment.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1)
                EndInner = GeometryRenderer.InterpolateBendPosition(linknet.LineSegment, linknet.EndBend.EndSegment.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1 - SmallBoxTowardsArrowCornerOffsetposition2 * 0.1)
            End If
        Else
            Dim endPoint As Vector3D = linknet.LineSegment.GetPositionAt(EndLateralPosition, PositionMode.ExtendBoth).Position
            EndOuter = endPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1)
            EndInner = endPoint + linknet.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1 - SmallBoxTowardsArrowCornerOffsetposition2 * 0.1)
        End If

        Dim VectorZero As New Vector3D(0, 0, 1)

        ' A flat quad is built only when both heights are zero, and it alone carries the label
        ' text and the Weight that DrawCellList uses as fill alpha. Otherwise the stretch becomes
        ' an open-bottomed box: a top face at tNoramlOffset and four side faces from zOffset up to
        ' it, each with its outward normal but no label or weight.
        If zOffset = 0 And tNoramlOffset = 0 Then
            Dim rectColInnerboundVec0 As BoundingQuad = New BoundingQuad
            rectColInnerboundVec0.Vertex0 = StartOuter
            rectColInnerboundVec0.Vertex1 = EndOuter
            rectColInnerboundVec0.Vertex2 = EndInner
            rectColInnerboundVec0.Vertex3 = StartInner
            rectColInnerboundVec0.Normal = VectorZero
            rectColInnerboundVec0.Source = CellOverlayColur
            rectColInnerboundVec0.Label = ColourBandOverlayString
            rectColInnerboundVec0.Weight = CellOverlayAlpha
            columnbuildercell.Add(rectColInnerboundVec0)
        Else
            ' The bottom ring is lifted by zOffset along +Z and the top ring by tNoramlOffset.
            ' Overlay callers pass zOffset 0, so the box rises from the corner points to
            ' CellHeight above them.
            Dim BottomStartOuter As Vector3D = StartOuter + VectorZero * zOffset
            Dim BottomEndOuter As Vector3D = EndOuter + VectorZero * zOffset
            Dim BottomEndInner As Vector3D = EndInner + VectorZero * zOffset
            Dim BottomStartInner As Vector3D = StartInner + VectorZero * zOffset
            Dim TopStartOuter As Vector3D = StartOuter + VectorZero * tNoramlOffset
            Dim TopEndOuter As Vector3D = EndOuter + VectorZero * tNoramlOffset
            Dim TopEndInner As Vector3D = EndInner + VectorZero * tNoramlOffset
            Dim TopStartInner As Vector3D = StartInner + VectorZero * tNoramlOffset

            Dim TopFace As BoundingQuad = New BoundingQuad
            TopFace.Vertex0 = TopStartOuter
            TopFace.Vertex1 = TopEndOuter
            TopFace.Vertex2 = TopEndInner
            TopFace.Vertex3 = TopStartInner
            TopFace.Normal = VectorZero
            TopFace.Source = CellOverlayColur

            Dim OuterFace As BoundingQuad = New BoundingQuad
            OuterFace.Vertex0 = BottomStartOuter
            OuterFace.Vertex1 = BottomEndOuter
            OuterFace.Vertex2 = TopEndOuter
            OuterFace.Vertex3 = TopStartOuter
            OuterFace.Normal = linknet.VectorPerpendicular
            OuterFace.Source = CellOverlayColur

            Dim EndFace As BoundingQuad = New BoundingQuad
            EndFace.Vertex0 = BottomEndOuter
            EndFace.Vertex1 = BottomEndInner
            EndFace.Vertex2 = TopEndInner
            EndFace.Vertex3 = TopEndOuter
            EndFace.Normal = linknet.VectorDirection
            EndFace.Source = CellOverlayColur

            Dim InnerFace As BoundingQuad = New BoundingQuad
            InnerFace.Vertex0 = BottomEndInner
            InnerFace.Vertex1 = BottomStartInner
            InnerFace.Vertex2 = TopStartInner
            InnerFace.Vertex3 = TopEndInner
            ' Inward and backward normals are formed by subtracting from a zero vector, giving the
            ' negated perpendicular and the negated direction.
            InnerFace.Normal = New Vector3D(0, 0, 0) - linknet.VectorPerpendicular
            InnerFace.Source = CellOverlayColur

            Dim StartFace As BoundingQuad = New BoundingQuad
            StartFace.Vertex0 = BottomStartInner
            StartFace.Vertex1 = BottomStartOuter
            StartFace.Vertex2 = TopStartOuter
            StartFace.Vertex3 = TopStartInner
            StartFace.Normal = New Vector3D(0, 0, 0) - linknet.VectorDirection
            StartFace.Source = CellOverlayColur

            ' The faces are added in the order top, outer, end, inner, start. DrawCellList fills
            ' and outlines them in that order.
            columnbuildercell.Add(TopFace)
            columnbuildercell.Add(OuterFace)
            columnbuildercell.Add(EndFace)
            columnbuildercell.Add(InnerFace)
            columnbuildercell.Add(StartFace)
        End If

        Return columnbuildercell
    End Function

    ''' <summary>
    ''' Lane version of BuildLinkCellQuads for a NetconSegment. It uses the same reversal, the same
    ''' corner rule and the same face construction, but the lateral boundary offset is always 0, and
    ''' there is no single-colour test or alpha weight. The range test, point lookup and bend
    ''' handling use IsWithinRange, GetPointAt and GeometryRenderer.InterpolatePosition.
    ''' </summary>
    Private Shared Function BuildLaneCellQuads(smallBoxGaps As NetconSegment _
                        , SmallBoxOppositeSideCornerOffsetposition As Double _
                        , SmallBoxOppositeSideCornerOffsetposition2 As Double _
                        , SmallBoxTowardsArrowCornerOffsetposition As Double _
                        , SmallBoxTowardsArrowCornerOffsetposition2 As Double _
                        , StartLateralPosition As Double _
                        , EndLateralPosition As Double _
                        , zOffset As Double _
                        , tNoramlOffset As Double _
                        , Reversesmallboxes As Boolean _
                        , CellOverlayColur As Colour _
                        , Optional ColourBandOverlayString As String = "") As List(Of BoundingQuad)

        Dim ReturnColumn As New List(Of BoundingQuad)
        If Reversesmallboxes = True Then
            Dim temp As Double = EndLateralPosition
            EndLateralPosition = 1.0# - StartLateralPosition
            StartLateralPosition = 1.0# - temp
        End If

        Dim BoundaryOffset As Double = 0.0#

        If Not smallBoxGaps.LineSegment.OverlapsRange(StartLateralPosition, EndLateralPosition) Then
            Return ReturnColumn
        End If

        Dim StartOuter As Vector3D
        Dim StartInner As Vector3D
        Dim EndInner As Vector3D
        Dim EndOuter As Vector3D

        If smallBoxGaps.StartBend.StartSegment IsNot Nothing Then
            ' As in the link version, a start fraction outside this segment with a preceding
            ' segment takes its corners from interpolation across the two LineSegments at the same
            ' offsets.
            If smallBoxGaps.LineSegment.IsWithinRange(StartLateralPosition) Then
                Dim startPoint As Vector3D = smallBoxGaps.LineSegment.GetPointAt(StartLateralPosition, PositionMode.ExtendBoth).Position
                StartOuter = startPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1)
                StartInner = startPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1 - SmallBoxTowardsArrowCornerOffsetposition * 0.1)
            Else
                StartOuter = GeometryRenderer.InterpolatePosition(smallBoxGaps.StartBend.StartSegment.LineSegment, smallBoxGaps.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1)
                StartInner = GeometryRenderer.InterpolatePosition(smallBoxGaps.StartBend.StartSegment.LineSegment, smallBoxGaps.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1 - SmallBoxTowardsArrowCornerOffsetposition * 0.1)
            End If
        Else
            Dim startPoint As Vector3D = smallBoxGaps.LineSegment.GetPointAt(StartLateralPosition, PositionMode.ExtendBoth).Position
            StartOuter = startPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1)
            StartInner = startPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition * 0.1 - SmallBoxTowardsArrowCornerOffsetposition * 0.1)
        End If

        If smallBoxGaps.EndBend.EndSegment IsNot Nothing Then
            If smallBoxGaps.LineSegment.IsWithinRange(EndLateralPosition) Then
                Dim endPoint As Vector3D = smallBoxGaps.LineSegment.GetPointAt(EndLateralPosition, PositionMode.ExtendBoth).Position
                EndOuter = endPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1)
                EndInner = endPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1 - SmallBoxTowardsArrowCornerOffsetposition2 * 0.1)
            Else
                EndOuter = GeometryRenderer.InterpolatePosition(smallBoxGaps.LineSegment, smallBoxGaps.EndBend.EndSegment.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1)
                EndInner = GeometryRenderer.InterpolatePosition(smallBoxGaps.LineSegment, smallBoxGaps.EndBend.EndSegment.LineSegment, BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1 - SmallBoxTowardsArrowCornerOffsetposition2 * 0.1)
            End If
        Else
            Dim endPoint As Vector3D = smallBoxGaps.LineSegment.GetPointAt(EndLateralPosition, PositionMode.ExtendBoth).Position
            EndOuter = endPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1)
            EndInner = endPoint + smallBoxGaps.VectorPerpendicular * (BoundaryOffset - SmallBoxOppositeSideCornerOffsetposition2 * 0.1 - SmallBoxTowardsArrowCornerOffsetposition2 * 0.1)
        End If

        Dim VectorZero As New Vector3D(0, 0, 1)

        If zOffset = 0 And tNoramlOffset = 0 Then
            Dim rectColInnerbound As BoundingQuad = New BoundingQuad
            rectColInnerbound.Vertex0 = StartOuter
            rectColInnerbound.Vertex1 = EndOuter
            rectColInnerbound.Vertex2 = EndInner
            rectColInnerbound.Vertex3 = StartInner
            rectColInnerbound.Normal = VectorZero
            rectColInnerbound.Source = CellOverlayColur
            ReturnColumn.Add(rectColInnerbound)
            rectColInnerbound.Label = ColourBandOverlayString
        Else
            ' The two lift vectors are computed once and added to each of the four base corners.
            Dim BaseOffset As Vector3D = VectorZero * zOffset
            Dim TopOffset As Vector3D = VectorZero * tNoramlOffset
            Dim BottomStartOuter As Vector3D = StartOuter + BaseOffset
            Dim BottomEndOuter As Vector3D = EndOuter + BaseOffset
            Dim BottomEndInner As Vector3D = EndInner + BaseOffset
            Dim BottomStartInner As Vector3D = StartInner + BaseOffset
            Dim TopStartOuter As Vector3D = StartOuter + TopOffset
            Dim TopEndOuter As Vector3D = EndOuter + TopOffset
            Dim TopEndInner As Vector3D = EndInner + TopOffset
            Dim TopStartInner As Vector3D = StartInner + TopOffset

            Dim TopFace As BoundingQuad = New BoundingQuad
            TopFace.Vertex0 = TopStartOuter
            TopFace.Vertex1 = TopEndOuter
            TopFace.Vertex2 = TopEndInner
            TopFace.Vertex3 = TopStartInner
            TopFace.Normal = VectorZero
            TopFace.Source = CellOverlayColur

            Dim OuterFace As BoundingQuad = New BoundingQuad
            OuterFace.Vertex0 = BottomStartOuter
            OuterFace.Vertex1 = BottomEndOuter
            OuterFace.Vertex2 = TopEndOuter
            OuterFace.Vertex3 = TopStartOuter
            OuterFace.Normal = smallBoxGaps.VectorPerpendicular
            OuterFace.Source = CellOverlayColur

            Dim EndFace As BoundingQuad = New BoundingQuad
            EndFace.Vertex0 = BottomEndOuter
            EndFace.Vertex1 = BottomEndInner
            EndFace.Vertex2 = TopEndInner
            EndFace.Vertex3 = TopEndOuter
            EndFace.Normal = smallBoxGaps.VectorDirection
            EndFace.Source = CellOverlayColur

            Dim InnerFace As BoundingQuad = New BoundingQuad
            InnerFace.Vertex0 = BottomEndInner
            InnerFace.Vertex1 = BottomStartInner
            InnerFace.Vertex2 = TopStartInner
            InnerFace.Vertex3 = TopEndInner
            InnerFace.Normal = New Vector3D(0, 0, 0) - smallBoxGaps.VectorPerpendicular
            InnerFace.Source = CellOverlayColur

            Dim StartFace As BoundingQuad = New BoundingQuad
            StartFace.Vertex0 = BottomStartInner
            StartFace.Vertex1 = BottomStartOuter
            StartFace.Vertex2 = TopStartOuter
            StartFace.Vertex3 = TopStartInner
            StartFace.Normal = New Vector3D(0, 0, 0) - smallBoxGaps.VectorDirection
            StartFace.Source = CellOverlayColur

            ReturnColumn.Add(TopFace)
            ReturnColumn.Add(OuterFace)
            ReturnColumn.Add(EndFace)
            ReturnColumn.Add(InnerFace)
            ReturnColumn.Add(StartFace)
        End If

        Return ReturnColumn
    End Function

    ''' <summary>
    ''' Fills each non-Nothing quad that has a Source colour in its own GL_QUADS block, applying
    ''' Source at the quad's Weight as alpha and setting the quad's Normal before its four vertices.
    ''' When colorBorder is given, a second pass draws every non-Nothing quad as a GL_LINE_LOOP in
    ''' that colour at full alpha, including quads without a Source. Passing Nothing as the border
    ''' gives fills only.
    ''' </summary>
    Public Shared Sub DrawCellList(listColumncolorShade As List(Of BoundingQuad), colorBorder As Colour, Optional netconView As TransytNetconView = Nothing)

        For Each arrowhead As BoundingQuad In listColumncolorShade

            If arrowhead IsNot Nothing Then
                If arrowhead.Source IsNot Nothing Then

                    arrowhead.Source.ApplyGlColorWithAlpha(arrowhead.Weight)

                    OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                    OpenGL.GL.GLNormal3d(arrowhead.Normal.x, arrowhead.Normal.y, arrowhead.Normal.z)

                    OpenGL.GL.GLVertex3d(arrowhead.Vertex0.x, arrowhead.Vertex0.y, arrowhead.Vertex0.z)
                    OpenGL.GL.GLVertex3d(arrowhead.Vertex1.x, arrowhead.Vertex1.y, arrowhead.Vertex1.z)
                    OpenGL.GL.GLVertex3d(arrowhead.Vertex2.x, arrowhead.Vertex2.y, arrowhead.Vertex2.z)
                    OpenGL.GL.GLVertex3d(arrowhead.Vertex3.x, arrowhead.Vertex3.y, arrowhead.Vertex3.z)

                    OpenGL.GL.GLEnd()

                End If
            End If

        Next

        ' Outlines come after all fills, so each is drawn over the fills; the colour is set once
        ' for the whole pass.
        If colorBorder IsNot Nothing Then
            colorBorder.ApplyGlColorWithAlpha(1)
            For Each arrowhead As BoundingQuad In listColumncolorShade
                If arrowhead IsNot Nothing Then
                    OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
                    OpenGL.GL.GLNormal3d(arrowhead.Normal.x, arrowhead.Normal.y, arrowhead.Normal.z)

                    OpenGL.GL.GLVertex3d(arrowhead.Vertex0.x, arrowhead.Vertex0.y, arrowhead.Vertex0.z)
                    OpenGL.GL.GLVertex3d(arrowhead.Vertex1.x, arrowhead.Vertex1.y, arrowhead.Vertex1.z)
                    OpenGL.GL.GLVertex3d(arrowhead.Vertex2.x, arrowhead.Vertex2.y, arrowhead.Vertex2.z)
                    OpenGL.GL.GLVertex3d(arrowhead.Vertex3.x, arrowhead.Vertex3.y, arrowhead.Vertex3.z)

                    OpenGL.GL.GLEnd()
                End If

            Next
        End If

    End Sub



    ''' <summary>
    ''' Draws one triangle per shown flow value along a link when the CtmFlowArrows option is on,
    ''' sized by the value and pointing along the link. filterlEFTHANDLinks turns the arrows round:
    ''' direction and perpendicular are negated, values are read from the end of FlowData, and each
    ''' arrow sits at 0.25 of its slot instead of 0.75.
    ''' </summary>
    Public Shared Sub DrawLinkArrows(netconView As TransytNetconView, linknet As NetconLineSegment _
                        , Cell As FlowSample _
                        , ProportionCellMeasurementToShow As Double _
                        , ShowCellInOverLayCentralBand As Boolean _
                        , filterlEFTHANDLinks As Boolean)

        If netconView.GraphicsOptionsTransyt.CtmFlowArrows.Value = True Then


            Dim VectorOPlinksDirection As Vector3D = Nothing
            Dim VectorOPlinksPerpendicular As Vector3D = Nothing

            If filterlEFTHANDLinks = True Then
                VectorOPlinksDirection = New Vector3D(0, 0, 0) - linknet.VectorDirection
                VectorOPlinksPerpendicular = New Vector3D(0, 0, 0) - linknet.VectorPerpendicular
            Else
                VectorOPlinksDirection = linknet.VectorDirection
                VectorOPlinksPerpendicular = linknet.VectorPerpendicular
            End If

            Dim TheCellAccumulators As FlowSeries = Cell.FlowData
            ' All arrows on the link share one fill colour and a black outline. Both are blended
            ' with white when the segment's HasState check is true.
            Dim columnColour As Colour = New Colour(127, 255, 212)
            Dim columnColourBorder As Colour = New Colour(0, 0, 0)
            If linknet.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                columnColour = columnColour.BlendWithWhite()
                columnColourBorder = columnColourBorder.BlendWithWhite()
            End If
            Dim EndCellInputIndex As Integer = -1
            If TheCellAccumulators.Values.Count > 0 Then
                EndCellInputIndex = TheCellAccumulators.Values.Count - 1
            End If

            If EndCellInputIndex >= 0 Then

                Dim StartShowingFromCellInputIndex As Integer = -1
                Dim stopShowingAtCellInputIndex As Integer = -1
                Dim cellsToShowCount As Integer = -1

                ' Same window rule as the cell overlays. For example, 5 values without the central
                ' band and a proportion of 0.5 give start Ceiling(4 × 0.5) = 2 and stop 4, so 3
                ' arrows, each with a slot of 1/3.
                If ShowCellInOverLayCentralBand = False Then
                    StartShowingFromCellInputIndex = Math.Ceiling(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                    If StartShowingFromCellInputIndex < 0 Then
                        StartShowingFromCellInputIndex = 0
                    End If
                    stopShowingAtCellInputIndex = EndCellInputIndex
                    If stopShowingAtCellInputIndex < StartShowingFromCellInputIndex Then
                        stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                    End If

                    cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
                Else
                    StartShowingFromCellInputIndex = 0


                    stopShowingAtCellInputIndex = Math.Floor(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                    If stopShowingAtCellInputIndex < 0 Then
                        stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                    End If
                    cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
                End If

                Dim BoxToBoxGap As Double = 1 / cellsToShowCount

                Dim StartPositionFraction As Double = 0

                Dim Lanepolys As New List(Of BoundingTriangle)

                ' only draw the inputs we have decided to - based on the start and stop index and the proportion of cell to measurement
                For cellat As Integer = StartShowingFromCellInputIndex To stopShowingAtCellInputIndex

                    Dim CellValue As Double = -1
                    Dim pLocation As Vector3D = Nothing
                    Dim sampleZ As LineFrame = Nothing
                    If filterlEFTHANDLinks = False Then
                        CellValue = TheCellAccumulators.Values(cellat)
                        ' Each arrow sits at 75% of its slot: with four slots of 0.25, slot 1 puts
                        ' its arrow at 0.25 + 0.1875 = 0.4375. When the reversed branch is used it
                        ' sits at 25% instead. A Nothing frame leaves that slot without an arrow.
                        sampleZ = linknet.LineSegment.GetPositionAt(StartPositionFraction + BoxToBoxGap * 0.75, PositionMode.ExtendBoth)
                    Else
                        CellValue = TheCellAccumulators.Values(EndCellInputIndex - cellat)
                        sampleZ = linknet.LineSegment.GetPositionAt(StartPositionFraction + BoxToBoxGap * 0.25, PositionMode.ExtendBoth)
                    End If

                    If sampleZ Is Nothing = False Then
                        pLocation = sampleZ.Position
                        ' The final True is BuildArrow's compact flag, so these arrows use the
                        ' Flow scaler divided by 5, while BuildLinkArrow passes False and gets the
                        ' full size.
                        Lanepolys.Add(BuildArrow(netconView, VectorOPlinksDirection, VectorOPlinksPerpendicular, CellValue, pLocation, True))
                    End If

                    StartPositionFraction += BoxToBoxGap
                Next

                DrawArrowList(Lanepolys, columnColour, columnColourBorder)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Variant of DrawLinkArrows that never turns the arrows round. Values are read in FlowData
    ''' order, each arrow sits at the middle of its slot, and arrows are built by BuildLinkArrow at
    ''' the full scale along the link's own direction.
    ''' </summary>
    Public Shared Sub DrawLinkLaneArrows(netconView As TransytNetconView, linknet As NetconLineSegment _
                        , Cell As FlowSample _
                        , ProportionCellMeasurementToShow As Double _
                        , ShowCellInOverLayCentralBand As Boolean)

        If netconView.GraphicsOptionsTransyt.CtmFlowArrows.Value = True Then

            Dim TheCellAccumulators As FlowSeries = Cell.FlowData
            Dim columnColour As Colour = New Colour(127, 255, 212)
            Dim columnColourBorder As Colour = New Colour(0, 0, 0)
            If linknet.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                columnColour = columnColour.BlendWithWhite()
                columnColourBorder = columnColourBorder.BlendWithWhite()
            End If
            Dim EndCellInputIndex As Integer = -1
            If TheCellAccumulators.Values.Count > 0 Then
                EndCellInputIndex = TheCellAccumulators.Values.Count - 1
            End If

            If EndCellInputIndex >= 0 Then

                Dim StartShowingFromCellInputIndex As Integer = -1
                Dim stopShowingAtCellInputIndex As Integer = -1
                Dim cellsToShowCount As Integer = -1

                If ShowCellInOverLayCentralBand = False Then
                    StartShowingFromCellInputIndex = Math.Ceiling(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                    If StartShowingFromCellInputIndex < 0 Then
                        StartShowingFromCellInputIndex = 0
                    End If
                    stopShowingAtCellInputIndex = EndCellInputIndex
                    If stopShowingAtCellInputIndex < StartShowingFromCellInputIndex Then
                        stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                    End If

                    cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
                Else
                    StartShowingFromCellInputIndex = 0


                    stopShowingAtCellInputIndex = Math.Floor(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                    If stopShowingAtCellInputIndex < 0 Then
                        stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                    End If
                    cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
                End If

                Dim BoxToBoxGap As Double = 1 / cellsToShowCount

                Dim StartPositionFraction As Double = 0

                Dim Lanepolys As New List(Of BoundingTriangle)

                ' only draw the inputs we have decided to - based on the start and stop index and the proportion of cell to measurement
                For cellat As Integer = StartShowingFromCellInputIndex To stopShowingAtCellInputIndex

                    ' Slot middle: with four slots, slot 0 is at 0.125 and slot 3 at 0.875.
                    Dim CellValue As Double = TheCellAccumulators.Values(cellat)
                    ' evaluate horizontal position of fraction between start and stop points.
                    Dim pLocation As Vector3D = Nothing
                    If linknet.LineSegment.GetPositionAt((StartPositionFraction + BoxToBoxGap / 2), PositionMode.ExtendBoth) Is Nothing = False Then
                        pLocation = linknet.LineSegment.GetPositionAt((StartPositionFraction + BoxToBoxGap / 2), PositionMode.ExtendBoth).Position
                    End If

                    If pLocation Is Nothing = False Then
                        Lanepolys.Add(BuildLinkArrow(netconView, linknet, CellValue, pLocation))
                    End If
                    StartPositionFraction += BoxToBoxGap
                Next

                DrawArrowList(Lanepolys, columnColour, columnColourBorder)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Lane counterpart of DrawLinkLaneArrows for a NetconSegment. It samples with GetPointAt at
    ''' the middle of each slot and sizes the arrows with BuildLaneArrow.
    ''' </summary>
    Public Shared Sub DrawLaneSegmentArrows(netconView As TransytNetconView, linknet As NetconSegment _
                                 , Cell As FlowSample _
                                 , ProportionCellMeasurementToShow As Double _
                                 , ShowCellInOverLayCentralBand As Boolean)

        If netconView.GraphicsOptionsTransyt.CtmFlowArrows.Value = True Then

            Dim TheCellAccumulators As FlowSeries = Cell.FlowData
            Dim columnColour As Colour = New Colour(127, 255, 212)
            Dim columnColourBorder As Colour = New Colour(0, 0, 0)
            If linknet.HasState(Colour.ColourSpace.Gdi, Nothing) Then
                columnColour = columnColour.BlendWithWhite()
                columnColourBorder = columnColourBorder.BlendWithWhite()
            End If
            Dim EndCellInputIndex As Integer = -1
            If TheCellAccumulators.Values.Count > 0 Then
                EndCellInputIndex = TheCellAccumulators.Values.Count - 1
            End If

            If EndCellInputIndex >= 0 Then

                Dim StartShowingFromCellInputIndex As Integer = -1
                Dim stopShowingAtCellInputIndex As Integer = -1
                Dim cellsToShowCount As Integer = -1

                If ShowCellInOverLayCentralBand = False Then
                    StartShowingFromCellInputIndex = Math.Ceiling(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                    If StartShowingFromCellInputIndex < 0 Then
                        StartShowingFromCellInputIndex = 0
                    End If
                    stopShowingAtCellInputIndex = EndCellInputIndex
                    If stopShowingAtCellInputIndex < StartShowingFromCellInputIndex Then
                        stopShowingAtCellInputIndex = StartShowingFromCellInputIndex
                    End If

                    cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
                Else
                    StartShowingFromCellInputIndex = 0


                    stopShowingAtCellInputIndex = Math.Floor(EndCellInputIndex * (1 - ProportionCellMeasurementToShow))
                    If stopShowingAtCellInputIndex < 0 Then
                        stopShowingAtCellInputIndex = 0
                    End If
                    cellsToShowCount = stopShowingAtCellInputIndex - StartShowingFromCellInputIndex + 1
                End If

                Dim BoxToBoxGap As Double = 1 / cellsToShowCount

                Dim StartPositionFraction As Double = 0

                Dim Lanepolys As New List(Of BoundingTriangle)

                ' only draw the inputs we have decided to - based on the start and stop index and the proportion of cell to measurement
                For cellat As Integer = StartShowingFromCellInputIndex To stopShowingAtCellInputIndex

                    ' A Nothing sample leaves the slot empty; the advance below still moves on by
                    ' one slot.
                    Dim CellValue As Double = TheCellAccumulators.Values(cellat)
                    ' evaluate horizontal position of fraction between start and stop points.
                    Dim sample As LineFrame = linknet.LineSegment.GetPointAt(StartPositionFraction + (BoxToBoxGap / 2), PositionMode.ExtendBoth)
                    If sample Is Nothing = False Then
                        Dim pLocation As Vector3D = sample.Position
                        Lanepolys.Add(BuildLaneArrow(netconView, linknet, CellValue, pLocation))
                    End If
                    StartPositionFraction += BoxToBoxGap
                Next

                DrawArrowList(Lanepolys, columnColour, columnColourBorder)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds an arrowhead centred on p. Its size is s = value / 10 × the full Flow scale. The tip
    ''' is at p + direction × s/2, and the base corners are at p - direction × s/2 ± perpendicular ×
    ''' s. For a flow of 200 and a scaler of 100, s = 20: the tip lies 10 ahead of p, the base 10
    ''' behind, and the base is 40 wide. A zero value collapses the triangle to the point p.
    ''' </summary>
    Private Shared Function BuildLaneArrow(netconView As TransytNetconView, linknet As NetconSegment, SingleOverLaySpecificColumnCellProportion As Double, p As Vector3D) As BoundingTriangle

        Dim StandardOverLaysDeemed As Double = SingleOverLaySpecificColumnCellProportion / 10
        Dim MarginZero As Double = GetStyleScale(netconView, LinkDisplayMode.Flow, False)
        StandardOverLaysDeemed *= MarginZero
        Dim pointAsBase As Vector3D = p
        Dim VectorOP As Vector3D = pointAsBase + linknet.VectorDirection * StandardOverLaysDeemed / 2
        Dim VectorOPLatSkeweI As Vector3D = pointAsBase - linknet.VectorDirection * StandardOverLaysDeemed / 2 - linknet.VectorPerpendicular * StandardOverLaysDeemed
        Dim VectorOPLatSkewEr As Vector3D = pointAsBase - linknet.VectorDirection * StandardOverLaysDeemed / 2 + linknet.VectorPerpendicular * StandardOverLaysDeemed
        Dim NewPolyfeature2 As New BoundingTriangle With {
            .point0 = VectorOP,
            .point1 = VectorOPLatSkeweI,
            .point2 = VectorOPLatSkewEr}

        Return NewPolyfeature2
    End Function

    ''' <summary>
    ''' Same triangle as BuildLaneArrow, built from the link's own direction and perpendicular at
    ''' the full scale.
    ''' </summary>
    Private Shared Function BuildLinkArrow(netconView As TransytNetconView, linknet As NetconLineSegment, SingleOverLaySpecificColumnCellProportion As Double, p As Vector3D) As BoundingTriangle

        Return BuildArrow(netconView, linknet.VectorDirection, linknet.VectorPerpendicular, SingleOverLaySpecificColumnCellProportion, p, False)
    End Function

    ''' <summary>
    ''' General form of the arrowhead, with the axes supplied by the caller, so negated axes give an
    ''' arrow pointing back. The Boolean is passed to GetStyleScale as its compact flag; True
    ''' divides the Flow scale by 5, so the flow-200 example gives s = 4 instead of 20.
    ''' </summary>
    Private Shared Function BuildArrow(netconView As TransytNetconView, VectorOPlinksDirection As Vector3D, VectorOPlinksPerpendicular As Vector3D _
    , SingleOverLaySpecificColumnCellProportion As Double, p As Vector3D _
     , filterlEFTHANDLinks As Boolean) As BoundingTriangle

        Dim StandardOverLaysDeemed As Double = SingleOverLaySpecificColumnCellProportion / 10
        Dim MarginZero As Double = GetStyleScale(netconView, LinkDisplayMode.Flow, filterlEFTHANDLinks)
        StandardOverLaysDeemed *= MarginZero
        Dim pointAsBase As Vector3D = p
        Dim VectorOP As Vector3D = pointAsBase + VectorOPlinksDirection * StandardOverLaysDeemed / 2
        Dim VectorOPLatSkeweI As Vector3D = pointAsBase - VectorOPlinksDirection * StandardOverLaysDeemed / 2 - VectorOPlinksPerpendicular * StandardOverLaysDeemed
        Dim VectorOPLatSkewEr As Vector3D = pointAsBase - VectorOPlinksDirection * StandardOverLaysDeemed / 2 + VectorOPlinksPerpendicular * StandardOverLaysDeemed
        Dim NewPolyfeature2 As New BoundingTriangle With {
            .point0 = VectorOP,
            .point1 = VectorOPLatSkeweI,
            .point2 = VectorOPLatSkewEr
        }

        Return NewPolyfeature2
    End Function

    ''' <summary>
    ''' Fills every triangle in one GL_TRIANGLES block at alpha 0.8, then outlines each one in its
    ''' own GL_LINE_LOOP in Colour1 at full alpha. When AppState.ShowHiddenItems is True, the
    ''' outline colour is still applied but no outlines are drawn. An empty list opens and closes an
    ''' empty triangle block.
    ''' </summary>
    Private Shared Sub DrawArrowList(arrowheads As List(Of BoundingTriangle), Colour0 As Colour _
        , Colour1 As Colour)

        Colour0.ApplyGlColorWithAlpha(0.8)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
        For Each arrowhead As BoundingTriangle In arrowheads
            OpenGL.GL.GLVertex3d(arrowhead.point0.x, arrowhead.point0.y, arrowhead.point0.z)
            OpenGL.GL.GLVertex3d(arrowhead.point1.x, arrowhead.point1.y, arrowhead.point1.z)
            OpenGL.GL.GLVertex3d(arrowhead.point2.x, arrowhead.point2.y, arrowhead.point2.z)
        Next
        OpenGL.GL.GLEnd()

        Colour1.ApplyGlColorWithAlpha(1)
        If AppState.ShowHiddenItems = True Then Exit Sub

        For Each arrowhead As BoundingTriangle In arrowheads
            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
            OpenGL.GL.GLVertex3d(arrowhead.point0.x, arrowhead.point0.y, arrowhead.point0.z)
            OpenGL.GL.GLVertex3d(arrowhead.point1.x, arrowhead.point1.y, arrowhead.point1.z)
            OpenGL.GL.GLVertex3d(arrowhead.point2.x, arrowhead.point2.y, arrowhead.point2.z)
            OpenGL.GL.GLEnd()
        Next

    End Sub

    ''' <summary>
    ''' Marks the start vertex of a lane segment with a disc, but only when no segment precedes it,
    ''' the CtmSources option is on and the stream has no upstream streams. The disc is red when the
    ''' sample's SourceData is positive and green otherwise.
    ''' </summary>
    Public Shared Sub DrawLaneStartMarker(netconView As TransytNetconView, ViewObjectUpstreamTraffixStream As ViewObjectTrafficStream _
                                 , linknet As NetconSegment _
                                 , Cell As FlowSample)
        If linknet.StartBend.StartSegment Is Nothing And netconView.GraphicsOptionsTransyt.CtmSources.Value And ViewObjectUpstreamTraffixStream.Upstreams.Count = 0 Then
            Dim columnColour As Colour = Nothing

            If Cell.SourceData > 0 Then
                columnColour = New Colour(255, 0, 0)
            Else
                columnColour = New Colour(0, 255, 0)
            End If

            If linknet.HasState(Colour.ColourSpace.Gdi, Nothing) = True Then
                columnColour = columnColour.BlendWithWhite()
            End If

            ' Low alpha of 0.2, so the disc shows as a faint tint over whatever lies beneath; the
            ' two 10s are passed to DrawDiscWithOutline unchanged.
            columnColour.ApplyGlColorWithAlpha(0.2)
            BendArrowRenderer.DrawDiscWithOutline(linknet.VertexStart, 10, 10)
        End If

    End Sub

    ''' <summary>
    ''' Same marker for a link; the upstream test uses Link.UpstreamLinks instead of the stream's
    ''' Upstreams.
    ''' </summary>
    Public Shared Sub DrawLinkStartMarker(netconView As TransytNetconView, Link As ViewObjectLink _
                                 , linknet As NetconLineSegment _
                                 , Cell As FlowSample)

        If linknet.StartBend.StartSegment Is Nothing And netconView.GraphicsOptionsTransyt.CtmSources.Value And Link.UpstreamLinks.Count = 0 Then
            Dim columnColour As Colour = Nothing

            If Cell.SourceData > 0 Then
                columnColour = New Colour(255, 0, 0)
            Else
                columnColour = New Colour(0, 255, 0)
            End If

            If linknet.HasState(Colour.ColourSpace.Gdi, Nothing) = True Then
                columnColour = columnColour.BlendWithWhite()
            End If

            columnColour.ApplyGlColorWithAlpha(0.2)
            BendArrowRenderer.DrawDiscWithOutline(linknet.VertexStart, 10, 10)
        End If

    End Sub

    ''' <summary>
    ''' Returns the colour for a model object's overlay box under the OverlayBoxBinding option, or
    ''' Nothing when that option is None. It first reads the object's traffic model and its results
    ''' for the current time segment. For a Link or TrafficStream that means all of them; for a
    ''' PedestrianCrossing only the model of its first side. It then picks the colour by overlay
    ''' type and rebuilds it with the alpha from OverlayBoxAlpha or from the matched band.
    ''' </summary>
    Public Shared Function GetOverlayColour(netconView As TransytNetconView, modelObject As IModelObject) As Colour

        Dim PrinciplayMetaTraffixModel As MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive
        Dim FlowEmissionManner0 As TrafficModelType
        Dim Cellproperty00 As Double
        Dim Cellproperty11 As Double
        Dim Cellproperty22 As Double
        Dim Cellproperty33 As Double
        Dim Cellproperty44 As Double
        Dim Cellproperty55 As Double
        Dim Cellproperty66 As Double
        Dim Cellproperty7 As Boolean
        Dim CellPropertyLoS As String

        Dim SelectedOverLayOptions As OverlayBoxType = netconView.GraphicsOptionsTransyt.OverlayBoxBinding.Value
        If SelectedOverLayOptions = OverlayBoxType.None Then
            Return Nothing
        End If

        ' Every result read uses the current time segment, so changing the segment changes the
        ' colours on the next draw.
        Dim SelectedTimeSeg As Integer = netconView.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment
        ' These defaults hold when no case changes them. For example, FlowConsistency on an object
        ' that is not connectable, or TrafficModel with an unlisted model, gives black at the
        ' file's box alpha.
        Dim colorvalue As Colour = New Colour(Color.Black)
        Dim boxAlpha As Double = netconView.GraphicsOptionsFileTransyt.OverlayBoxAlpha.Value

        If TypeOf modelObject Is Link Then
            Dim ViewObjectUpstreamLink As Link = modelObject
            PrinciplayMetaTraffixModel = ViewObjectUpstreamLink.Modelling.TrafficModelActive.Value
            FlowEmissionManner0 = ViewObjectUpstreamLink.Modelling.TrafficModel.Value
            Cellproperty00 = ViewObjectUpstreamLink.GetResult(SelectedTimeSeg).VehicleSummary.DegreeOfSaturation.Value
            Cellproperty11 = ViewObjectUpstreamLink.GetResult(SelectedTimeSeg).VehicleSummary.PracticalReserveCapacity.Value
            Cellproperty22 = ViewObjectUpstreamLink.GetResult(SelectedTimeSeg).VehicleSummary.MeanDelayPerPCU.Value.second
            Cellproperty33 = ViewObjectUpstreamLink.GetResult(SelectedTimeSeg).StopsAndDelays.MeanStopsPerPCU.Value
            Cellproperty44 = ViewObjectUpstreamLink.GetResult(SelectedTimeSeg).JourneyTimes.MeanJourneySpeed.Value.kph
            Cellproperty55 = ViewObjectUpstreamLink.GetResult(SelectedTimeSeg).VehicleSummary.UtilisedStorage.Value
            ' True for a link that is not signal controlled; OptimisationLevel then shows white
            ' whatever the level.
            Cellproperty7 = Not ViewObjectUpstreamLink.IsSignalControlled.Value
            ' The optimisation level is read only when the link names a controller stream that its
            ' grandparent can find and the name is not empty. Otherwise it is 0, which
            ' OptimisationLevel shows as white.
            If ViewObjectUpstreamLink.Signals.ControllerStream IsNot Nothing AndAlso ViewObjectUpstreamLink.Parent.Parent.GetControllerStream(ViewObjectUpstreamLink.Signals.ControllerStream.Value) IsNot Nothing AndAlso ViewObjectUpstreamLink.Signals.ControllerStream.Value <> "" Then
                Cellproperty66 = ViewObjectUpstreamLink.Parent.Parent.GetControllerStream(ViewObjectUpstreamLink.Signals.ControllerStream.Value).Optimisation.OptimisationLevel.Value
            Else
                Cellproperty66 = 0
            End If
            CellPropertyLoS = ViewObjectUpstreamLink.GetResult(SelectedTimeSeg).StopsAndDelays.SignalledLoS.Value

        ElseIf TypeOf modelObject Is TrafficStream Then
            Dim ViewObjectUpstreamTraficStream As TrafficStream = modelObject
            PrinciplayMetaTraffixModel = ViewObjectUpstreamTraficStream.Modelling.TrafficModelActive.Value
            FlowEmissionManner0 = ViewObjectUpstreamTraficStream.Modelling.TrafficModel.Value
            Cellproperty00 = ViewObjectUpstreamTraficStream.GetResultAt(SelectedTimeSeg).VehicleSummary.DegreeOfSaturation.Value
            Cellproperty11 = ViewObjectUpstreamTraficStream.GetResultAt(SelectedTimeSeg).VehicleSummary.PracticalReserveCapacity.Value
            Cellproperty22 = ViewObjectUpstreamTraficStream.GetResultAt(SelectedTimeSeg).VehicleSummary.MeanDelayPerPCU.Value.second
            Cellproperty33 = ViewObjectUpstreamTraficStream.GetResultAt(SelectedTimeSeg).StopsAndDelays.MeanStopsPerPCU.Value
            Cellproperty44 = ViewObjectUpstreamTraficStream.GetResultAt(SelectedTimeSeg).JourneyTimes.MeanJourneySpeed.Value.kph
            Cellproperty55 = ViewObjectUpstreamTraficStream.GetResultAt(SelectedTimeSeg).VehicleSummary.UtilisedStorage.Value
            Cellproperty7 = Not ViewObjectUpstreamTraficStream.IsSignalControlled.Value
            ' For a stream the controller is looked up four parents up, before the empty-name
            ' test, and the result is checked afterwards.
            Dim Projector_ControllerStream As ControllerStream = ViewObjectUpstreamTraficStream.Parent.Parent.Parent.Parent.GetControllerStream(ViewObjectUpstreamTraficStream.Signals.ControllerStream.Value)
            If Projector_ControllerStream IsNot Nothing AndAlso ViewObjectUpstreamTraficStream.Signals.ControllerStream.Value <> "" Then
                Cellproperty66 = Projector_ControllerStream.Optimisation.OptimisationLevel.Value
            Else
                Cellproperty66 = 0
            End If
            CellPropertyLoS = ViewObjectUpstreamTraficStream.GetResultAt(SelectedTimeSeg).StopsAndDelays.SignalledLoS.Value

        ElseIf TypeOf modelObject Is PedestrianCrossing Then
            ' For a PedestrianCrossing the numeric properties stay at 0 and the LoS string stays
            ' Nothing. The banded types therefore look up the band for 0, and LevelOfService and
            ' OptimisationLevel give white.
            Dim PedestrianCrosserStream As PedestrianCrossing = modelObject
            PrinciplayMetaTraffixModel = PedestrianCrosserStream.Sides.First.Modelling.TrafficModelActive.Value

            FlowEmissionManner0 = PedestrianCrosserStream.Sides.First.Modelling.TrafficModel.Value
        End If


        Select Case SelectedOverLayOptions

            Case OverlayBoxType.ErrorOverlay
                ' The colour comes from the severity of the validator's issue for this exact
                ' object; the final line then applies the box alpha.
                Dim verityIssue As FileValidatorIssue = netconView.DataFile.Validator.GetIssue(modelObject)
                Dim Valid As ViewMode = ViewMode.NoIssue
                ' With no issue the severity stays ViewMode.NoIssue.
                If Not verityIssue Is Nothing Then Valid = verityIssue.SeverityValue
                colorvalue = FileValidator.GetSeverityStyle(Valid)

            Case OverlayBoxType.FlowConsistency
                ' Only connectable objects are classified, for the current time segment; any other
                ' object keeps the default black.
                Dim viw As IisConnectableObject = TryCast(modelObject, IisConnectableObject)
                If viw IsNot Nothing Then
                    colorvalue = FileValidator.GetSeverityStyle(FlowClassifier.ClassifyLinkFlow(viw, netconView.DataFile.TimeSegmentManager.CurrentTimeSegment))
                End If

            Case OverlayBoxType.ValueComparison
                Dim columnColour As Colour = Nothing

                ' ValueComparison reads the value that the FlowVariable XPath names on the object.
                ' Paths starting with "Lanes/" are treated as missing. A missing value, or one
                ' whose schema has neither NumberMaxPresent nor Result, shows the Error2 severity
                ' style.
                Dim ident3 As String = netconView.GraphicsOptionsTransyt.FlowVariable
                Dim Fooxdatamodelbar As IXmlTextSerializable = UtilDataModelXPathHelper.SelectValue(modelObject, ident3)
                If ident3.StartsWith("Lanes/") = True Then Fooxdatamodelbar = Nothing
                If Fooxdatamodelbar Is Nothing Then
                    columnColour = FileValidator.GetSeverityStyle(ViewMode.Error2)
                ElseIf Fooxdatamodelbar.Schema.NumberMaxPresent = False And Fooxdatamodelbar.Schema.Result = False Then
                    columnColour = FileValidator.GetSeverityStyle(ViewMode.Error2)
                Else
                    ' A usable value's path is rewritten for the current time segment, or kept as
                    ' it is when that gives Nothing, and then selected again from the whole data
                    ' file. This case returns directly, so the box alpha at the end is not
                    ' applied. If the second selection finds nothing, the result is Nothing.
                    Dim StreamIndex As String = UtilDataModelXPathHelper.GetXPath(Fooxdatamodelbar)
                    Dim timeSegmentPath As String = netconView.DataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(StreamIndex)
                    If timeSegmentPath Is Nothing Then timeSegmentPath = StreamIndex
                    Fooxdatamodelbar = UtilDataModelXPathHelper.SelectValue(netconView.DataFile.Data, timeSegmentPath)
                    If Fooxdatamodelbar IsNot Nothing Then
                        columnColour = GetValueColour(netconView, UtilDataModelIO.GetDouble(Fooxdatamodelbar))
                    End If
                End If
                Return columnColour

            ' CTM links modelled as a flare get their own colour, and CPDM uses the CPDM flare
            ' colour setting in every case. Any other model value keeps black.
            Case OverlayBoxType.TrafficModel
                Select Case PrinciplayMetaTraffixModel

                    Case MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.PDM
                        colorvalue = netconView.GraphicsOptionsTransyt.TrafficModelColourPDM
                    Case MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
                        If FlowEmissionManner0 = TrafficModelType.Flare Then

                            colorvalue = netconView.GraphicsOptionsTransyt.TrafficModelColourCTMFlare
                        Else
                            colorvalue = netconView.GraphicsOptionsTransyt.TrafficModelColourCTM
                        End If
                    Case MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CPDM
                        colorvalue = netconView.GraphicsOptionsTransyt.TrafficModelColourCPDMFlare

                End Select


            ' Each banded type asks CellOverlayColours.FindBand for the band holding its metric.
            ' The band supplies both the colour and the alpha, which replaces OverlayBoxAlpha.
            Case OverlayBoxType.Dos
                Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.Dos, Cellproperty00)
                colorvalue = x.Colour
                boxAlpha = x.Alpha
            Case OverlayBoxType.Prc
                Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.Prc, Cellproperty11)
                colorvalue = x.Colour
                boxAlpha = x.Alpha
            ' Delay is passed in seconds and journey speed in kph, as read above, so band limits
            ' for these types are in those units.
            Case OverlayBoxType.MeanDelay
                Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.MeanDelay, Cellproperty22)
                colorvalue = x.Colour
                boxAlpha = x.Alpha
            Case OverlayBoxType.MeanStops
                Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.MeanStops, Cellproperty33)
                colorvalue = x.Colour
                boxAlpha = x.Alpha
            Case OverlayBoxType.JourneySpeed
                Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.JourneySpeed, Cellproperty44)
                colorvalue = x.Colour
                boxAlpha = x.Alpha
            Case OverlayBoxType.UtilisedStorage
                Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.UtilisedStorage, Cellproperty55)
                colorvalue = x.Colour
                boxAlpha = x.Alpha
            ' A level of 0, which is also what a missing controller stream gives, shows white at
            ' the box alpha. Not being signal controlled then forces white as well, keeping the
            ' band's alpha if a band was found.
            Case OverlayBoxType.OptimisationLevel
                If Cellproperty66 <> 0 Then
                    Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.OptimisationLevel, Cellproperty66)
                    colorvalue = x.Colour
                    boxAlpha = x.Alpha
                Else
                    colorvalue = New Colour(Color.White)
                End If

                If Cellproperty7 Then
                    colorvalue = New Colour(Color.White)
                End If
            Case OverlayBoxType.LevelOfService


                ' The band is keyed by the character code of the LoS string's first character, as
                ' Asc returns it. A Nothing or empty string gives white.
                If String.IsNullOrEmpty(CellPropertyLoS) Then
                    colorvalue = New Colour(Color.White)
                Else

                    Dim x As IStyledLabel = netconView.CellOverlayColours.FindBand(OverlayBoxType.LevelOfService, Asc(CellPropertyLoS))
                    colorvalue = x.Colour
                    boxAlpha = x.Alpha
                End If
            Case OverlayBoxType.None
                Return Nothing
            Case Else
                Throw New System.NotImplementedException("Unknown overlay type!")
        End Select

        ' The chosen colour's GDI channels are kept and its alpha is replaced by boxAlpha × 255,
        ' so an alpha setting of 0.5 gives 127.5.
        Return New Colour(colorvalue.RedGdi, colorvalue.GreenGdi, colorvalue.BlueGdi, boxAlpha * 255)

    End Function

    ''' <summary>
    ''' Maps a value onto the MinFlow to MaxFlow range and uses the result only as alpha over
    ''' OverlayBoxRootColour: (value - min) / range, raised to OverlayBoxPowScaler. With min 0, max
    ''' 1000, value 250 and power 2 the alpha is 0.0625 × 255, about 15.9. When max equals min,
    ''' every value gets 0.5, about half alpha.
    ''' </summary>
    Private Shared Function GetValueColour(netconView As TransytNetconView, value As Double) As Colour
        Dim valueRange As Double = netconView.GraphicsOptionsTransyt.MaxFlow - netconView.GraphicsOptionsTransyt.MinFlow
        Dim rootColour As Colour = netconView.GraphicsOptionsFileTransyt.OverlayBoxRootColour.Value
        If valueRange = 0 Then
            value = 0.5
        Else
            value = (value - netconView.GraphicsOptionsTransyt.MinFlow) / valueRange
            value = Math.Pow(value, netconView.GraphicsOptionsFileTransyt.OverlayBoxPowScaler.Value)
        End If
        Return New Colour(rootColour.RedGdi, rootColour.GreenGdi, rootColour.BlueGdi, value * 255)
    End Function

    ''' <summary>
    ''' Chooses between the single entering-flow entry and the achieved flows by path. The single
    ''' entry is used only when path segment results are not calculated, the colour scheme is
    ''' Option2, the filter options are not visible and the label mode is Option0. Any other
    ''' combination goes to GetPathFlowEntries.
    ''' </summary>
    Public Shared Function GetFlowEntries(netconView As TransytNetconView, trafficstreamItem As TrafficstreamDiagramItem) As SortedDictionary(Of String, FlowEntry)

        Dim FlowFromUpstream As Boolean = False
        If netconView.DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value = False AndAlso netconView.GraphicsOptionsTransyt.Options.ColorScheme = DisplayOptions.ColorSchemeKind.Option2 AndAlso netconView.GraphicsOptionsTransyt.Options.IsVisible = False AndAlso netconView.GraphicsOptionsTransyt.Options.LabelMode = DisplayOptions.LabelModeKind.Option0 Then
            FlowFromUpstream = True
        End If

        If FlowFromUpstream = True Then
            ' Under Option2 both routes put everything under the empty key in yellow, so switching
            ' route changes only the number, not the colour.
            Return GetSingleFlowEntry(netconView, trafficstreamItem)

        Else
            Return GetPathFlowEntries(netconView, trafficstreamItem)
        End If

    End Function

    ''' <summary>
    ''' ArrowStyle picks where the flow labels come from. Option1 gives raw demand by path, Option2
    ''' demand by path scaled to the entering flow, and Option3 GetFlowEntries. Option4 gives the
    ''' combination described below. Any other style returns Nothing, which DrawFlowLabels treats as
    ''' nothing to draw.
    ''' </summary>
    Public Shared Function GetFlowEntriesByMode(netconView As TransytNetconView, trafficstreamItem As TrafficstreamDiagramItem) As SortedDictionary(Of String, FlowEntry)

        If netconView.GraphicsOptionsTransyt.ArrowStyle = ViewSettings.ArrowStyleKind.Option1 Then
            Return GetFlowEntriesByPath(netconView, trafficstreamItem, False)
        ElseIf netconView.GraphicsOptionsTransyt.ArrowStyle = ViewSettings.ArrowStyleKind.Option2 Then
            Return GetFlowEntriesByPath(netconView, trafficstreamItem, True)
        ElseIf netconView.GraphicsOptionsTransyt.ArrowStyle = ViewSettings.ArrowStyleKind.Option3 Then
            Return GetFlowEntries(netconView, trafficstreamItem)
        ElseIf netconView.GraphicsOptionsTransyt.ArrowStyle = ViewSettings.ArrowStyleKind.Option4 Then

            ' Only keys found in both parts are kept. The colour comes from the path part, and the
            ' flows are merged with UnitFlowPCU.Add.
            Dim FirstPart As SortedDictionary(Of String, FlowEntry) = GetFlowEntriesByPath(netconView, trafficstreamItem, True)
            Dim SecondPart As SortedDictionary(Of String, FlowEntry) = GetFlowEntries(netconView, trafficstreamItem)
            Dim combinedEntries As New SortedDictionary(Of String, FlowEntry)
            ' For example, if FirstPart has keys A and B and SecondPart has A and C, only A is
            ' kept, with FirstPart's colour and the sum of the two A flows.
            For Each flowKey As String In FirstPart.Keys
                Dim firstEntry As FlowEntry = FirstPart(flowKey)
                If SecondPart.ContainsKey(flowKey) = True Then
                    Dim secondEntry As FlowEntry = SecondPart(flowKey)
                    combinedEntries.Add(flowKey, New FlowEntry With {.Colour = firstEntry.Colour, .Flow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(firstEntry.Flow, secondEntry.Flow)})
                End If
            Next

            Return combinedEntries
        Else
            Return Nothing

        End If


    End Function

    ''' <summary>
    ''' Demand by path: every shown path through the stream adds its calculated flow for the
    ''' current time segment to its entry. Scaled entries are scaled together so that they add up
    ''' to the flow entering the stream.
    ''' </summary>
    Public Shared Function GetFlowEntriesByPath(netconView As TransytNetconView, trafficstreamItem As TrafficstreamDiagramItem, scaled As Boolean) As SortedDictionary(Of String, FlowEntry)

        Dim currentTimeSegment As Integer = netconView.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment
        Dim entries As New SortedDictionary(Of String, FlowEntry)
        For Each shownPath As OverlayPath In GetOverlayPaths(netconView, trafficstreamItem)
            For Each flowAndResult As IFlowAndResult In shownPath.Path.FlowsAndResults
                ' Only results for the current time segment count. Every FlowsAndResults entry
                ' that matches adds its CalculatedTotalFlowPCU, so a path with several matching
                ' entries adds them all.
                If flowAndResult.AttTimesegment.Value = currentTimeSegment Then
                    AddPathFlow(netconView, entries, shownPath, flowAndResult.CalculatedTotalFlowPCU.Value)
                End If
            Next
        Next

        ' For example, entries of 300 and 100 PCU/h total 400; with 200 PCU/h entering the stream,
        ' each is multiplied by 0.5, giving 150 and 50. A zero total leaves the entries unscaled,
        ' so there is no division by zero.
        If scaled Then
            Dim total As Double = entries.Values.Sum(Function(entry) entry.Flow.hour)
            Dim enteringFlow As FrameworkModelUnits.Flow.UnitFlowPCU = trafficstreamItem.xDataNodeItemTrafficstream.GetResultAt(currentTimeSegment).FlowsAndSignals.CalculatedFlowEnteringLTS.Value
            If total > 0 Then
                For Each entry As FlowEntry In entries.Values
                    ' The loop reassigns Flow on the dictionary's own entry objects, so the
                    ' dictionary returned holds the scaled values.
                    entry.Flow = entry.Flow * (enteringFlow.hour / total)
                Next
            End If
        End If

        Return entries

    End Function

    ''' <summary>
    ''' Achieved flow by path: the flow entering each of the stream's path segments in the current
    ''' time segment goes to the entry of the shown path the segment was built for. Path segments
    ''' exist only while path segment results are calculated.
    ''' </summary>
    Public Shared Function GetPathFlowEntries(netconView As TransytNetconView, trafficstreamItem As TrafficstreamDiagramItem) As SortedDictionary(Of String, FlowEntry)

        Dim currentTimeSegment As Integer = netconView.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment
        Dim entries As New SortedDictionary(Of String, FlowEntry)
        ' The stream's path segments are scanned in full for every shown path and every vehicle
        ' type, matching by UniqueID.
        Dim segments = trafficstreamItem.xDataNodeItemTrafficstream.PathSegments.PathSegments
        For Each shownPath As OverlayPath In GetOverlayPaths(netconView, trafficstreamItem)
            Dim pathId As String = DirectCast(shownPath.Path, IUniquelyIdentified).UniqueID.Value
            For Each vehicleKind As TRANSYTDataModel.Utilities.VehicleType In App.TransytHelpers.VehicleTypeHelper.AllVehicleTypes()
                ' A segment's ID is the path ID prefixed by the vehicle type, so a path can pick
                ' up a segment for each vehicle type. All of their entering flows add into the
                ' same entry for that path.
                Dim segmentId As String = App.TransytHelpers.VehicleTypeHelper.PrefixWithVehicleType(pathId, vehicleKind)
                For Each segment As PathSegmentsPathSegment In segments
                    If segment.UniqueID.Value = segmentId Then
                        AddPathFlow(netconView, entries, shownPath, segment.GetResult(currentTimeSegment).FlowsAndSignals.CalculatedFlowEnteringLTS.Value)
                    End If
                Next
            Next
        Next

        Return entries

    End Function

    ''' <summary>
    ''' The paths of the shown matrices (local, or wide area in the wide-area view mode) that pass
    ''' through the stream. With filters on, only the chosen matrix and the chosen from and to
    ''' locations count; an empty choice counts as all.
    ''' </summary>
    Private Shared Function GetOverlayPaths(netconView As TransytNetconView, trafficstreamItem As TrafficstreamDiagramItem) As List(Of OverlayPath)

        Dim options As DisplayOptions = netconView.GraphicsOptionsTransyt.Options
        Dim network = netconView.DataFileTransyt.TransytData.Network
        ' The ID is trimmed and lower-cased, so the comparison with path items below ignores case
        ' and surrounding spaces.
        Dim streamId As String = trafficstreamItem.xDataNodeItemTrafficstream.DisplayID.ToString().Trim().ToLower()

        Dim matrices As New List(Of Tuple(Of String, List(Of String), IEnumerable(Of IAssignmentPath)))
        ' ViewMode Option1 takes paths from the assignment matrices, and any other mode takes them
        ' from the OD matrices. Either way each matrix becomes a tuple of its ID, its location IDs
        ' in list order, and its paths.
        If options.ViewMode = DisplayOptions.ViewModeKind.Option1 Then
            For Each matrix As AssignmentMatrix In network.AssignmentMatrices.AssignmentMatrixs
                matrices.Add(Tuple.Create(matrix.UniqueID.Value, matrix.Locations.Locations.Select(Function(location) location.UniqueID.Value).ToList(), matrix.Paths.Paths.Cast(Of IAssignmentPath)()))
            Next
        Else
            For Each matrix As ODMatrix In network.ODMatrices.ODMatrixs
                matrices.Add(Tuple.Create(DirectCast(matrix, IUniquelyIdentified).UniqueID.Value, matrix.Locations.Locations.Select(Function(location) location.UniqueID.Value).ToList(), matrix.Paths.Paths.Cast(Of IAssignmentPath)()))
            Next
        End If

        Dim shownPaths As New List(Of OverlayPath)
        For Each matrix In matrices
            ' The three filters apply only while options.IsVisible is True, and an empty filter
            ' text lets everything through.
            If options.IsVisible AndAlso Not String.IsNullOrEmpty(options.PrimaryText) AndAlso matrix.Item1 <> options.PrimaryText Then Continue For
            For Each path As IAssignmentPath In matrix.Item3
                If options.IsVisible AndAlso Not String.IsNullOrEmpty(options.SecondaryText) AndAlso path.FromLocation.Value <> options.SecondaryText Then Continue For
                If options.IsVisible AndAlso Not String.IsNullOrEmpty(options.TertiaryText) AndAlso path.ToLocation.Value <> options.TertiaryText Then Continue For
                ' A path counts when any comma-separated item, trimmed and lower-cased, equals the
                ' stream ID. Any stops at the first match, so a path is added once however often
                ' the stream appears in it.
                If path.PathItems.ValueCsv.Any(Function(item) item.Trim().ToLower() = streamId) Then
                    shownPaths.Add(New OverlayPath With {.MatrixId = matrix.Item1, .LocationIds = matrix.Item2, .Path = path})
                End If
            Next
        Next
        Return shownPaths

    End Function

    ''' <summary>
    ''' Adds the flow to the entry the colour scheme gives the path: its origin (Option0), its
    ''' destination (Option1) or the single yellow entry (Option2). A location keeps the colour of
    ''' its place in its matrix.
    ''' </summary>
    Private Shared Sub AddPathFlow(netconView As TransytNetconView, entries As SortedDictionary(Of String, FlowEntry), shownPath As OverlayPath, flow As FrameworkModelUnits.Flow.UnitFlowPCU)

        ' Under scheme Option2 the key stays empty and the colour yellow, so every shown path adds
        ' into one entry.
        Dim key As String = ""
        Dim entryColour As New Colour(Color.Yellow)
        Dim colorScheme As DisplayOptions.ColorSchemeKind = netconView.GraphicsOptionsTransyt.Options.ColorScheme
        If colorScheme <> DisplayOptions.ColorSchemeKind.Option2 Then
            Dim locationId As String = If(colorScheme = DisplayOptions.ColorSchemeKind.Option0, shownPath.Path.FromLocation.Value, shownPath.Path.ToLocation.Value)
            ' The key joins matrix and location with a colon, so the same location ID in two
            ' matrices gives two separate entries.
            key = shownPath.MatrixId & ":" & locationId
            ' A location missing from its matrix's list gives IndexOf -1, which Math.Max raises to
            ' 0, the first colour. The index wraps round the 13 colours: the 15th location (index
            ' 14) gets index 1, red, the same as the 2nd.
            Dim locationIndex As Integer = Math.Max(shownPath.LocationIds.IndexOf(locationId), 0)
            entryColour = New Colour(LocationColours(locationIndex Mod LocationColours.Length))
        End If

        If Not entries.ContainsKey(key) Then
            entries.Add(key, New FlowEntry With {.Colour = entryColour})
        End If
        ' A new entry starts at zero flow, so its first addition leaves just this path's flow;
        ' later paths with the same key add on.
        entries(key).Flow = entries(key).Flow + flow

    End Sub

    ''' <summary>
    ''' Palette for location entries, indexed by a location's position in its matrix and wrapped
    ''' with Mod. Changing its length or order changes the colour of every location.
    ''' </summary>
    Private Shared ReadOnly LocationColours As Color() = {Color.Blue, Color.Red, Color.FromArgb(0, 255, 0), Color.Yellow, Color.Cyan, Color.Magenta, Color.Green, Color.Orange, Color.Brown, Color.BlueViolet, Color.YellowGreen, Color.CornflowerBlue, Color.Tan}

    ''' <summary>
    ''' Returns one yellow entry under the empty key, holding the stream's calculated entering flow
    ''' for the current time segment. This matches the key and colour AddPathFlow uses under scheme
    ''' Option2.
    ''' </summary>
    Public Shared Function GetSingleFlowEntry(netconView As TransytNetconView, trafficstreamItem As TrafficstreamDiagramItem) As SortedDictionary(Of String, FlowEntry)

        Dim currentTimeSegment As Integer = netconView.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment
        Dim NewSortedLists As New SortedDictionary(Of String, FlowEntry)
        Dim enteringFlow As FrameworkModelUnits.Flow.UnitFlowPCU = trafficstreamItem.xDataNodeItemTrafficstream.GetResultAt(currentTimeSegment).FlowsAndSignals.CalculatedFlowEnteringLTS.Value
        NewSortedLists.Add("", New FlowEntry With {.Colour = New Colour(Color.Yellow), .Flow = enteringFlow})

        Return NewSortedLists

    End Function

    ''' <summary>
    ''' Draws a stack of coloured boxes, each with its rounded flow number, at the far end of a
    ''' link, from the entries GetFlowEntriesByMode returns. Each box is a band one arm width wide
    ''' starting at the lane's cached distance across the arm; it is filled and outlined in black. A
    ''' second single-colour quad over the same range then anchors the rotated text.
    ''' </summary>
    Public Shared Sub DrawFlowLabels(netconView As TransytNetconView _
                                 , laneDisplay As LaneDiagramObject _
                                 , linknet As NetconLineSegment _
                                 , viewWorld As NetconDataBase)

        Dim streamItem As TrafficstreamDiagramItem = laneDisplay.ParentTrafficstream.Trafficstream
        Dim TheDigitsDictionary As SortedDictionary(Of String, FlowEntry) = GetFlowEntriesByMode(netconView, streamItem)

        If TheDigitsDictionary Is Nothing = False Then

            Dim TheHourlyFlows As New List(Of FlowEntry)

            For Each listHereWelook As FlowEntry In TheDigitsDictionary.Values
                ' Each entry becomes a per-lane flow: the hourly flow divided by the stream's lane
                ' count, rounded half away from zero. For 2 lanes, 250 PCU/h gives 125 and 251
                ' gives 125.5, which rounds to 126. Entries that round to 0 get no label. The
                ' entries' own Flow values are overwritten.
                listHereWelook.Flow = New FrameworkModelUnits.Flow.UnitFlowPCU(Math.Round(listHereWelook.Flow.hour / streamItem.lanes.Count, 0, MidpointRounding.AwayFromZero), Kind.Hours)
                If listHereWelook.Flow.hour > 0 Then
                    TheHourlyFlows.Add(listHereWelook)
                End If
            Next

            ' Each label takes 8 graphics units of the link, and when the labels would need more
            ' than the whole link they share it equally. On a 40-unit link one label is 0.2 high,
            ' but 6 labels would need 1.2, so each gets 1/6.
            Dim HeightofCellMeasHeight As Double = 8 / linknet.ParentLine.Line.GraphicalLength
            If HeightofCellMeasHeight * TheHourlyFlows.Count > 1 Then
                HeightofCellMeasHeight = 1 / TheHourlyFlows.Count
            End If


            Dim sizeOfBoxScaleToMax As Double = HeightofCellMeasHeight * linknet.ParentLine.Line.GraphicalLength
            ' Labels stack down from the far end: the first spans 1 - h to 1, and each later one
            ' moves down by h at the bottom of the loop.
            Dim ProportionCellMeasurementToShow As Double = 1 - HeightofCellMeasHeight
            ' Index 0 for left-hand driving and 1 otherwise, passed as the side argument to
            ' GetCachedDistance.
            Dim IDX_LINK As Integer = IIf(netconView.DataFileTransyt.TransytData.FileDescription.DrivingSide.Value = DrivingSideSetting.DrivingSide.Left, 0, 1)
            For Each CellDriver As FlowEntry In TheHourlyFlows
                ' This is ten times the arm width. With BuildLinkCellQuads' 0.1 factor, the
                ' (-offset, offset) pair gives a band running from the cached distance out by
                ' exactly one arm width, so an arm width of 3 gives a band 3 wide.
                Dim CellTextOffset As Double = netconView.DataFileTransyt.TransytData.Netcon.Settings.Arms.ArmWidth.Value * 10
                Dim tUniqueLinkId As Double = streamItem.ParentArm.GetCachedDistance(laneDisplay.DiagramObject.XDataNodeItem, IDX_LINK)
                Dim CommentText As Double = CellDriver.Flow.hour

                Dim Lanepolys As New List(Of BoundingQuad)
                Lanepolys.AddRange(BuildLinkCellQuads(linknet, -CellTextOffset, -CellTextOffset, CellTextOffset, CellTextOffset, ProportionCellMeasurementToShow, ProportionCellMeasurementToShow + HeightofCellMeasHeight, 0, 0, False, CellDriver.Colour, tUniqueLinkId, False, "", 1))
                DrawCellList(Lanepolys, New Colour(Color.Black), Nothing)

                'draw text
                Lanepolys.Clear()
                ' Same range in single-colour mode, used only to find the quad that carries the
                ' text. When nothing is returned, the text is skipped.
                Lanepolys.AddRange(BuildLinkCellQuads(linknet, -CellTextOffset, -CellTextOffset, CellTextOffset, CellTextOffset, ProportionCellMeasurementToShow, ProportionCellMeasurementToShow + HeightofCellMeasHeight, 0, 0, False, CellDriver.Colour, tUniqueLinkId, True, "", 1))

                If Lanepolys.Count > 0 Then
                    Dim labelQuad As BoundingQuad = Lanepolys.First
                    ' Text scale is the label height in graphics units divided by 2.5: 0.2 of a
                    ' 40-unit link is 8 units, giving 3.2.
                    Dim sizeOfBox As Double = sizeOfBoxScaleToMax / 2.5

                    ColorPalette.GetTextColour(CellDriver.Colour).ApplyGlColorWithAlpha(1)
                    OpenGL.GL.GLPushMatrix()
                    ' The text goes to the quad's centre, the average of its four corners, and
                    ' turns to follow the quad's first edge. When the camera's IsFacing check on
                    ' that direction fails, half a turn is added.
                    Dim centerPercentageOfBand As Vector3D = (labelQuad.Vertex0 + labelQuad.Vertex1 + labelQuad.Vertex2 + labelQuad.Vertex3) / 4
                    OpenGL.GL.GLTranslated(centerPercentageOfBand.x, centerPercentageOfBand.y, 0)
                    Dim labelDirection As Vector3D = (labelQuad.Vertex1 - labelQuad.Vertex0).Normalized()

                    Dim labelAngle As Double = labelDirection.SignedAngleX(New Vector3D(0, 1, 0))
                    If viewWorld.Camera.IsFacing(labelDirection) = False Then labelAngle += Math.PI

                    ' SignedAngleX against +Y is converted to degrees and turned a further 90
                    ' degrees about Z. A Z scale of 0 flattens the glyphs onto the plane.
                    OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(labelAngle) + 90, 0, 0, 1)
                    OpenGL.GL.GLScaled(sizeOfBox, sizeOfBox, 0)
                    ' CommentText holds the rounded hourly flow as a Double and is printed with
                    ' its default ToString.
                    netconView.OpenGLView.FontNormal.Print(CommentText.ToString, 0, 0)
                    OpenGL.GL.GLPopMatrix()
                End If
                ProportionCellMeasurementToShow -= HeightofCellMeasHeight
            Next
        End If

    End Sub


    ''' <summary>
    ''' Draws one animated PCU box on a link. Its slot is counted back from the far end of the line
    ''' in whole PCU cells, and it is filled with FillColorContent at alpha FractionCellIfill and
    ''' outlined with BorderColour. An optional text label is placed over the same stretch.
    ''' </summary>
    Public Shared Sub DrawFlowAnimation(netconView As TransytNetconView _
                                     , Cell As LaneDiagramObject _
                                     , linknet As NetconLineSegment _
                                     , viewWorld As NetconDataBase _
                                     , FractionCellIfollow As Double _
                                       , FractionCellIfill As Double _
                                         , NumberSmallboxesEnteringIFollow As String _
                                         , FillColorContent As Colour _
                                       , CustomText4BackClustersUsed As Boolean _
                                       , BorderColour As Colour)

        Dim trafficstreamItem As TrafficstreamDiagramItem = Cell.ParentTrafficstream.Trafficstream
        Dim ProportionCellMeasurementToShow As Double = trafficstreamItem.ProportionOfFlowAnimationToShowOnTrafficstream
        ' Only the shown proportion of the stream's length is split into PCU cells, and CInt
        ' rounds the count. For example, 50 m with a PCU length of 5 gives 10 cells.
        Dim LengthOfCell As Double = trafficstreamItem.xDataNodeItemTrafficstream.Length.Value.metre * ProportionCellMeasurementToShow
        Dim NumberOfcells As Integer = CInt(LengthOfCell / AppState.PcuLength) 'this is the number of cells which must equal PCU occupancy

        ' The line length is divided by the view scale, and one cell's fraction of the line is (1
        ' / cells) × (shown length / converted length). With 10 cells over 50 m on a line
        ' converting to 100, each cell is 0.05 of the line. That reduces to PCU length over
        ' converted length when the count divides evenly.
        Dim LinkNetLengthGraphicGraphicUnitsForHeightOfCellGap As Double = linknet.ParentLine.Line.GraphicalLength / netconView.ViewWorld.Scale.Scale.Scale
        Dim fractionEquivalentHeightOfCellMeasurement As Double = 1 / NumberOfcells * (LengthOfCell / LinkNetLengthGraphicGraphicUnitsForHeightOfCellGap)
        Dim IDX_LINK As Integer = IIf(netconView.DataFileTransyt.TransytData.FileDescription.DrivingSide.Value = DrivingSideSetting.DrivingSide.Left, 0, 1)
        Dim tUniqueLinkId As Double = trafficstreamItem.ParentArm.GetCachedDistance(Cell.DiagramObject.XDataNodeItem, IDX_LINK)

        ' Cell number FractionCellIfollow is counted back from the far end: cell 3 in the example
        ' starts at 1 - 0.15 = 0.85. The box then runs from 0.855 to 0.9, leaving its first tenth
        ' as a gap before the next box.
        Dim TimeSampleLocation As Double = 1 - (fractionEquivalentHeightOfCellMeasurement * FractionCellIfollow)
        Dim half_Smallbox As Double = netconView.DataFileTransyt.TransytData.Netcon.Settings.Arms.ArmWidth.Value * 10
        ' The box is as wide as half_Smallbox (ten times the arm width) when
        ' CustomText4BackClustersUsed, otherwise 60% of it. boxToboxOffset centres the narrower
        ' box in the lane band: with half_Smallbox 30 and width 18 the offset is -24. After the
        ' 0.1 factor the box spans 0.6 to 2.4 from the cached distance, inside a band of 0 to 3.
        Dim FourthsmallBox As Double = If(CustomText4BackClustersUsed, half_Smallbox, half_Smallbox * 0.6)
        Dim boxToboxOffset As Double = -half_Smallbox + ((half_Smallbox - FourthsmallBox) / 2)
        Dim Lanepolys As New List(Of BoundingQuad)
        ' The label string travels on the quad, and FractionCellIfill becomes its Weight, which
        ' DrawCellList uses as fill alpha.
        Lanepolys.AddRange(BuildLinkCellQuads(linknet, boxToboxOffset, boxToboxOffset, FourthsmallBox, FourthsmallBox, TimeSampleLocation + (fractionEquivalentHeightOfCellMeasurement * 0.1), TimeSampleLocation + fractionEquivalentHeightOfCellMeasurement, 0, 0, False, FillColorContent, tUniqueLinkId, False, NumberSmallboxesEnteringIFollow, FractionCellIfill))
        DrawCellList(Lanepolys, BorderColour, netconView)

        'lets just label the end of the cell
        If NumberSmallboxesEnteringIFollow <> "" Then
            ' Same stretch again in single-colour mode, only to anchor the label; no quad means no
            ' text.
            Lanepolys.Clear()
            Lanepolys.AddRange(BuildLinkCellQuads(linknet, boxToboxOffset, boxToboxOffset, FourthsmallBox, FourthsmallBox, TimeSampleLocation + (fractionEquivalentHeightOfCellMeasurement * 0.1), TimeSampleLocation + fractionEquivalentHeightOfCellMeasurement, 0, 0, False, FillColorContent, tUniqueLinkId, True, "", 1))

            Dim FullHeightofCellMeasurement As Double = fractionEquivalentHeightOfCellMeasurement * linknet.ParentLine.Line.GraphicalLength
            If Lanepolys.Count > 0 Then

                Dim labelQuad As BoundingQuad = Lanepolys.First
                ' Text is scaled from the cell's height in graphics units divided by 2.5, and then
                ' placed and turned as in DrawFlowLabels.
                Dim sizeOfBox As Double = FullHeightofCellMeasurement / 2.5
                ColorPalette.GetTextColour(FillColorContent).ApplyGlColorWithAlpha(1)

                OpenGL.GL.GLPushMatrix()

                Dim centerPercentageOfBand As Vector3D = (labelQuad.Vertex0 + labelQuad.Vertex1 + labelQuad.Vertex2 + labelQuad.Vertex3) / 4
                OpenGL.GL.GLTranslated(centerPercentageOfBand.x, centerPercentageOfBand.y, 0)

                Dim labelDirection As Vector3D = (labelQuad.Vertex1 - labelQuad.Vertex0).Normalized()

                Dim labelAngle As Double = labelDirection.SignedAngleX(New Vector3D(0, 1, 0))
                If viewWorld.Camera.IsFacing(labelDirection) = False Then labelAngle += Math.PI

                OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(labelAngle) + 90, 0, 0, 1)
                OpenGL.GL.GLScaled(sizeOfBox, sizeOfBox, 0)
                netconView.OpenGLView.FontNormal.Print(NumberSmallboxesEnteringIFollow, 0, 0)
                OpenGL.GL.GLPopMatrix()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Draws an animated PCU box on the line leading into a stream from a source connection. The
    ''' distance covered at NormalCruiseSpeed (metres per second) over NormalCruiseTime is shared
    ''' between this line and the parent stream's line by graphical length. This line's share is
    ''' then split into PCU cells of AppState.PcuLength.
    ''' </summary>
    Public Shared Sub DrawConnectionFlow(ViewObjectUpstreamTraffixStream As ViewObjectConnection, netconView As TransytNetconView _
                                     , linknet As NetconLineSegment _
                                     , viewWorld As NetconDataBase _
                                     , FractionCellIfollow As Double _
                                       , FractionCellIfill As Double _
                                         , NumberSmallboxesEnteringIFollow As String _
                                         , FillColorContent As Color _
                                       , CustomText4BackClustersUsed As Boolean)

        Dim parentStream As ViewObjectTrafficStream = DirectCast(ViewObjectUpstreamTraffixStream.Parent, ViewObjectTrafficStream)
        Dim streamSource As TrafficStreamSourcesSource = DirectCast(ViewObjectUpstreamTraffixStream.Connection.XDataNodeItem, TrafficStreamSourcesSource)
        Dim linkLengthRelated As Double = streamSource.NormalCruiseSpeed.Value.mps * streamSource.NormalCruiseTime.Value
        Dim LinksRelativeLength As Double = linknet.ParentLine.Line.GraphicalLength + parentStream.Trafficstream.Line.GraphicalLength
        ' This line's share of the combined graphical length. A 30-unit line before a 70-unit
        ' stream gives 0.3, so 200 m of cruise distance puts 60 m on this line.
        Dim base0 As Double = linknet.ParentLine.Line.GraphicalLength / LinksRelativeLength
        Dim ProportionCellMeasurementToShowbase As Double = linkLengthRelated * base0
        ' Despite its name this holds a cell count: the metres on this line divided by the PCU
        ' length.
        Dim ProportionCellMeasurementToShow As Double = ProportionCellMeasurementToShowbase / AppState.PcuLength

        Dim LinkNetLengthGraphicGraphicUnitsForHeightOfCellGap As Double = linknet.ParentLine.Line.GraphicalLength / netconView.ViewWorld.Scale.Scale.Scale
        ' One cell's fraction of the line. (1 / (metres / PcuLength)) × (metres / converted
        ' length) reduces to PcuLength / converted line length, so it does not depend on cruise
        ' speed or time.
        Dim fractionEquivalentHeightOfCellMeasurement As Double = 1 / ProportionCellMeasurementToShow * (ProportionCellMeasurementToShowbase / LinkNetLengthGraphicGraphicUnitsForHeightOfCellGap)

        Dim PCULocationstartheight As Double = 0.0

        Dim TimeSampleLocation As Double = 1 - (fractionEquivalentHeightOfCellMeasurement * FractionCellIfollow)

        Dim singleBox As Double = netconView.DataFileTransyt.TransytData.Netcon.Settings.Arms.ArmWidth.Value * 10
        Dim FourthsmallBox As Double = If(CustomText4BackClustersUsed, singleBox, singleBox * 0.6)
        ' The box is centred on the line with no lane shift, since PCULocationstartheight 0 is
        ' passed as the boundary offset. An offset of -width/2 puts its sides at ±0.05 × width.
        Dim boxToboxOffset As Double = -FourthsmallBox / 2
        Dim FillColorPrepMul As New Colour(FillColorContent)

        Dim Lanepolys As New List(Of BoundingQuad)

        Lanepolys.AddRange(BuildLinkCellQuads(linknet, boxToboxOffset, boxToboxOffset, FourthsmallBox, FourthsmallBox, TimeSampleLocation + (fractionEquivalentHeightOfCellMeasurement * 0.1), TimeSampleLocation + fractionEquivalentHeightOfCellMeasurement, 0, 0, False, FillColorPrepMul, PCULocationstartheight, False, NumberSmallboxesEnteringIFollow, FractionCellIfill))
        ' Outlines are drawn only when the animation grid is on; passing Nothing skips them.
        DrawCellList(Lanepolys, If(netconView.DataFileTransyt._reportConfiguration.ShowGrid = True, New Colour(Color.Black), Nothing), netconView)

    End Sub

    ''' <summary>
    ''' Fills the stretch of a lane's band between cells StartPcu and EndPcu, counted from the far
    ''' end of the link, with no outline.
    ''' </summary>
    Public Shared Sub DrawTrafficStreamFlow(netconView As TransytNetconView _
                                 , laneDisplay As LaneDiagramObject _
                                 , linknet As NetconLineSegment _
                                 , FillColorContent As Colour _
                                 , StartPcu As Double _
                                 , EndPcu As Double _
                                 , Optional UseColourAlpha As Boolean = False)

        Dim streamData As TrafficStream = laneDisplay.lane.ParentTrafficstream.xDataNodeItemTrafficstream
        ' Cell count for the whole stream length, rounded by CInt. The fractions below use the
        ' same per-cell fraction as DrawFlowAnimation, with the full length shown.
        Dim NumberOfcells As Integer = CInt(streamData.Length.Value.metre / AppState.PcuLength) 'this is the number of cells which must equal PCU occupancy
        Dim LengthOfCell As Double = streamData.Length.Value.metre

        Dim LinkNetLengthGraphicGraphicUnitsForHeightOfCellGap As Double = linknet.ParentLine.Line.GraphicalLength / netconView.ViewWorld.Scale.Scale.Scale

        Dim IDX_LINK As Integer = IIf(netconView.DataFileTransyt.TransytData.FileDescription.DrivingSide.Value = DrivingSideSetting.DrivingSide.Left, 0, 1)
        Dim tUniqueLinkId As Double = laneDisplay.lane.ParentTrafficstream.ParentArm.GetCachedDistance(laneDisplay.lane.xDataNodeItemLane, IDX_LINK)

        Dim singleSemi As Double = netconView.DataFileTransyt.TransytData.Netcon.Settings.Arms.ArmWidth.Value * 10
        ' For example, 20 cells over 100 m on a line converting to 100 gives 0.05 per PCU.
        ' StartPcu 2 and EndPcu 5 then give 0.1 and 0.25, which the reversal in BuildLinkCellQuads
        ' turns into 0.75 to 0.9.
        Dim StartFraction As Double = StartPcu / NumberOfcells * (LengthOfCell / LinkNetLengthGraphicGraphicUnitsForHeightOfCellGap)
        Dim EndFraction As Double = EndPcu / NumberOfcells * (LengthOfCell / LinkNetLengthGraphicGraphicUnitsForHeightOfCellGap)

        Dim Lanepolys As New List(Of BoundingQuad)
        ' With UseColourAlpha the fill colour's own OpenGL alpha becomes the quad's Weight;
        ' otherwise the fill is opaque. The (-singleSemi, singleSemi) pair makes the band one arm
        ' width from the lane's cached distance, as in DrawFlowLabels.
        If UseColourAlpha Then
            Lanepolys.AddRange(BuildLinkCellQuads(linknet _
                                         , -singleSemi, -singleSemi, singleSemi, singleSemi _
                                         , StartFraction, EndFraction _
                                         , 0, 0, True, FillColorContent, tUniqueLinkId _
                                         , False, "", FillColorContent.AlphaOpenGL))
        Else
            Lanepolys.AddRange(BuildLinkCellQuads(linknet _
                                         , -singleSemi, -singleSemi, singleSemi, singleSemi _
                                         , StartFraction, EndFraction _
                                         , 0, 0, True, FillColorContent, tUniqueLinkId _
                                         , False, "", 1))
        End If
        ' Nothing as the border colour makes DrawCellList skip the outline pass.
        DrawCellList(Lanepolys, Nothing, netconView)

    End Sub

    Public Shared Sub DrawNothing(netconView As TransytNetconView _
                                 , laneSegment As NetconSegment _
                                 , HeightofCellMeasureMentTheValueForDeniminator As Double _
                                 , trafficstreamItem As TrafficstreamDiagramItem)


    End Sub

#Region "New nested stuff"
    ''' <summary>
    ''' One coloured flow figure for a label. Flow starts at zero PCU per hour, so a new entry never
    ''' holds Nothing.
    ''' </summary>
    ''' <summary>
    ''' A path shown in the flow overlay, with its matrix and that matrix's location IDs.
    ''' </summary>
    Private Class OverlayPath
        ''' <summary>
        ''' Matrix ID, placed before the location ID in AddPathFlow's entry key.
        ''' </summary>
        Public MatrixId As String
        ''' <summary>
        ''' The matrix's location IDs in list order; a location's index here picks its
        ''' LocationColours entry.
        ''' </summary>
        Public LocationIds As List(Of String)
        ''' <summary>
        ''' The path itself, read for its origin, destination, items, flow results and unique ID.
        ''' </summary>
        Public Path As IAssignmentPath
    End Class

    Public Class FlowEntry
        ''' <summary>
        ''' Fill colour of the label box; ColorPalette.GetTextColour derives the text colour from
        ''' it.
        ''' </summary>
        Public Colour As Colour
        Public Flow As FrameworkModelUnits.Flow.UnitFlowPCU = New FrameworkModelUnits.Flow.UnitFlowPCU(0, Kind.Hours)

    End Class
#End Region


End Class

End Namespace
