' Turns per-timestep simulation results for one approach or one CTM link into scatter series for
' the flow graph form. BuildFlowGraph first builds a per-step cell-flow array, but only for the
' cell-profile graph. It then walks every timestep, reading in, out, entry, go and occupancy
' values from the run's stopline sets. It plots the value chosen by the graph type and tracks a
' value range for the axis. processProfileUnits and getPicture convert hourly rates into the
' chosen display units, using the network's step length in seconds.
Imports App.Links
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Utilities
Imports AppGlobals
Imports Framework.GenericClasses.Geometry
Imports FrameworkModelUnits.Flow
Imports Graphing
Imports LaneOccupancy
Imports NetworkModel
Imports TRANSYT.DataFileNS
Imports TRANSYT.Utilities
Imports TRANSYT_GUI.Forms.Graphs

Namespace App.Graphs
    ''' <summary>
    ''' Stateless helper; every member is Shared, so no data is kept between graph builds.
    ''' </summary>
    Friend Class FlowGraphBuilder

        ''' <summary>
        ''' Returns a list that always holds profileA then profileB. profileB only gets points for
        ''' the in/out change graph. iObject selects the data source: an Approach reads one stopline
        ''' set, and a CtmLink combines its member approaches. Any other object leaves every value
        ''' at its -1 default. run indexes dataFileTransyt, and stepOffset shifts which stored
        ''' timestep is read for each plotted step.
        ''' </summary>
        Public Shared Function BuildFlowGraph(ByVal dataFileTransyt As DataFileTransyt, ByVal network As SignalizedNetwork, ByVal graphType As frmGraphFlow.FlowGraphType, ByVal enumFlowGraphUnits As App_Options_TRANSYT.EnumFlowGraphUnits, ByVal stepOffset As Integer, ByVal run As Integer, ByVal iObject As Object, ByVal cellPosition As Double) As XYGraphSeriesList
            Dim returnValue As New XYGraphSeriesList

            Dim intsteps As Integer = network.TimeSteps
            Dim profileA As New ScatterSeries(Choice.InOutProfile, "Profile A")
            Dim profileB As New ScatterSeries(Choice.InOutProfile, "Profile B")
            ' Stays Nothing for every graph type except Flow_InProfileCell, so the later cell-flow
            ' overrides are skipped for all other graphs.
            Dim unitFlowPcuCTMs() As UnitFlowPCU = Nothing
            If graphType = frmGraphFlow.FlowGraphType.Flow_InProfileCell Then
                If TypeOf iObject Is Approach Then
                    Dim stoplineReference As Approach = CType(iObject, Approach)
                    Dim stoplineSet As IStoplineSet = dataFileTransyt(run)(stoplineReference)
                    Dim iStoplineResults As IStoplineResults = stoplineSet.Results
                    If TypeOf iStoplineResults Is LinkQueueResults Then
                        ' Queue-model results supply a ready per-timestep flow array for the
                        ' requested cellPosition.
                        unitFlowPcuCTMs = CType(iStoplineResults, LinkQueueResults).GetFlowsByTimestep(CType(stoplineSet.Stopline.Network, NetworkSimulator), cellPosition)
                    End If
                    If TypeOf iStoplineResults Is CtmResults Then
                        ' The loop fills indices 0 to intsteps-1, which are the only indices the
                        ' plotting loop reads through modOffset.
                        ReDim unitFlowPcuCTMs(0 To intsteps)
                        For irp As Integer = 0 To intsteps - 1
                            unitFlowPcuCTMs(irp) = UnitFlowPCU.Zero
                        Next

                        Dim stoplineResult As CtmResults = CType(iStoplineResults, CtmResults)
                        For n As Integer = 0 To intsteps - 1
                            ' Maps cellPosition onto cell indices 1 to Length-1, never index 0.
                            ' For example, with 12 cells: 0 gives 1, 0.5 gives floor(0.5*10)+1 =
                            ' 6, and 1 gives 11.
                            Dim scaledCellPosition As Integer = CInt(Math.Floor(cellPosition * (stoplineResult.TimestepsCtm(n).Cells.Length - 2))) + 1
                            unitFlowPcuCTMs(n) = stoplineResult.TimestepsCtm(n).Cells(scaledCellPosition).Flow
                        Next
                    End If
                End If

                If TypeOf iObject Is CtmLink Then
                    Dim linkReference As CtmLink = CType(iObject, CtmLink)
                    ' Accumulator for the whole CTM link; each member approach adds its own cell
                    ' flow per step.
                    Dim ctmProfiles(0 To intsteps) As UnitFlowPCU
                    For irp As Integer = 0 To intsteps - 1
                        ctmProfiles(irp) = UnitFlowPCU.Zero
                    Next

                    ' Member approaches can use either result model; each adds to the same
                    ' per-step total.
                    For Each iStoplineReference As Approach In linkReference.Links
                        Dim stoplineSet As IStoplineSet = dataFileTransyt(run)(iStoplineReference)
                        Dim iStoplineResults As IStoplineResults = stoplineSet.Results
                        If TypeOf iStoplineResults Is LinkQueueResults Then
                            Dim theProfile() As UnitFlowPCU = CType(iStoplineResults, LinkQueueResults).GetFlowsByTimestep(CType(stoplineSet.Stopline.Network, NetworkSimulator), cellPosition)
                            For n As Integer = 0 To intsteps - 1
                                ctmProfiles(n) += theProfile(n)
                            Next
                        End If

                        If TypeOf iStoplineResults Is CtmResults Then
                            Dim stoplineResults As CtmResults = CType(iStoplineResults, CtmResults)
                            For n As Integer = 0 To intsteps - 1
                                ' Same cell mapping as for a single approach, so every member
                                ' approach is sampled at the same relative position along its own
                                ' cells.
                                Dim scaledCellPosition As Integer = CInt(Math.Floor(cellPosition * (stoplineResults.TimestepsCtm(n).Cells.Length - 2))) + 1
                                ctmProfiles(n) += stoplineResults.TimestepsCtm(n).Cells(scaledCellPosition).Flow
                            Next

                        End If
                    Next

                    unitFlowPcuCTMs = ctmProfiles
                End If
            End If


            ' Range starts inverted, so the first plotted step sets both bounds.
            Dim max As Double = -99999
            Dim min As Double = 99999
            For n As Integer = 0 To intsteps - 1
                ' timeStepOffset is used unwrapped for the x position, while modOffset wraps it
                ' for reading stored results. For example, with 60 steps, stepOffset 10 and n 55,
                ' the point is drawn at step 65 using the results of step 5.
                Dim timeStepOffset As Integer = n + stepOffset
                Dim modOffset As Integer = timeStepOffset
                modOffset = modOffset Mod intsteps
                ' Each value keeps -1 when no branch below assigns it. That -1 still enters the
                ' min calculation further down.
                Dim outCtmResults As Double = -1
                Dim inResults As Double = -1
                Dim pcuResults As Double = -1
                Dim pcuPluusResults As Double = -1
                Dim pcuRWResults As Double = -1
                Dim rwResults As Double = -1
                Dim capResults As Double = -1
                If TypeOf iObject Is Approach Then
                    Dim approachReference As Approach = CType(iObject, Approach)
                    Dim stoplineSet As IStoplineSet = dataFileTransyt(run)(approachReference)
                    ' Link-level results give the in, out and entry flows; the stopline-level
                    ' results on the next line give the go flows and occupancy.
                    Dim ctmLinkResults As LinkTimestepBase = stoplineSet.Results.timesteps(modOffset)
                    Dim stoplineResults As StoplineTimestepBase = stoplineSet.Stopline.results.Timesteps(modOffset)

                    If TypeOf ctmLinkResults Is LinkTimestep Then
                        Dim linkStep As LinkTimestep = CType(ctmLinkResults, LinkTimestep)
                        inResults = linkStep.ResultInFlow.hour
                        pcuResults = linkStep.OutFlow.hour
                        pcuPluusResults = linkStep.EntryFlow.hour
                    End If
                    ' A source link has no upstream inflow, so its in value is zero.
                    If TypeOf ctmLinkResults Is SourceLink Then
                        Dim sourceStep As SourceLink = CType(ctmLinkResults, SourceLink)
                        inResults = 0
                        pcuResults = sourceStep.OutFlow.hour
                        pcuPluusResults = sourceStep.EntryFlow.hour
                    End If

                    ' For the cell-profile graph, the precomputed cell flow is read at the wrapped
                    ' step.
                    If unitFlowPcuCTMs IsNot Nothing Then
                        outCtmResults = unitFlowPcuCTMs(modOffset).hour
                    End If
                    If TypeOf stoplineResults Is StoplineTimestep Then
                        Dim fixedStep As StoplineTimestep = CType(stoplineResults, StoplineTimestep)
                        pcuRWResults = fixedStep.GoFlowWithoutBlocking.hour
                        capResults = fixedStep.Occupancy.value
                        rwResults = fixedStep.GoFlowWithBlocking.hour
                    End If
                    ' The queue variant reports occupancy through ResultOccupancy rather than
                    ' Occupancy; the go flows come from the same named members.
                    If TypeOf stoplineResults Is StoplineTimestepWithQueue Then
                        Dim queueStep As StoplineTimestepWithQueue = CType(stoplineResults, StoplineTimestepWithQueue)
                        pcuRWResults = queueStep.GoFlowWithoutBlocking.hour
                        capResults = queueStep.ResultOccupancy.value
                        rwResults = queueStep.GoFlowWithBlocking.hour
                    End If
                End If
                If TypeOf iObject Is CtmLink Then
                    Dim linkReference As CtmLink = CType(iObject, CtmLink)
                    ' For a CTM link, the out and entry flows come from the link's own stopline,
                    ' not from its member approaches.
                    Dim stepResults As StoplineTimestepBase = dataFileTransyt(run).Stoplines(linkReference).results.Timesteps(modOffset)

                    ' Zeroed rather than left at -1, because the member loop below adds into these
                    ' values.
                    outCtmResults = 0
                    inResults = 0
                    pcuResults = 0
                    pcuPluusResults = 0
                    If TypeOf stepResults Is StoplineTimestep Then
                        Dim fixedStep As StoplineTimestep = CType(stepResults, StoplineTimestep)
                        pcuResults = fixedStep.OutFlow.hour
                        pcuPluusResults = fixedStep.EntryFlow.hour
                    End If
                    If TypeOf stepResults Is StoplineTimestepWithQueue Then
                        Dim queueStep As StoplineTimestepWithQueue = CType(stepResults, StoplineTimestepWithQueue)
                        pcuResults = queueStep.OutFlow.hour
                        pcuPluusResults = queueStep.EntryFlow.hour
                    End If

                    ' In and the cell value are both the summed ResultInFlow of member approaches.
                    ' Source-link members add nothing.
                    For Each iLink As Approach In linkReference.Links
                        Dim theStepResults As LinkTimestepBase = dataFileTransyt(run)(iLink).Results.timesteps(modOffset)
                        If TypeOf theStepResults Is LinkTimestep Then
                            Dim linkStep As LinkTimestep = CType(theStepResults, LinkTimestep)
                            outCtmResults += linkStep.ResultInFlow.hour
                            inResults += linkStep.ResultInFlow.hour
                        End If
                        If TypeOf theStepResults Is SourceLink Then
                            outCtmResults += 0
                            inResults += 0
                        End If
                    Next

                    ' Replaces the summed inflow with the cell flow when the cell-profile array
                    ' exists.
                    If unitFlowPcuCTMs IsNot Nothing Then
                        outCtmResults = unitFlowPcuCTMs(modOffset).hour
                    End If
                    If TypeOf stepResults Is StoplineTimestep Then
                        Dim fixedStep As StoplineTimestep = CType(stepResults, StoplineTimestep)
                        pcuRWResults = fixedStep.GoFlowWithoutBlocking.hour
                        capResults = fixedStep.Occupancy.value
                        rwResults = fixedStep.GoFlowWithBlocking.hour
                    End If
                    If TypeOf stepResults Is StoplineTimestepWithQueue Then
                        Dim queueStep As StoplineTimestepWithQueue = CType(stepResults, StoplineTimestepWithQueue)
                        pcuRWResults = queueStep.GoFlowWithoutBlocking.hour
                        capResults = queueStep.ResultOccupancy.value
                        rwResults = queueStep.GoFlowWithBlocking.hour
                    End If
                End If
                ' Each case plots one of the gathered values in profileA at x = timeStepOffset
                ' times seconds per step.
                Select Case graphType
                    Case frmGraphFlow.FlowGraphType.Flow_InProfile_Change
                        ' profileA marks the lower of in and out. profileB draws a vertical
                        ' segment from the lower to the higher value: blue when out exceeds in,
                        ' otherwise the third default colour. When the two are equal, the Else
                        ' branch draws a zero-length segment.
                        If pcuResults > inResults Then
                            profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, inResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                            profileB.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, inResults, network)), New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, pcuResults, network)), "", "", True, New Colour(Color.Blue), "")
                        Else
                            profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, pcuResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                            profileB.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, pcuResults, network)), New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, inResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorThree.GetColor), "")
                        End If
                    Case frmGraphFlow.FlowGraphType.Flow_InProfile
                        profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, inResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                    Case frmGraphFlow.FlowGraphType.Flow_OutProfile
                        profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, pcuResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                    Case frmGraphFlow.FlowGraphType.Flow_EntryProfile
                        profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, pcuPluusResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                    Case frmGraphFlow.FlowGraphType.Flow_GoProfile
                        profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, pcuRWResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                    Case frmGraphFlow.FlowGraphType.Flow_GoProfileBlocked
                        profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, rwResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                    Case frmGraphFlow.FlowGraphType.Flow_Occupancy
                        profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, capResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                    Case frmGraphFlow.FlowGraphType.Flow_InProfileCell
                        profileA.Add(New Vector3D(timeStepOffset * getPicture(network), processProfileUnits(graphType, enumFlowGraphUnits, outCtmResults, network)), "", "", True, New Colour(GlobalSettings.DefaultColorTwo.GetColor))
                    ' Graph types not listed here abort the whole build with an exception.
                    Case Else
                        Throw New NotImplementedException("Unknown Graph Type")
                End Select
                ' Occupancy resets both bounds to zero on every step, so an occupancy graph always
                ' returns 0 for both.
                If graphType = frmGraphFlow.FlowGraphType.Flow_Occupancy Then
                    max = 0
                    min = 0
                Else
                    ' The range always covers the in, out, entry and unblocked go values,
                    ' whichever graph is drawn. Blocked go and the cell value are not included.
                    Dim p1 As Double = processProfileUnits(graphType, enumFlowGraphUnits, inResults, network)
                    Dim p2 As Double = processProfileUnits(graphType, enumFlowGraphUnits, pcuResults, network)
                    Dim p3 As Double = processProfileUnits(graphType, enumFlowGraphUnits, pcuPluusResults, network)
                    Dim p4 As Double = processProfileUnits(graphType, enumFlowGraphUnits, pcuRWResults, network)
                    ' Unblocked go values above 99999 in display units count as zero for the
                    ' range.
                    If p4 > 99999 Then
                        p4 = 0
                    End If
                    max = Math.Max(max, Math.Max(p1, Math.Max(p2, Math.Max(p3, p4))))
                    min = Math.Min(min, Math.Min(p1, Math.Min(p2, Math.Min(p3, p4))))
                End If
            Next
            returnValue.Add(profileA)
            returnValue.Add(profileB)
            ' The maximum is stored in _defaultY and the minimum in _defaultX.
            returnValue._defaultY = max
            returnValue._defaultX = min
            Return returnValue
        End Function

        ''' <summary>
        ''' Occupancy and per-hour display pass the value through unchanged. Otherwise the hourly
        ''' rate becomes an amount per step. For example, 1800 per hour with a 2 s step
        ''' (StepsPerSecond 0.5) gives 1800/3600*2 = 1.
        ''' </summary>
        Private Shared Function processProfileUnits(ByVal graphType As frmGraphFlow.FlowGraphType, ByVal enumFlowGraphUnits As App_Options_TRANSYT.EnumFlowGraphUnits, ByVal value As Double, ByVal network As SignalizedNetwork) As Double
            Dim returnValue As Double
            If graphType = frmGraphFlow.FlowGraphType.Flow_Occupancy Then
                returnValue = value
            ElseIf enumFlowGraphUnits = App_Options_TRANSYT.EnumFlowGraphUnits.FlowPerHour Then
                returnValue = value
            Else
                returnValue = value / 3600.0 * getPicture(network)
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Returns the step length in seconds as the reciprocal of StepsPerSecond. For example, 2
        ''' steps per second gives 0.5 s. It is used both to scale x positions and to convert units.
        ''' </summary>
        Private Shared Function getPicture(ByVal network As SignalizedNetwork) As Double
            Return 1 / network.StepsPerSecond
        End Function
    End Class
End Namespace
