' Builds a time-distance graph for one approach or CTM link as an XYGraphSeriesList, drawing each
' time step as a column of vertical segments with one segment per cell. Each segment is shaded by
' a per-cell result scaled against that result's maximum over the whole cycle. BuildSpatialGraph
' therefore makes two passes over the results: the first finds the maximum and the second draws.
' All helpers accept only an Approach or a CtmLink as sltin and throw NotImplementedException
' otherwise. For a CtmLink, cell values are summed over its child links, while the cell count and
' length come from its first child. For some views a queue overlay series is added.
Imports App.Links
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Utilities
Imports Framework.GenericClasses.Geometry
Imports FrameworkModelUnits
Imports Graphing
Imports MeasureModel
Imports NetworkModel
Imports TRANSYT.DataFileNS
Imports TRANSYT.Utilities.App_Options_TRANSYT
Imports TRANSYT_GUI.Forms.Graphs

Namespace App.Graphs
    ''' <summary>
    ''' All members are Shared and the class has no fields, so nothing is kept between calls.
    ''' </summary>
    Friend Class SpatialGraphBuilder

        ''' <summary>
        ''' Builds a time-distance graph of cell values for a link or stopline.
        ''' </summary>
        ''' <param name="dataFile"></param>
        ''' <param name="TransytNetworkIn">Network object</param>
        ''' <param name="EnumValueType">Value to display</param>
        ''' <param name="SpatialGraphUnits">Units of the distance axis</param>
        ''' <param name="TimestepStart"></param>
        Public Shared Function BuildSpatialGraph(dataFile As DataFileTransyt, TransytNetworkIn As SignalizedNetwork, EnumValueType As frmGraphSpatial.SpatialGraphValue, SpatialGraphUnits As EnumSpatialGraphUnits, TimestepStart As Integer, linkID As Integer, sltin As Object) As XYGraphSeriesList
            'Create graph
            Dim SpatialData_data = New XYGraphSeriesList()
            Dim Spatial_Line As New ScatterSeries(Choice.Line, "")
            Dim highestVal As Double = 0

            ' Indexing the data file by link ID gives the network that the helpers use to look up
            ' stopline result sets.
            Dim Link As INetwork = dataFile(linkID)
            ' The cell count of the first time step is used for every step, so each step is
            ' expected to have at least that many cells.
            Dim MaxQueues As Integer = getMaxQueuesInNetwork(Link, sltin, linkID)

            ' This is the length of one cell: the total length divided by the cell count. For
            ' example, 120 m over 6 cells gives 20 m per cell, and cell spans are multiples of it.
            Dim unitDistanceIn As UnitDistance = UnitDistance.Divide(getUnitDistanceInNetwork(sltin), MaxQueues)

            'Find highest value for 3rd dimension
            For t = 0 To TransytNetworkIn.TimeSteps - 1

                For d = 0 To MaxQueues - 1
                    ' Each view takes its maximum from the same attribute that the drawing pass
                    ' scales. The velocity view uses only the Flow maximum, because its other
                    ' component is normalised cell by cell.
                    Select Case EnumValueType
                        Case frmGraphSpatial.SpatialGraphValue.flow_In_Green
                            Dim tempVal As Double = dataDivision(Link, sltin, linkID, t, d, CellAttribute.Density)
                            If tempVal > highestVal Then highestVal = tempVal
                        Case frmGraphSpatial.SpatialGraphValue.velocity, frmGraphSpatial.SpatialGraphValue.flow_At_End
                            Dim tempVal As Double = dataDivision(Link, sltin, linkID, t, d, CellAttribute.Flow)
                            If tempVal > highestVal Then highestVal = tempVal
                        Case frmGraphSpatial.SpatialGraphValue.capacity_Saturation
                            Dim tempVal As Double = dataDivision(Link, sltin, linkID, t, d, CellAttribute.Queue)
                            If tempVal > highestVal Then highestVal = tempVal
                    End Select

                Next

            Next
            ' Flooring the maximum at 1 avoids dividing by zero when every value is 0. It also
            ' stops values below 1 from being stretched to full strength.
            If highestVal < 1 Then highestVal = 1

            For t = 0 To TransytNetworkIn.TimeSteps - 1
                ' The x position uses the shifted step tt, but the data index wraps round the
                ' cycle. With 10 steps and TimestepStart 7, t = 5 gives tt = 12, drawn at x = 12
                ' steps, with data read from step 2.
                Dim tt As Integer = t + TimestepStart
                Dim ttt As Integer = tt
                ttt = ttt Mod TransytNetworkIn.TimeSteps

                ' cellIndex runs down while d runs up, so cell 0 is drawn farthest from distance
                ' 0. With 4 cells, d = 0 spans 3 to 4 cell lengths and d = 3 spans 0 to 1.
                Dim cellIndex As Integer = MaxQueues - 1
                For d = 0 To MaxQueues - 1
                    Dim tempVal As Colour = Nothing
                    Dim datSLCX As Double
                    Dim datSLCY As Double

                    Select Case EnumValueType
                        Case frmGraphSpatial.SpatialGraphValue.velocity
                            datSLCX = dataDivision(Link, sltin, linkID, ttt, d, CellAttribute.Flow)
                            ' Flow is scaled to the 0 to 255 range against the highest flow found
                            ' in the first pass.
                            datSLCX = datSLCX * 255 / highestVal

                            If Double.IsNaN(datSLCX) Then
                                datSLCX = 0
                            End If
                            Dim occupancyVal As Double = dataDivision(Link, sltin, linkID, ttt, d, CellAttribute.Occupancy)
                            datSLCY = dataDivision(Link, sltin, linkID, ttt, d, CellAttribute.Density)
                            ' This component is a per-cell ratio of Occupancy to MaxOccupancy,
                            ' times 255, not a scale against the overall maximum. A cell with
                            ' Occupancy 3 and MaxOccupancy 6 gives 127.5.
                            datSLCY = datSLCY * 255 / occupancyVal

                            ' When Occupancy and MaxOccupancy are both 0, the result is 0/0, which
                            ' is NaN and is drawn as 0.
                            If Double.IsNaN(datSLCY) Then
                                datSLCY = 0
                            End If

                            ' The first component carries the occupancy ratio and the second the
                            ' scaled flow. The fourth is their sum capped at 200, so a cell that
                            ' is empty on both counts is drawn with 0 there.
                            tempVal = New Colour(datSLCY, datSLCX, 0, Math.Min(datSLCX + datSLCY, 200))

                        Case frmGraphSpatial.SpatialGraphValue.flow_In_Green
                            Dim val = dataDivision(Link, sltin, linkID, ttt, d, CellAttribute.Density)
                            val = val * 255 / highestVal
                            If Double.IsNaN(val) Then
                                val = 0
                            End If
                            ' The first three components are fixed, so only the scaled value in
                            ' the fourth component varies between cells.
                            tempVal = New Colour(255, 0, 0, val)
                        Case frmGraphSpatial.SpatialGraphValue.flow_At_End
                            Dim val = dataDivision(Link, sltin, linkID, ttt, d, CellAttribute.Flow)
                            val = val * 255 / highestVal
                            If Double.IsNaN(val) Then
                                val = 0
                            End If

                            tempVal = New Colour(0, 255, 0, val)
                        Case frmGraphSpatial.SpatialGraphValue.capacity_Saturation
                            Dim val = dataDivision(Link, sltin, linkID, ttt, d, CellAttribute.Queue)
                            val = val * 255 / highestVal
                            If Double.IsNaN(val) Then
                                val = 0
                            End If

                            tempVal = New Colour(0, 0, 255, val)
                    End Select
                    ' Each cell becomes one vertical segment at time tt times the step length,
                    ' running from cellIndex to cellIndex + 1 cell lengths once converted to the
                    ' chosen distance unit.
                    Spatial_Line.Add(New Vector3D(tt * getT_Gap(TransytNetworkIn), getD_Gap(dataFile, UnitDistance.Multiply(cellIndex, unitDistanceIn), sltin, SpatialGraphUnits)),
                            New Vector3D(tt * getT_Gap(TransytNetworkIn), getD_Gap(dataFile, UnitDistance.Multiply(cellIndex + 1, unitDistanceIn), sltin, SpatialGraphUnits)),
                                         "",
                                         "",
                                         True,
                                         tempVal,
                                         "")
                    ' The counter moves one cell toward distance 0 for the next d.
                    cellIndex -= 1

                Next

            Next

            SpatialData_data.Add(Spatial_Line)

            ' The queue overlay is drawn only for these two views, and only when the model of the
            ' stopline or link is not cell transmission (Mixed).
            If EnumValueType = frmGraphSpatial.SpatialGraphValue.flow_In_Green Or EnumValueType = frmGraphSpatial.SpatialGraphValue.velocity Then
                Dim showStoplines = False
                If TypeOf sltin Is Approach Then
                    If CType(sltin, Approach).Stopline._modelType <> SideKind.Mixed Then showStoplines = True
                ElseIf TypeOf sltin Is CtmLink AndAlso CType(sltin, CtmLink)._modelType <> SideKind.Mixed Then
                    showStoplines = True
                End If

                If showStoplines Then
                    Dim Link_MAX = New ScatterSeries(Choice.Line, "")
                    ' GetQueues never returns Nothing. The index below needs one entry per time
                    ' step, so an empty list falls back to the zero-length segment.
                    Dim QueueArray As IList(Of QueueRange) = GetQueues(dataFile(linkID), sltin, linkID)
                    For t = 0 To TransytNetworkIn.TimeSteps - 1
                        Dim tt As Integer = t + TimestepStart
                        Dim ttt As Integer = tt
                        ttt = ttt Mod TransytNetworkIn.TimeSteps

                        ' An empty queue list leaves nothing to read at index ttt.
                        If QueueArray IsNot Nothing AndAlso QueueArray.Count > 0 Then
                            Dim q = QueueArray(ttt)

                            ' Queue start and end are stored as Occupancy values and converted to
                            ' the graph's distance unit the same way the cell positions are.
                            Dim Dist1 = get_Distance(dataFile, q.queueStr, sltin, SpatialGraphUnits)
                            Dim Dist2 = get_Distance(dataFile, q.queueEnd, sltin, SpatialGraphUnits)

                            ' One segment per step covers the queued stretch from its start to its
                            ' end.
                            Link_MAX.Add(New Vector3D(tt * getT_Gap(TransytNetworkIn), Dist1),
                        New Vector3D(tt * getT_Gap(TransytNetworkIn), Dist2),
                                     "",
                                     "",
                                     True,
                                     New Colour(255, 0, 0, 255),
                                     "")

                            ' Only the velocity view adds a second segment, from distance 0 up to
                            ' the queue start, in a different fixed colour.
                            If EnumValueType = frmGraphSpatial.SpatialGraphValue.velocity Then
                                Link_MAX.Add(New Vector3D(tt * getT_Gap(TransytNetworkIn), 0),
                            New Vector3D(tt * getT_Gap(TransytNetworkIn), Dist1),
                                "",
                                "",
                                True,
                                New Colour(0, 255, 0, 255),
                                "")
                            End If
                        Else
                            ' This zero-length segment at distance 0 keeps one entry per time step
                            ' in the overlay series.
                            Link_MAX.Add(New Vector3D(tt * getT_Gap(TransytNetworkIn), 0),
                        New Vector3D(tt * getT_Gap(TransytNetworkIn), 0),
                                     "",
                                     "",
                                     True,
                                     New Colour(255, 0, 0, 255),
                                     "")
                        End If
                    Next
                    SpatialData_data.Add(Link_MAX)
                End If
            End If
            Return SpatialData_data

        End Function

        Private Shared Function getT_Gap(project As SignalizedNetwork) As Double
            ' The step length in seconds converts step numbers to x positions. With StepsPerSecond
            ' = 2, step 12 is drawn at 6 s.
            Return 1 / project.StepsPerSecond
        End Function

        ''' <summary>
        ''' Converts a position along the link, given as a distance, into the value plotted on the
        ''' distance axis.
        ''' </summary>
        Private Shared Function getD_Gap(dataFile As DataFileTransyt, distanceIn As UnitDistance, sltin As Object, SpatialGraphUnits As EnumSpatialGraphUnits) As Double
            Dim retd As Double
            ' A value of 0 plots metres formatted by the unit manager. Any other setting combines
            ' the position with the length and _linkCapacity of the approach or link.
            If SpatialGraphUnits = 0 Then
                retd = dataFile.UnitManager.Distance.ToBaseUnit(distanceIn.metre)
            Else
                Dim distance1 As New UnitDistance
                Dim unitAllLength1 As Occupancy
                If TypeOf sltin Is Approach Then
                    distance1 = CType(sltin, Approach).Length
                    unitAllLength1 = CType(sltin, Approach).Stopline._linkCapacity
                ElseIf TypeOf sltin Is CtmLink Then
                    distance1 = CType(sltin, CtmLink)._length
                    unitAllLength1 = CType(sltin, CtmLink)._linkCapacity
                Else
                    Throw New NotImplementedException("Error, Unknown Type!")
                End If

                ' The position becomes a fraction of the link length, scaled by _linkCapacity.
                ' With a length of 100 m and _linkCapacity = 20, 25 m becomes 0.25 × 20 = 5.
                retd = Occupancy.Multiply(UnitDistance.Divide(distanceIn, distance1), unitAllLength1).value
            End If
            Return retd

        End Function

        ''' <summary>
        ''' This is the reverse mapping of getD_Gap, used for queue positions that are stored as
        ''' Occupancy rather than as a distance.
        ''' </summary>
        Private Shared Function get_Distance(dataFile As DataFileTransyt, distanceIn As Occupancy, sltin As Object, SpatialGraphUnits As EnumSpatialGraphUnits) As Double

            ' In PCU the stored value is used as is. Otherwise it is mapped in proportion to the
            ' link length. With _linkCapacity = 20 and a length of 100 m, a value of 5 becomes 25 m
            ' before formatting.
            If SpatialGraphUnits = EnumSpatialGraphUnits.PCU Then
                Return distanceIn.value
            Else
                Dim distance1 As Double = -1
                Dim unitAllLength1 As Double = -1
                If TypeOf sltin Is Approach Then
                    distance1 = CType(sltin, Approach).Length.metre
                    unitAllLength1 = CType(sltin, Approach).Stopline._linkCapacity.value
                ElseIf TypeOf sltin Is CtmLink Then
                    distance1 = CType(sltin, CtmLink)._length.metre
                    unitAllLength1 = CType(sltin, CtmLink)._linkCapacity.value
                Else
                    Throw New NotImplementedException("Error, Unknown Type!")
                End If

                Return dataFile.UnitManager.Distance.ToBaseUnit(distanceIn.value / unitAllLength1 * distance1)
            End If
        End Function

        ''' <summary>
        ''' Selects which per-cell result dataDivision returns. Density reads the cell's Occupancy,
        ''' Queue its Queue, Flow its hourly Flow, and Occupancy its MaxOccupancy.
        ''' </summary>
        Private Enum CellAttribute
            Density = 0
            Queue = 1
            Flow = 2
            Occupancy = 3
        End Enum

        ''' <summary>
        ''' Holds the start and end of the queue at one time step, in Occupancy units. Both are set
        ''' once in the constructor.
        ''' </summary>
        Private Class QueueRange
            Public ReadOnly queueStr As Occupancy
            Public ReadOnly queueEnd As Occupancy
            Public Sub New(ByVal queueStrIn As Occupancy, queueEndIn As Occupancy)
                Me.queueStr = queueStrIn
                Me.queueEnd = queueEndIn
            End Sub
        End Class

        ''' <summary>
        ''' Returns one attribute of cell d at step t. For an Approach it is read from the stopline
        ''' result set the network holds for it.
        ''' </summary>
        Private Shared Function dataDivision(dataFile As INetwork, sltin As Object, linkID As Integer, t As Integer, d As Integer, typeIn As CellAttribute) As Double

            If TypeOf sltin Is Approach Then

                Dim stoplineSet As IStoplineSet = dataFile(CType(sltin, Approach))

                Select Case typeIn
                    Case CellAttribute.Density
                        Return stoplineSet.Results.timesteps(t).Cells(d).Occupancy.value
                    Case CellAttribute.Queue
                        Return stoplineSet.Results.timesteps(t).Cells(d).Queue.value
                    Case CellAttribute.Flow
                        Return stoplineSet.Results.timesteps(t).Cells(d).Flow.hour
                    Case CellAttribute.Occupancy
                        Return stoplineSet.Results.timesteps(t).Cells(d).MaxOccupancy.value
                End Select
            ElseIf TypeOf sltin Is CtmLink Then
                ' For a CtmLink, each child link is fed back into this function and the results
                ' are summed. Each child therefore needs at least as many cells and steps as the
                ' first child, which sets the loop bounds.
                Dim cumSum As Double = 0
                For Each l In CType(sltin, CtmLink).Links
                    cumSum += dataDivision(dataFile, l, linkID, t, d, typeIn)
                Next
                Return cumSum
            Else
                Throw New NotImplementedException("Error, Unknown Type!")
            End If

        End Function

        ''' <summary>
        ''' Gives the number of cells drawn per time step.
        ''' </summary>
        Private Shared Function getMaxQueuesInNetwork(network As INetwork, sltin As Object, linkID As Integer) As Integer

            If TypeOf sltin Is Approach Then

                Return network(CType(sltin, Approach)).Results.timesteps(0).Cells.Length

            ElseIf TypeOf sltin Is CtmLink Then
                ' Only the first child link is consulted, because the Return ends the loop on its
                ' first pass. With no child links, the function ends without a Return and yields
                ' 0.
                For Each linkIn In CType(sltin, CtmLink).Links
                    Return getMaxQueuesInNetwork(network, linkIn, linkID)
                Next
            Else
                Throw New NotImplementedException("Error, Unknown Type!")
            End If
        End Function


        ''' <summary>
        ''' Gives the total length that is divided into cells. For a CtmLink it is the Length of its
        ''' first child link.
        ''' </summary>
        Private Shared Function getUnitDistanceInNetwork(sltin As Object) As UnitDistance

            If TypeOf sltin Is Approach Then
                Return CType(sltin, Approach).Length
            ElseIf TypeOf sltin Is CtmLink Then
                For Each linkIn In CType(sltin, CtmLink).Links
                    Return linkIn.Length
                Next
            Else
                Throw New NotImplementedException("Error, Unknown Type!")
            End If
        End Function

        ''' <summary>
        ''' Collects one QueueRange per entry of the stored queue windows, in stored order, so the
        ''' index matches the time step.
        ''' </summary>
        Private Shared Function GetQueues(dataFile As INetwork, sltin As Object, link As Integer) As IList(Of QueueRange)
            Dim list As New List(Of QueueRange)

            If TypeOf sltin Is Approach Then
                Dim approachIn As Approach = CType(sltin, Approach)
                Dim res As IStoplineResults = dataFile(approachIn).Results
                ' Queue windows are copied only when the approach's results are a
                ' LinkQueueResults. Other result types leave the list empty.
                If TypeOf res Is LinkQueueResults Then
                    For i = 0 To CType(res, LinkQueueResults).queues.Length - 1
                        Dim queueWin As QueueWindow = CType(res, LinkQueueResults).queues(i)
                        list.Add(New QueueRange(queueWin.QueueStart, queueWin.QueueEnd))
                    Next
                End If
            End If

            If TypeOf sltin Is CtmLink Then
                Dim ctmLinkIn As CtmLink = CType(sltin, CtmLink)
                ' For a CtmLink, queues come from the detailed results of its stopline set and are
                ' copied only when those results are a FlowCalculator.
                Dim detailedRes As IStoplineDetailedResults = dataFile.Stoplines(ctmLinkIn).results
                If TypeOf detailedRes Is FlowCalculator Then
                    For i = 0 To CType(detailedRes, FlowCalculator).queues.Length - 1
                        Dim queueWin As QueueWindow = CType(detailedRes, FlowCalculator).queues(i)
                        list.Add(New QueueRange(queueWin.QueueStart, queueWin.QueueEnd))
                    Next
                End If
            End If

            ' The list is never Nothing. It is empty when sltin is neither type or when the
            ' results hold no queue windows.
            Return list
        End Function

    End Class
End Namespace
