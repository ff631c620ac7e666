' Drives a VISSIM instance through late-bound COM: it loads a network, reads its fixed-time signal
' plans, link outlines and stop-bar positions, writes signal timings back to the controllers'
' supply files, and runs simulations that it scores into one performance value.
' ConnectAndLoadNetwork sets the single vissimApp object that every later call reads, and setting
' it to Nothing stands for a lost or closed connection. A scoring pass goes from
' RunAveragedPerformance to RunAllSeeds and then to RunSimulation once per seed. RunSimulation
' backs up the result files, applies the run settings, runs VISSIM, restores the post-run
' settings, and reads the result files through a collector chosen by VISSIM version.
' AccumulateResults weights each value by its item's multiplier. The version number 5.2 decides
' whether signal timings are read from controller attributes or from the supply files.
Imports TransytVissimLink
Imports SignalControl
Imports TransytResults
Imports Framework.GenericClasses.Geometry

Namespace Vissim.Results
Public Class VissimConnector

    ''' <summary>
    ''' Late-bound VISSIM COM application, held as Object so that every member call is resolved at
    ''' run time; it is Nothing until ConnectAndLoadNetwork succeeds and after Disconnect or a
    ''' failed probe in ValidateNetwork.
    ''' </summary>
    Private vissimApp As Object
    Private mDataFile As Framework.DataFileNS.DataFile

    ''' <summary>
    ''' Messages gathered from every RunSimulation call; they build up across runs and are cleared
    ''' only at the start of ShowDiscoveredMessages.
    ''' </summary>
    Private discoveredMessages As New List(Of String)

    Private mSelectedControllers As List(Of Integer)

    ''' <summary>
    ''' Controller numbers that GetSelectedSignalPlans filters on; it must be assigned before that
    ''' call, because a Nothing list makes its Contains call throw.
    ''' </summary>
    Public Property SelectedControllers() As List(Of Integer)
        Get
            Return mSelectedControllers
        End Get
        Set(value As System.Collections.Generic.List(Of Integer))
            mSelectedControllers = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the error texts as a list, and an empty list means the network passed every check.
    ''' </summary>
    Public Function ValidateNetwork(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA) As List(Of String)
        Dim ls As New List(Of String)

        ' Probes the connection by reading an attribute; any failure, including a call on a
        ' Nothing object, falls into the Catch and leaves vissimApp as Nothing.
        Try
            Dim lIndex As String = vissimApp.AttValue("VERSION")
        Catch
            vissimApp = Nothing
        End Try

        If vissimApp Is Nothing Then
            ls.Add("Error, Connection to VISSIM lost.")
        End If

        Dim bHasResultItems As Boolean = False
        With transytData.Network.NetworkOptions.TrafficOptions.VISSIM
            ' The plain Or evaluates all four files even after one returns True, so the result is
            ' True when any single file has an item that is present and has a non-zero multiplier.
            bHasResultItems = bHasResultItems Or _
                              HasValidResultItems(.RunSettings.VResults.VNetworkResults) Or _
                              HasValidResultItems(.RunSettings.VResults.VJourneyTimeResults) Or _
                              HasValidResultItems(.RunSettings.VResults.VQueueResults) Or _
                              HasValidResultItems(.RunSettings.VResults.VDelayResults)
        End With
        If bHasResultItems = False Then
            ls.Add("Error, No valid result items. (At least 1 result item must be present and have a multiplier not equal to 0)")
        End If

        For Each loControllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In transytData.Network.ControllerStreams.ControllerStreams

            For Each loPhase As TRANSYTDataModel.TRANSYTData.SignalPhase In loControllerStream.Phases.Phases
                ' One message is added for each offending phase, so several phases over the limit
                ' produce repeated identical messages.
                If loPhase.GreenPeriods.GreenPeriods.Count > 2 Then
                    ls.Add("Error, VISSIM allows a maximum of 2 green periods per Phase.")
                End If
            Next
        Next
        Return ls
    End Function

    Public Sub Refresh(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
    End Sub

    Public Function IsConnected() As Boolean
        If vissimApp Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub Disconnect()
        vissimApp = Nothing
    End Sub

    Public Sub ConnectAndLoadNetwork(vissimFilename As String)
        Try
            ' A failure to create the COM object, whatever its cause, becomes the installation and
            ' licence message, and LoadNet is never reached.
            vissimApp = CreateObject("VISSIM.Vissim")
        Catch
            Throw New Exception("Error connecting to VISSIM.  Please ensure that a licensed VISSIM is installed on this PC, that your key/dongle is inserted if necessary and that the VISSIM COM service is activated.  Please consult your VISSIM User Guide for more details.")
        End Try

        Try
            vissimApp.LoadNet(vissimFilename, 0)
        Catch ex As Exception
            ' Keeps the COM error text after two line breaks so the user sees why the load failed.
            Throw New Exception(String.Format("Error loading VISSIM file.{0}{1}", vbCrLf & vbCrLf, ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, it collects the distinct cycle times of the fixed-time controllers, each
    ''' value kept once. For example, controllers with cycles 90, 90 and 120 give {90, 120}.
    ''' </summary>
    Public Function GetFixedTimeControllerIds() As List(Of Integer)
        Dim liTransytControllers As New List(Of Integer)
        For Each loVissimController As Object In vissimApp.Net.SignalControllers
            If CStr(loVissimController.AttValue("TYPE")) = "FIXEDTIME" Then
                Dim liCycleTime As Integer = GetCycleTime(loVissimController)
                If liTransytControllers.Contains(liCycleTime) = False Then
                    liTransytControllers.Add(liCycleTime)
                End If
            End If
        Next
        Return liTransytControllers
    End Function

    Public Function GetFixedTimeSignalPlans() As System.Collections.Generic.List(Of SignalController)
        Dim liTransytControllers As New System.Collections.Generic.List(Of SignalController)
        ' Each fixed-time controller is rebuilt from its supply files; controllers of any other
        ' type are skipped, so the list can be empty.
        For Each loVissimController As Object In vissimApp.Net.SignalControllers
            If CStr(loVissimController.AttValue("TYPE")) = "FIXEDTIME" Then

                Dim lsWorkingFolder As String = vissimApp.AttValue("WORKINGFOLDER")
                Dim lsExeFolder As String = vissimApp.AttValue("EXEFOLDER")
                Dim lsSupplyFile1 As String = loVissimController.AttValue("SUPPLYFILE1")
                Dim lsSupplyFile2 As String = loVissimController.AttValue("SUPPLYFILE2")
                Dim liProgramNo As Integer = loVissimController.AttValue("ProgNo")
                Dim liControllerNo As Integer = loVissimController.AttValue("No")

                Dim loProg As SignalController = SignalFileConverter.LoadSignalController(lsExeFolder, lsWorkingFolder, lsSupplyFile1, lsSupplyFile2, liControllerNo, liProgramNo)

                liTransytControllers.Add(loProg)
            End If

        Next
        Return liTransytControllers
    End Function


    Public Sub EnableDataCollection()

        ' Turns on the four evaluations whose output files ReadResults later parses, and sets the
        ' dynamic-assignment UseMatrices attribute to 0.
        vissimApp.Evaluation.Attvalue("DelaysCollectData") = "1"
        vissimApp.Evaluation.Attvalue("NetPerfCollectData") = "1"
        vissimApp.Evaluation.Attvalue("QueuesCollectData") = "1"
        vissimApp.Evaluation.Attvalue("VehTravTmsCollectData") = "1"
        vissimApp.Net.DynamicAssignment.Attvalue("UseMatrices") = "0"
    End Sub

    Public Sub ApplySimulationSettings(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)

        ' SimPeriod is read in seconds and turned into minutes before clamping to 15–240. For
        ' example, 3600 gives 60, and 600 gives 10, which is raised to 15. CInt rounds halves to
        ' even, so 3630/60 = 60.5 becomes 60.
        Dim liTrafficSimulationPeriod As Integer = Clamp(CInt(vissimApp.Simulation.AttValue("SimPeriod") / 60), 15, 240)
        Dim liResolution As Integer = Clamp(CInt(vissimApp.Simulation.AttValue("SimRes")), 1, 10)
        Dim liSimulationSpeed As Integer = Clamp(CInt(vissimApp.Simulation.AttValue("SimSpeed")), 0, 1000)
        Dim liRandomSeed As Integer = Clamp(CInt(vissimApp.Simulation.AttValue("RandSeed")), 0, 5000)

        Dim loRunSettings As RunSettings = transytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings
        Dim loPostRunSettings As PostRunSettings = transytData.Network.NetworkOptions.TrafficOptions.VISSIM.PostRunSettings

        ' The simulation period in minutes becomes the network's time-segment length.
        transytData.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value = liTrafficSimulationPeriod

        'RunSettings
        loRunSettings.Resolution.Value = liResolution
        loPostRunSettings.Resolution.Value = liResolution
        ' Optimisation runs are always set to speed 1, while the post-run settings keep VISSIM's
        ' own speed, which SetSimulationParameters restores after each run.
        loRunSettings.Speed.Value = 1
        loPostRunSettings.Speed.Value = liSimulationSpeed

        ' Replaces any existing seed list with a single seed taken from VISSIM, so RunAllSeeds
        ' will run once until the user adds seeds.
        loRunSettings.Seeds.ValueCsv = New List(Of String)() From {CStr(liRandomSeed)}
        loPostRunSettings.Seed.Value = liRandomSeed

    End Sub

    ''' <summary>
    ''' Applies Max before Min, so when minimum exceeds maximum the maximum wins. For example,
    ''' Clamp(0, 1, 10) = 1 and Clamp(15, 1, 10) = 10.
    ''' </summary>
    Private Function Clamp(value As Integer, minimum As Integer, maximum As Integer) As Integer
        Return Math.Min(maximum, Math.Max(minimum, value))
    End Function

    Private Function GetCycleTime(vissimController As Object) As Integer
        ' Before version 5.2 the cycle time is a controller attribute. From 5.2 onwards it comes
        ' from the supply files, where it is held in thousandths: 90000 gives 90, matching the
        ' ×1000 that WriteControllerTimings applies when saving.
        If VissimFileHelper.ParseVersionNumber(vissimApp) < 5.2 Then
            Return vissimController.AttValue("CYCLETIME")
        Else
            Dim lsWorkingFolder As String = vissimApp.AttValue("WORKINGFOLDER")
            Dim lsExeFolder As String = vissimApp.AttValue("EXEFOLDER")
            Dim lsSupplyFile1 As String = vissimController.AttValue("SUPPLYFILE1")
            Dim lsSupplyFile2 As String = vissimController.AttValue("SUPPLYFILE2")
            Dim liProgramNo As Integer = vissimController.AttValue("ProgNo")
            Dim liControllerNo As Integer = vissimController.AttValue("No")
            Return CInt(SignalFileConverter.LoadSignalController(lsExeFolder, lsWorkingFolder, lsSupplyFile1, lsSupplyFile2, liControllerNo, liProgramNo).cycletime / 1000)
        End If
    End Function

    Public Function GetLinkGeometries() As List(Of Tuple(Of List(Of Vector3D), Double))
        Dim loGeometries As New List(Of Tuple(Of List(Of Vector3D), Double))
        For Each loLink As Object In vissimApp.Net.Links
            Dim ldLaneWidth As Double = -1
            If VissimFileHelper.ParseVersionNumber(vissimApp) < 5.2 Then
                ' Link width comes from the first lane's WIDTH only, and both lane widths and
                ' point coordinates are multiplied by the same factor 5, so the output stays in
                ' one consistent scaled unit.
                ldLaneWidth = CDbl(loLink.Lanes.Iterator.item.AttValue("WIDTH")) * 5
            Else
                ldLaneWidth = CDbl(loLink.Lanes.Iterator.item.AttValue("WIDTH")) * 5
            End If
            Dim laPoints As Array = loLink.Points3D.GetAll
            Dim loPoints As New List(Of Vector3D)
            Dim loLastPoint As Vector3D = Nothing
            Dim loGeometry As Tuple(Of List(Of Vector3D), Double)
            ' The index runs from 1 to Length, and GetValue(liPoint - 1) reads the array from
            ' position 0.
            For liPoint As Integer = 1 To laPoints.Length
                Dim loPoint As Object = laPoints.GetValue(liPoint - 1)
                ' Z is dropped and set to 0, so the outline is flat even though Points3D is read.
                Dim loVector As New Vector3D(CDbl(loPoint.AttValue("X") * 5), CDbl(loPoint.AttValue("Y") * 5), 0)
                ' Drops a point within 0.5 scaled units of the last point kept. For example, raw
                ' (0,0) then (0.05,0) become (0,0) and (0.25,0), 0.25 apart, so the second point
                ' is skipped.
                If loLastPoint Is Nothing OrElse Math.Sqrt((loLastPoint.x - loVector.x) ^ 2 + (loLastPoint.y - loVector.y) ^ 2) > 0.5 Then
                    loPoints.Add(loVector)
                    loLastPoint = loVector
                End If
            Next
            ' A link that collapses to fewer than two distinct points cannot form a line, so it is
            ' left out instead of being returned degenerate.
            If loPoints.Count >= 2 Then
                loGeometry = New Tuple(Of List(Of Vector3D), Double)(loPoints, ldLaneWidth)
                loGeometries.Add(loGeometry)
            End If
        Next
        Return loGeometries
    End Function

    Public Function GetSignalStopBars() As List(Of Tuple(Of Integer, Integer, Vector3D, Vector3D))
        Dim loStopBars As New List(Of Tuple(Of Integer, Integer, Vector3D, Vector3D))
        For Each loController As Object In vissimApp.Net.SignalControllers
            Dim liControllerNo As Integer = loController.AttValue("No")
            For Each loSignalGroup As Object In loController.SGs
                ' Every signal head is scanned for every group, so the cost per controller is
                ' groups times heads. A head matches only if both its group number and its
                ' controller number agree. The head's own lane is passed, so each marker is offset
                ' to the lane the head is on.
                For Each loSignalHead As Object In vissimApp.Net.SignalHeads
                    Dim liGroupNo As Integer = loSignalGroup.AttValue("No")
                    ' Both sides are converted with CInt before the group numbers are compared,
                    ' while the controller check compares the late-bound values directly.
                    If CInt(loSignalGroup.AttValue("No")) = CInt(loSignalHead.SG.AttValue("No")) AndAlso loSignalHead.SG.SC.AttValue("No") = liControllerNo Then
                        Dim liLinkNo As Integer = loSignalHead.Lane.Link.AttValue("No")
                        Dim ldPosition As Double = loSignalHead.AttValue("Pos")
                        ' Heads whose position lies beyond the end of their link return Nothing
                        ' and get no marker.
                        Dim loGeometry As StopBarGeometry = GetStopBarGeometry(vissimApp, liLinkNo, ldPosition, CInt(loSignalHead.Lane.AttValue("No")))
                        If loGeometry IsNot Nothing Then
                            ' The marker runs from a point upstream along the link to the stop
                            ' point, and its length is limited to 10–50 by GetStopBarGeometry.
                            Dim loStart As Vector3D = loGeometry.Position - loGeometry.Direction
                            Dim loEnd As Vector3D = loGeometry.Position
                            loStopBars.Add(New Tuple(Of Integer, Integer, Vector3D, Vector3D)(liControllerNo, liGroupNo, loStart, loEnd))
                        End If
                    End If
                Next
            Next
        Next
        Return loStopBars
    End Function

    ''' <summary>
    ''' Walks the link polyline, adding up segment lengths in scaled units, until the running
    ''' distance passes position × 5. It then interpolates the stop point on that segment and shifts
    ''' it sideways to the centre of the given lane. It returns Nothing when the position lies
    ''' beyond the last point.
    ''' </summary>
    Private Function GetStopBarGeometry(vissimObject As Object, linkNo As Integer, position As Double, laneNo As Integer) As StopBarGeometry
        Dim loLink As Object = vissimObject.Net.Links.ItemByKey(linkNo)
        Dim loLastPoint As Vector3D = Nothing
        Dim liNumLanes As Integer = loLink.AttValue("NUMLANES")
        Dim ldLaneWidth As Double = 5
        If VissimFileHelper.ParseVersionNumber(vissimApp) < 5.2 Then
            ldLaneWidth = CDbl(loLink.Lanes.Iterator.item.AttValue("WIDTH")) * 5
        Else
            ldLaneWidth = CDbl(loLink.Lanes.Iterator.item.AttValue("WIDTH")) * 5
        End If
        Dim ldDistance As Double = 0
        loLastPoint = Nothing
        ' The first point only sets loLastPoint; distance starts building from the second point.
        For Each loPoint As Object In loLink.Points3D
            Dim loVector As New Vector3D(CDbl(loPoint.AttValue("X") * 5), CDbl(loPoint.AttValue("Y") * 5), 0)
            Dim ldPreviousDistance As Double = ldDistance
            If loLastPoint IsNot Nothing Then
                ldDistance += (loVector - loLastPoint).Length()
            End If
            If ldDistance > position * 5 Then
                ' Worked example: a segment from (0,0) to (100,0) with position 10 gives a target
                ' of 50, a previous distance of 0, a distance of 100 and a fraction of 0.5, so the
                ' stop point is (50,0).
                Dim ldFraction As Double = (position * 5 - ldPreviousDistance) / (ldDistance - ldPreviousDistance)
                Dim loSegment As Vector3D = loVector - loLastPoint
                Dim loStopPoint As Vector3D = loLastPoint + loSegment * ldFraction
                ' Crossing the segment with +Z gives (sy, −sx, 0), a perpendicular in the plane.
                ' For the segment (100,0) this is (0,−100), which normalises to (0,−1).
                Dim loNormal As Vector3D = loSegment.Cross(New Vector3D(0, 0, 1))
                loNormal = loNormal.Normalized()
                ' Offsets run from the link centreline in lane widths: (laneNo − 0.5 −
                ' numLanes/2). With 3 lanes this gives −1, 0 and +1 for lanes 1 to 3. With 2
                ' lanes, lane 1 gets −0.5, which on the normal (0,−1) moves the point +0.5 widths
                ' in y.
                Dim ldOffset As Double = (0 - liNumLanes / 2 + laneNo - 0.5) * ldLaneWidth
                Dim loGeometry As New StopBarGeometry
                loGeometry.Position = loStopPoint + loNormal * ldOffset
                ' The direction runs from the segment's start point to the stop point, which is
                ' why the caller subtracts it to place the upstream end of the marker.
                loGeometry.Direction = loStopPoint - loLastPoint
                ' Clamps the marker length into 10–50: a 4-unit approach is stretched to 10 and a
                ' 120-unit approach is cut to 50, with the heading unchanged.
                If loGeometry.Direction.Length() < 10 Then
                    loGeometry.Direction = loGeometry.Direction.Normalized() * 10
                End If
                If loGeometry.Direction.Length() > 50 Then
                    loGeometry.Direction = loGeometry.Direction.Normalized() * 50
                End If
                Return loGeometry
            End If
            loLastPoint = loVector
        Next
        Return Nothing
    End Function

    Public Function GetSelectedSignalPlans() As Dictionary(Of Integer, SignalController)
        Dim loPlans As New Dictionary(Of Integer, SignalController)
        For Each loVissimController As Object In vissimApp.Net.SignalControllers
            If CStr(loVissimController.AttValue("TYPE")) = "FIXEDTIME" Then
                ' The controller number is read as a string and converted with CInt, and it is
                ' also the key of the dictionary. A repeated number would make Add throw.
                Dim lsControllerNo As String = loVissimController.AttValue("No")
                If SelectedControllers.Contains(CInt(lsControllerNo)) Then
                    ' Before version 5.2 the plan is read from live controller attributes; from
                    ' 5.2 onwards it is read from the supply files.
                    If VissimFileHelper.ParseVersionNumber(vissimApp) < 5.2 Then
                        loPlans.Add(CInt(lsControllerNo), ReadControllerPlan(loVissimController))
                    Else
                        loPlans.Add(CInt(lsControllerNo), ReadPlanFromFiles(loVissimController))
                    End If
                End If
            End If
        Next
        Return loPlans
    End Function

    Public Function ReadControllerPlan(vissimController As Object) As SignalController
        Dim liCycleTime As Integer = vissimController.AttValue("CYCLETIME")
        Dim lsControllerId As String = vissimController.ID
        Dim loSignalGroups As New Dictionary(Of Integer, SignalGroup)
        For liGroup As Integer = 1 To vissimController.SignalGroups.Count
            Dim loGroup As Object = vissimController.SignalGroups.Item(liGroup)
            Dim liGroupId As Integer = loGroup.ID
            Dim liRedAmber As Integer = loGroup.AttValue("REDAMBER")
            Dim liRedEnd As Integer = loGroup.AttValue("REDEND")
            Dim liGreenEnd As Integer = loGroup.AttValue("GREENEND")
            ' Green is taken to start when red plus red-amber ends, wrapped into the cycle. For
            ' example, cycle 90, REDEND 85 and REDAMBER 10 give (85+10) Mod 90 = 5. A cycle of 0
            ' makes the Integer Mod throw.
            Dim liGreenStart As Integer = (liRedEnd + liRedAmber) Mod liCycleTime
            Dim liRedEnd2 As Integer = loGroup.AttValue("REDEND2")
            Dim liGreenEnd2 As Integer = loGroup.AttValue("GREENEND2")
            Dim liGreenStart2 As Integer = (liRedEnd2 + liRedAmber) Mod liCycleTime
            Dim loGreenPeriods As New List(Of SignalGroupGreenPeriod)
            loGreenPeriods.Add(New SignalGroupGreenPeriod(liGreenStart, liGreenEnd, Visibility.Visible))
            ' A second green period is kept only if one of its values is non-zero, its two ends
            ' differ, and it is not an exact copy of the first period. For example, REDEND2 =
            ' GREENEND2 = 0 yields a single period.
            If (liRedEnd2 > 0 Or liGreenEnd2 > 0) And Not (liRedEnd2 = liGreenEnd2) AndAlso Not (liRedEnd = liRedEnd2 And liGreenEnd = liGreenEnd2) Then
                loGreenPeriods.Add(New SignalGroupGreenPeriod(liGreenStart2, liGreenEnd2, Visibility.Visible))
            End If
            loSignalGroups.Add(liGroupId, New SignalGroup(liGroupId, loGreenPeriods, Nothing))
        Next
        ' The controller ID string is converted with CInt, so it must be numeric.
        Return New SignalController(CInt(lsControllerId), loSignalGroups, liCycleTime)
    End Function

    Public Function ReadPlanFromFiles(vissimController As Object) As SignalController
        Dim lsWorkingFolder As String = vissimApp.AttValue("WORKINGFOLDER")
        Dim lsExeFolder As String = vissimApp.AttValue("EXEFOLDER")
        Dim lsSupplyFile1 As String = vissimController.AttValue("SUPPLYFILE1")
        Dim lsSupplyFile2 As String = vissimController.AttValue("SUPPLYFILE2")
        Dim liProgramNo As Integer = vissimController.AttValue("ProgNo")
        Dim liControllerNo As Integer = vissimController.AttValue("No")
        Return SignalFileConverter.LoadSignalController(lsExeFolder, lsWorkingFolder, lsSupplyFile1, lsSupplyFile2, liControllerNo, liProgramNo)
    End Function

    Public Sub PushSignalTimings(signalPlan As SignalPlan)
        If vissimApp Is Nothing Then
            Throw New Exception("VISSIM Connection Lost")
        End If
        For Each loStream As ControllerStreamModel In signalPlan.ControllerStreams.Values
            Dim lsControllerId As String = loStream.Id
            Dim loVissimController As Object = Nothing
            For Each loController As Object In vissimApp.Net.SignalControllers
                ' Matches the stream Id against each controller's No attribute through a
                ' late-bound comparison, and stops at the first match.
                If loController.AttValue("No") = lsControllerId Then
                    loVissimController = loController
                    Exit For
                End If
            Next
            ' When no controller matched, loVissimController is still Nothing and this probe
            ' throws, which is turned into the missing-controller message naming the stream's Id.
            Try
                Dim lsNo As String = loVissimController.AttValue("No")
            Catch
                Throw New Exception(String.Format("Signal Controller {0} missing in VISSIM.{1}Ensure VISSIM and TRANSYT networks are consistent and reconnect to VISSIM if required.", lsControllerId.Trim(), vbCrLf))
            End Try
            ' The version does not change between streams, so below 5.2 the first stream throws
            ' before any timings are written.
            If VissimFileHelper.ParseVersionNumber(vissimApp) >= 5.2 Then
                ' Every controller is written with the cycle time of its own stream.
                WriteControllerTimings(loStream, loVissimController, loStream.CycleTime)
            Else
                Throw New Exception(String.Format("Cannot set signals in your version of VISSIM.  VISSIM 5.2 or later is required.", lsControllerId.Trim(), vbCrLf))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads the controller from its supply files, changes only the cycle time and the green
    ''' periods of groups that appear both in VISSIM and in the stream, and saves the result back.
    ''' Groups without a matching phase keep their saved timings.
    ''' </summary>
    Private Sub WriteControllerTimings(controllerStream As ControllerStreamModel, vissimController As Object, cycleTime As Integer)
        Dim lsWorkingFolder As String = vissimApp.AttValue("WORKINGFOLDER")
        Dim lsExeFolder As String = vissimApp.AttValue("EXEFOLDER")
        Dim lsSupplyFile1 As String = vissimController.AttValue("SUPPLYFILE1")
        Dim lsSupplyFile2 As String = vissimController.AttValue("SUPPLYFILE2")
        Dim liProgramNo As Integer = vissimController.AttValue("ProgNo")
        Dim liControllerNo As Integer = vissimController.AttValue("No")
        Dim loController As SignalController = SignalFileConverter.LoadSignalController(lsExeFolder, lsWorkingFolder, lsSupplyFile1, lsSupplyFile2, liControllerNo, liProgramNo)
        ' Seconds are turned into the file's thousandths, so a 90 s cycle is stored as 90000.
        loController.SetCycleTime(cycleTime * 1000)
        For Each loVissimGroup As Object In vissimController.sgs
            Dim lsGroupNo As String = loVissimGroup.AttValue("No")
            If controllerStream.Phases.ContainsKey(lsGroupNo) Then
                Dim loPhase As ControllerStreamPhase = controllerStream.Phases(lsGroupNo)
                If loController.SignalGroups.ContainsKey(CInt(lsGroupNo)) Then
                    Dim loGroup As SignalGroup = loController.SignalGroups(CInt(lsGroupNo))
                    ' The group's existing periods are discarded rather than merged, so the
                    ' stream's phase fully defines its greens. For example, a green from 12 to 40
                    ' becomes 12000 to 40000.
                    loGroup.GreenPeriods.Clear()
                    For Each loGreen As PhaseGreenPeriod In loPhase.GreenPeriods
                        loGroup.GreenPeriods.Add(New SignalGroupGreenPeriod(loGreen.ActualStartTime * 1000, loGreen.ActualEndTime * 1000, Visibility.Visible))
                    Next
                End If
            End If
        Next
        SignalFileConverter.SaveSignalController(lsExeFolder, lsWorkingFolder, lsSupplyFile1, lsSupplyFile2, loController, liProgramNo)
    End Sub

    ''' <summary>
    ''' Returns the mean of the per-seed totals produced by RunSimulation.
    ''' </summary>
    Public Function RunAveragedPerformance(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, checkResult As Boolean) As Double
        Return RunAllSeeds(transytData, checkResult)
    End Function

    Private Function RunAllSeeds(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, checkResult As Boolean) As Double
        Dim liSeeds As New List(Of Integer)
        ' Seeds that are not integers are skipped without notice. For example, "1,2,x" gives two
        ' runs.
        For Each lsSeed As String In transytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings.Seeds.ValueCsv
            Try
                liSeeds.Add(CInt(lsSeed))
            Catch
            End Try
        Next
        ' Results are cleared once before the seeds run, so each seed's value is appended to the
        ' same result text and joined with " : ".
        ClearAllResults(transytData)
        Dim ldTotal As Double = 0
        For Each liSeed As Integer In liSeeds
            ldTotal += RunSimulation(transytData, liSeed, False, checkResult)
        Next
        ' Divides by the number of seeds that parsed. For example, totals of 100 and 120 give 110.
        ' If no seed parsed, this is Double 0 divided by 0, which gives NaN.
        ldTotal /= liSeeds.Count
        Return ldTotal
    End Function

    Private Sub ApplyRunSettings(runSettings As RunSettings, seed As Integer, shortRun As Boolean)
        SetSimulationParameters(runSettings.TimePeriod.Value, runSettings.Resolution.Value, runSettings.Speed.Value, runSettings.Visualisation.Value, seed, shortRun)
    End Sub

    Private Sub ApplyPostRunSettings(postRunSettings As PostRunSettings, seed As Integer, shortRun As Boolean)
        SetSimulationParameters(postRunSettings.TimePeriod.Value, postRunSettings.Resolution.Value, postRunSettings.Speed.Value, postRunSettings.Visualisation.Value, seed, shortRun)
    End Sub

    Private Sub SetSimulationParameters(timePeriod As Integer, resolution As Integer, speed As Integer, visualisation As Boolean, seed As Integer, shortRun As Boolean)
        ' Settings hold minutes and VISSIM takes seconds, so 60 becomes 3600.
        vissimApp.Simulation.AttValue("SimPeriod") = timePeriod * 60
        vissimApp.Simulation.AttValue("SimRes") = resolution
        vissimApp.Simulation.AttValue("SimSpeed") = speed
        vissimApp.Simulation.AttValue("RandSeed") = seed
        ' A discovery run replaces the period with 5, just enough to produce the result files so
        ' that their item names can be found.
        If shortRun Then
            vissimApp.Simulation.AttValue("SimPeriod") = 5
        End If
        ' Turning visualisation off also enables QuickMode for the current network window, and
        ' turning it on disables QuickMode.
        If visualisation Then
            vissimApp.Graphics.CurrentNetworkWindow.AttValue("VehVisualization") = 1
            vissimApp.Graphics.CurrentNetworkWindow.AttValue("QuickMode") = 0
        Else
            vissimApp.Graphics.CurrentNetworkWindow.AttValue("VehVisualization") = 0
            vissimApp.Graphics.CurrentNetworkWindow.AttValue("QuickMode") = 1
        End If
    End Sub

    Private Sub BackupResultsFile(resultsFile As IResultsFile)
        Dim lsFile As String = resultsFile.ResultsFilename.Value
        ' The backup sits next to the results file, with "_last_run" added to its full name.
        Dim lsBackup As String = String.Format("{0}_last_run", lsFile)
        If IO.File.Exists(lsBackup) Then
            Try
                IO.File.Delete(lsBackup)
            Catch
                Throw New Exception(String.Format("Unable to delete file: {0}", lsBackup))
            End Try
        End If
        ' A failed copy is ignored, for example when no earlier results file exists, but a file
        ' that cannot be deleted stops the run.
        Try
            IO.File.Copy(lsFile, lsBackup)
        Catch
        End Try
        ' Deleting the previous output means the readers cannot pick up a stale file if VISSIM
        ' does not write a new one.
        If IO.File.Exists(lsFile) Then
            Try
                IO.File.Delete(lsFile)
            Catch
                Throw New Exception(String.Format("Unable to delete file: {0}", lsFile))
            End Try
        End If
    End Sub

    Private Function RunSimulation(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, seed As Integer, discoveryRun As Boolean, checkResult As Boolean) As Double
        Dim loRunSettings As RunSettings = transytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings
        Dim loPostRunSettings As PostRunSettings = transytData.Network.NetworkOptions.TrafficOptions.VISSIM.PostRunSettings
        Dim loNetworkResults As VissimNetworkResults = loRunSettings.VResults.VNetworkResults
        Dim loJourneyTimeResults As JourneyTimeResults = loRunSettings.VResults.VJourneyTimeResults
        Dim loErrorResults As ErrorResultSet = loRunSettings.VResults.VErrorResults
        Dim loQueueResults As QueueResults = loRunSettings.VResults.VQueueResults
        Dim loDelayResults As DelayResults = loRunSettings.VResults.VDelayResults
        BackupResultsFile(loNetworkResults)
        BackupResultsFile(loJourneyTimeResults)
        BackupResultsFile(loErrorResults)
        BackupResultsFile(loQueueResults)
        BackupResultsFile(loDelayResults)
        ' The order matters: run settings go in before the run, and post-run settings are restored
        ' afterwards so VISSIM keeps the user's own parameters, using the post-run seed rather
        ' than the run's seed.
        ApplyRunSettings(loRunSettings, seed, discoveryRun)
        Dim loStopwatch As New Stopwatch()
        loStopwatch.Start()
        RunContinuous()
        loStopwatch.Stop()
        ApplyPostRunSettings(loPostRunSettings, loPostRunSettings.Seed.Value, False)
        Dim loCollector As IMessageCollector = CreateMessageCollector()
        Dim loValues As IDictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)
        Dim ldTotal As Double = 0
        ' The five files are read in this order and every total goes into ldTotal. A file that was
        ' not produced adds 0.
        ldTotal += ReadResults(loValues, loNetworkResults, discoveryRun, loCollector)
        ldTotal += ReadResults(loValues, loJourneyTimeResults, discoveryRun, loCollector)
        ldTotal += ReadResults(loValues, loQueueResults, discoveryRun, loCollector)
        ldTotal += ReadResults(loValues, loDelayResults, discoveryRun, loCollector)
        ldTotal += ReadResults(loValues, loErrorResults, discoveryRun, loCollector)
        If loCollector IsNot Nothing Then
            discoveredMessages.AddRange(loCollector.DiscoveredMessages)
        End If
        If checkResult Then
            ' A zero total after under 2 seconds of simulation is treated as a broken network, but
            ' only when checking is requested and the run is not a discovery run.
            If Not discoveryRun And ldTotal = 0 And loStopwatch.Elapsed.TotalSeconds < 2 Then
                Throw New Exception(String.Format("The VISSIM run resulted in zero PI and took less than 2 seconds.{0}This is usually an indication of an error in the network.{1}Please check that the VISSIM file is complete and can be run in VISSIM.  (This error may also occur if you use a very short modelled time period.){0}{0}Confirm this VISSIM file runs on its own.", vbCrLf, vbCrLf, vbCrLf))
            End If
        End If
        Return ldTotal
    End Function

    Private Sub RunContinuous()
        Dim lsError As String = ""
        Dim liAttempts As Integer = 0
        ' Makes up to 11 attempts, with a one-second pause after each failure, and then throws
        ' with the last COM error message.
        Do
            Try
                vissimApp.Simulation.RunContinuous()
                Return
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                lsError = ex.Message
            End Try
            liAttempts += 1
        Loop Until liAttempts > 10
        Throw New Exception(String.Format("Vissim Link Failure occured while attempting to run Vissim.{0}(Ensure Vissim is still running and connected to TRANSYT){1}{2}", vbCrLf, vbCrLf & vbCrLf, lsError))
    End Sub

    ''' <summary>
    ''' An item counts only if it is present and its multiplier is non-zero, so a present item with
    ''' multiplier 0 does not make the file valid.
    ''' </summary>
    Private Function HasValidResultItems(resultsFile As IResultsFile) As Boolean
        For Each loItem As IResultItem In resultsFile.ResultItem
            If loItem.Present.Value And Not (loItem.Multiplier.Value = 0) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub ShowDiscoveredMessages(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        If vissimApp Is Nothing Then
            Throw New Exception("VISSIM Connection Lost")
        End If
        discoveredMessages.Clear()
        ' A discovery run with fixed seed 42: it runs briefly, does not write result text, and may
        ' add newly found items to the result files.
        RunSimulation(transytData, 42, True, True)
        Dim lsMessage As String
        ' Nothing is shown when no messages were found.
        If discoveredMessages.Count > 0 Then
            lsMessage = "Discover Result Items Status:"
            For Each lsItem As String In discoveredMessages
                lsMessage = lsMessage & vbCrLf & vbCrLf & lsItem
            Next
            MessageBox.Show(lsMessage, "TRANSYT-VISSIM", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    Private Function ReadResults(values As IDictionary(Of String, ResultValue), resultsFile As IResultsFile, discoveryRun As Boolean, collector As IMessageCollector) As Double
        Dim loValues As Dictionary(Of String, ResultValue) = Nothing
        Dim lsFilename As String = resultsFile.ResultsFilename.Value
        ' The schema name picks the collector method for each file type. An unrecognised name
        ' throws, so no total is returned for it.
        Select Case resultsFile.Schema.Name
            Case "VNetworkResults"
                loValues = collector.GetMessagesA(discoveryRun, lsFilename)
            Case "VJourneyTimeResults"
                loValues = collector.GetMessagesD(discoveryRun, lsFilename)
            Case "VErrorResults"
                loValues = collector.GetMessagesE(discoveryRun, lsFilename)
            Case "VQueueResults"
                loValues = collector.GetMessagesC(discoveryRun, lsFilename)
            Case "VDelayResults"
                loValues = collector.GetMessagesB(discoveryRun, lsFilename)
            Case Else
                Throw New Exception("Unknown Results Items")
        End Select
        ' When the collector returns Nothing, the file is marked absent and an empty set is
        ' accumulated, which adds 0 to the total.
        If loValues Is Nothing Then
            resultsFile.FilePresent.Value = False
            loValues = New Dictionary(Of String, ResultValue)
        Else
            resultsFile.FilePresent.Value = True
        End If
        Return AccumulateResults(resultsFile, loValues, discoveryRun)
    End Function

    ''' <summary>
    ''' Adds multiplier × value for each value whose name matches a result item, and records the
    ''' rounded value in that item's result text unless this is a discovery run. Values with no
    ''' matching item become new items.
    ''' </summary>
    Private Function AccumulateResults(resultsFile As IResultsFile, values As Dictionary(Of String, ResultValue), discoveryRun As Boolean) As Double
        Dim ldTotal As Double = 0
        Dim loItems As New Dictionary(Of String, IResultItem)
        Dim lbNoItems As Boolean
        For Each loItem As IResultItem In resultsFile.ResultItem
            ' When two items share a name, only the first is used for matching.
            If Not loItems.ContainsKey(loItem.Name.Value) Then
                loItems.Add(loItem.Name.Value, loItem)
            End If
        Next
        lbNoItems = loItems.Count = 0
        For Each loValue As ResultValue In values.Values
            If loItems.ContainsKey(loValue.Name) Then
                Dim loResultItem As IResultItem = loItems(loValue.Name)
                ' Removing the match means each item counts once per call.
                loItems.Remove(loValue.Name)
                ' For example, multiplier 2 and value 3.456 add 6.912 to the total, and the text
                ' gets "3.46" appended, or " : 3.46" if it already holds a value.
                ldTotal += loResultItem.Multiplier.Value * loValue.Value
                If Not discoveryRun Then
                    If loResultItem.Result.Value.Length > 0 Then
                        loResultItem.Result.Value &= " : "
                    End If
                    loResultItem.Result.Value &= CStr(Math.Round(loValue.Value, 2))
                End If
            Else
                ' A new item adds nothing to the total. Its multiplier is 1 only when the file
                ' started with no items during a discovery run, and 0 otherwise, so a later run
                ' does not count it until the user sets a multiplier.
                Dim ldMultiplier As Double = 0
                If lbNoItems And discoveryRun Then
                    ldMultiplier = 1
                End If
                Dim loNewItem As IResultItem = Nothing
                loNewItem = AddResultItem(resultsFile, Nothing)
                loNewItem.Name.Value = loValue.Name
                loNewItem.Multiplier.Value = ldMultiplier
                loNewItem.Present.Value = True
                loNewItem.Result.Value = CStr(0)
                loItems.Add(loValue.Name, loNewItem)
            End If
        Next
        Return ldTotal
    End Function

    ''' <summary>
    ''' Builds a new item of the kind that matches the concrete results type when none is supplied,
    ''' appends it to that file's ResultItems, and returns it. Any other type throws.
    ''' </summary>
    Private Function AddResultItem(resultsFile As IResultsFile, resultItem As IResultItem) As IResultItem
        If TypeOf resultsFile Is VissimNetworkResults Then
            Dim loResults As VissimNetworkResults = DirectCast(resultsFile, VissimNetworkResults)
            If resultItem Is Nothing Then
                resultItem = New VissimNetworkResultItem(DirectCast(resultsFile, VissimNetworkResults))
            End If
            loResults.ResultItems.Add(DirectCast(resultItem, VissimNetworkResultItem))
        ElseIf TypeOf resultsFile Is JourneyTimeResults Then
            Dim loResults As JourneyTimeResults = DirectCast(resultsFile, JourneyTimeResults)
            If resultItem Is Nothing Then
                resultItem = New VissimJourneyTimeResultItem(DirectCast(resultsFile, JourneyTimeResults))
            End If
            loResults.ResultItems.Add(DirectCast(resultItem, VissimJourneyTimeResultItem))
        ElseIf TypeOf resultsFile Is QueueResults Then
            Dim loResults As QueueResults = DirectCast(resultsFile, QueueResults)
            If resultItem Is Nothing Then
                resultItem = New QueueResultItem(DirectCast(resultsFile, QueueResults))
            End If
            loResults.ResultItems.Add(DirectCast(resultItem, QueueResultItem))
        ElseIf TypeOf resultsFile Is DelayResults Then
            Dim loResults As DelayResults = DirectCast(resultsFile, DelayResults)
            If resultItem Is Nothing Then
                resultItem = New DelayResultItem(DirectCast(resultsFile, DelayResults))
            End If
            loResults.ResultItems.Add(DirectCast(resultItem, DelayResultItem))
        ElseIf TypeOf resultsFile Is ErrorResultSet Then
            Dim loResults As ErrorResultSet = DirectCast(resultsFile, ErrorResultSet)
            If resultItem Is Nothing Then
                resultItem = New ErrorResultItem(DirectCast(resultsFile, ErrorResultSet))
            End If
            loResults.ResultItems.Add(DirectCast(resultItem, ErrorResultItem))
        Else
            Throw New NotImplementedException("Unknown type has been found !!")
        End If
        Return resultItem
    End Function

    ''' <summary>
    ''' Empties the result text of every item in all five files, so the " : " joins in
    ''' AccumulateResults start afresh for a new set of seeds.
    ''' </summary>
    Private Sub ClearAllResults(transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        Dim loRunSettings As RunSettings = transytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings
        ClearResults(loRunSettings.VResults.VNetworkResults)
        ClearResults(loRunSettings.VResults.VJourneyTimeResults)
        ClearResults(loRunSettings.VResults.VErrorResults)
        ClearResults(loRunSettings.VResults.VQueueResults)
        ClearResults(loRunSettings.VResults.VDelayResults)
    End Sub

    Private Sub ClearResults(resultsFile As IResultsFile)
        For Each loItem As IResultItem In resultsFile.ResultItem
            loItem.Result.ValueCsv = New List(Of String)
        Next
    End Sub

    Private Function CreateMessageCollector() As IMessageCollector
        ' VISSIM 7 and later are read through the COM reader; earlier versions are read from
        ' result files.
        If VissimFileHelper.ParseVersionNumber(vissimApp) >= 7 Then
            Return New VissimComResultReader(vissimApp)
        Else
            Return New VissimFileResultReader(vissimApp)
        End If
    End Function

    ''' <summary>
    ''' Position is the stop point moved to the centre of the head's lane. Direction points from
    ''' upstream to the stop point and has a length between 10 and 50.
    ''' </summary>
    Private Class StopBarGeometry
        Public Position As Vector3D
        Public Direction As Vector3D
    End Class

End Class
End Namespace
