' Converts between signal controller XML files and in-memory SignalController objects, in both
' directions. Both public entry points first read a template XML file into a dictionary of display
' states and signal sequences, then locate one controller element in the signal file. Loading
' picks a fixed-time ("prog") or stage-based ("stageProg") program, rebuilds each signal group's
' timeline from its cmds and fixedstates, and turns that timeline into green periods. Saving
' replaces the program at the target id, or moves the existing one to a free id, and regenerates
' every group's cmds and fixedstates from the green periods before writing the file back. The
' template dictionary is passed along as a parameter rather than kept as shared state.
Option Explicit On

Namespace TransytVissimLink

Friend Class SignalFileConverter

    ''' <summary>
    ''' Reads the template and the signal file, then delegates to the private overload that takes
    ''' the controller node. Each relative file name is joined to its folder, but a name that
    ''' already resolves to an existing file (absolute, or relative to the current directory) is
    ''' used as given. Load failures are rethrown as plain exceptions that carry the inner message.
    ''' </summary>
    Public Shared Function LoadSignalController(ByVal InputFolder As String, ByVal SigOutputFolder As String, ByVal Template As String, ByVal SigFile As String, ByVal SignalController As Integer, ByVal SignalProg As Integer) As SignalController

        Dim TemplateFullPath As String = String.Format("{0}\{1}", InputFolder, Template)
        If IO.File.Exists(Template) Then
            TemplateFullPath = Template
        End If

        Dim TemplateXmlDoc As New Xml.XmlDocument
        Try
            TemplateXmlDoc.Load(TemplateFullPath)
        Catch ex As Exception
            Throw New Exception(String.Format("Unable to load vissig config file: {0}" & vbCrLf & vbCrLf & "{1}", Template, ex.Message))
        End Try

        Dim SignalProgramTemplates As IDictionary(Of Integer, SignalSequence) = LoadSignalProgramSequences(TemplateXmlDoc)

        Dim SigFileFullPath As String = String.Format("{0}\{1}", SigOutputFolder, SigFile)
        If IO.File.Exists(SigFile) Then
            SigFileFullPath = SigFile
        End If

        Dim SigXmlDoc As New Xml.XmlDocument
        Try
            SigXmlDoc.Load(SigFileFullPath)
        Catch ex As Exception
            Throw New Exception(String.Format("Unable to load signal controller file: {0}" & vbCrLf & vbCrLf & "{1}", SigFileFullPath, ex.Message))
        End Try

        Dim SigCtrlNode As Xml.XmlNode = FindSignalController(SigXmlDoc, SignalController)
        If SigCtrlNode Is Nothing Then
            Throw New Exception(String.Format("Unable to find Signal Controller {0} in signal file {1}", SignalController, SigFile))
        End If

        Return LoadSignalController(SigCtrlNode, SignalProg, SignalProgramTemplates)

    End Function

    ''' <summary>
    ''' The XPath is relative to the document node, so it matches only a root "sc" element whose id
    ''' attribute equals the requested number. If none matches and the file has exactly one "sc"
    ''' root, that element is used even though its id differs. With no "sc" root, Item(0) yields
    ''' Nothing and the caller raises the "Unable to find" error. With more than one, the mapping is
    ''' ambiguous and an exception is thrown here.
    ''' </summary>
    Private Shared Function FindSignalController(ByVal xmlDocument As System.Xml.XmlDocument, ByVal signalController As Integer) As System.Xml.XmlNode

        Dim result As System.Xml.XmlNode = Nothing

        Dim sigCtrlXpath As String = String.Format("sc[@id='{0}']", signalController.ToString)
        result = xmlDocument.SelectSingleNode(sigCtrlXpath)

        If result Is Nothing Then
            Dim SigCtrlXNodes As Xml.XmlNodeList = xmlDocument.SelectNodes("sc")
            If SigCtrlXNodes.Count > 1 Then
                Throw New Exception("The .sig file contains more than one signal controller element, none of which match the Signal Controller ID. TRANSYT-VISSIM Link is unable to determine the relational mapping to the file.")
            End If
            result = SigCtrlXNodes.Item(0)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Uses the same template and signal-file loading as LoadSignalController and overwrites the
    ''' signal file in place, so the file must be writable. Callers pass a controller whose
    ''' SignalGroups, GreenPeriods and SignalSequence.BaseSequence are filled in. In practice this
    ''' means a controller built by LoadSignalController and then edited.
    ''' </summary>
    Public Shared Sub SaveSignalController(ByVal InputFolder As String, ByVal SigOutputFolder As String, ByVal Template As String, ByVal SigFile As String, ByVal SignalController As SignalController, ByVal SignalGroupProgId As Integer)

        Dim SigProgName As String = "TRANSYT Program"

        Dim TemplateFullPath As String = String.Format("{0}\{1}", InputFolder, Template)
        If IO.File.Exists(Template) Then
            TemplateFullPath = Template
        End If

        Dim TemplateXmlDoc As New Xml.XmlDocument
        Try
            TemplateXmlDoc.Load(TemplateFullPath)
        Catch ex As Exception
            Throw New Exception(String.Format("Unable to load vissig config file: {0}" & vbCrLf & vbCrLf & "{1}", Template, ex.Message))
        End Try

        Dim SignalProgramTemplates As IDictionary(Of Integer, SignalSequence) = LoadSignalProgramSequences(TemplateXmlDoc)

        Dim SigFileFullPath As String = String.Format("{0}\{1}", SigOutputFolder, SigFile)
        If IO.File.Exists(SigFile) Then
            SigFileFullPath = SigFile
        End If

        Dim SigXmlDoc As New Xml.XmlDocument
        Try
            SigXmlDoc.Load(SigFileFullPath)
        Catch ex As Exception
            Throw New Exception(String.Format("Unable to load signal controller file: {0}" & vbCrLf & vbCrLf & "{1}", SigFileFullPath, ex.Message))
        End Try

        Dim SigCtrlNode As Xml.XmlNode = FindSignalController(SigXmlDoc, SignalController.Id)
        If SigCtrlNode Is Nothing Then
            Throw New Exception(String.Format("Unable to find Signal Controller {0} in signal file {1}", SignalController.Id, SigFile))
        End If

        ' An existing program with the target id is handled by name. If it carries the SigProgName
        ' name, it is an earlier output of this method and is deleted. Otherwise it is moved to a
        ' free id, so the user's own program survives and the target id becomes available.
        Dim SigProgNode As Xml.XmlNode = FindAnySignalProgram(SigCtrlNode, SignalGroupProgId)
        If SigProgNode IsNot Nothing Then
            If SigProgNode.Attributes("name").InnerText = SigProgName Then
                SigProgNode.ParentNode.RemoveChild(SigProgNode)
                SigProgNode = Nothing
            Else
                IncrementSignalProgramIds(SigCtrlNode, SignalGroupProgId)
                SigProgNode = Nothing
            End If
        End If

        ' The new program starts with placeholder attributes, so cycletime, offset and name are
        ' set here. The Integer values are written to InnerText through implicit conversion to
        ' string.
        SigProgNode = AppendNewTransytProgramToSignalController(SigCtrlNode, SignalController, SignalGroupProgId)
        SigProgNode.Attributes("cycletime").InnerText = SignalController.cycletime
        SigProgNode.Attributes("offset").InnerText = 0
        SigProgNode.Attributes("name").InnerText = SigProgName

        PopulateSignalProgram(SigCtrlNode, SigProgNode, SignalProgramTemplates, SignalController)

        Try
            SigXmlDoc.Save(SigFileFullPath)
        Catch ex As Exception
            Throw New Exception(String.Format("Unable to write Signal Controller: {0} Signal File {1}" & vbCrLf & vbCrLf & "{2}", SignalController.Id, SigFileFullPath, ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Maps each display id to its state label, read from the first "signaldisplays" element found
    ''' one level below the given node. If a display id repeats, the later entry replaces the
    ''' earlier one. An id that is not numeric fails the implicit Integer conversion.
    ''' </summary>
    Private Shared Function LoadSignalStateSensors(ByVal xmlNode As System.Xml.XmlNode) As IDictionary(Of Integer, SignalDisplay)
        Dim result As New Dictionary(Of Integer, SignalDisplay)

        Dim SigDispNode As Xml.XmlNode = xmlNode.SelectSingleNode("*/signaldisplays")

        For Each dispNode As Xml.XmlNode In SigDispNode.SelectNodes("display")
            Dim dispid As Integer = dispNode.Attributes("id").InnerText
            Dim displabel As String = dispNode.Attributes("state").InnerText
            If result.ContainsKey(dispid) Then
                result.Remove(dispid)
            End If
            result.Add(dispid, New SignalDisplay(dispid, displabel))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds every signal sequence in the template as an ordered list of timing points, each with
    ''' its display and default duration. A state that names a display id absent from the displays
    ''' dictionary raises KeyNotFoundException. As with displays, a repeated sequence id keeps the
    ''' last definition.
    ''' </summary>
    Private Shared Function LoadSignalProgramSequences(ByVal xmlNode As System.Xml.XmlNode) As IDictionary(Of Integer, SignalSequence)
        Dim SigDisplays As IDictionary(Of Integer, SignalDisplay) = LoadSignalStateSensors(xmlNode)
        Dim result As New Dictionary(Of Integer, SignalSequence)
        Dim SigSeqsNode As Xml.XmlNode = xmlNode.SelectSingleNode("*/signalsequences")

        For Each sigSeqNode As Xml.XmlNode In SigSeqsNode.SelectNodes("signalsequence")
            Dim sigSeqId As Integer = sigSeqNode.Attributes("id").InnerText
            Dim sigSeqName As String = sigSeqNode.Attributes("name").InnerText
            Dim sigStates As New List(Of SignalTimingPoint)
            For Each stateNode As Xml.XmlNode In sigSeqNode.SelectNodes("state")
                Dim dispid As Integer = stateNode.Attributes("display").InnerText
                Dim initDur As Integer = stateNode.Attributes("defaultDuration").InnerText
                Dim sigDispla As SignalDisplay = SigDisplays(dispid)
                sigStates.Add(New SignalTimingPoint(sigDispla, initDur))
            Next

            If result.ContainsKey(sigSeqId) Then
                result.Remove(sigSeqId)
            End If
            result.Add(sigSeqId, New SignalSequence(sigSeqId, sigSeqName, sigStates))

        Next

        Return result
    End Function

    ''' <summary>
    ''' Picks the requested program, or falls back to the first program after showing an information
    ''' message box. The element name then chooses the loader: "prog" gives fixed-time, "stageProg"
    ''' gives stage-based. A controller with no programs at all throws.
    ''' </summary>
    Private Shared Function LoadSignalController(ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal signalProg As Integer, ByVal sigProgTemplates As IDictionary(Of Integer, SignalSequence)) As SignalController
        Dim signalPlan As Xml.XmlNode = FindAnySignalProgram(xmlSigCtrl, signalProg)
        Dim intergreensDefined As Boolean = xmlSigCtrl.SelectSingleNode("intergreenmatrices").HasChildNodes
        If signalPlan Is Nothing Then
            signalPlan = FindFirstSignalProgram(xmlSigCtrl)
            If signalPlan IsNot Nothing Then
                ' Signal Program does not exist on Signal Controller - Use first Signal Program
                MsgBox(String.Format("Signal Controller {0} - Unable to find Signal Program {1} - Using Signal Program {2}", _
                                     xmlSigCtrl.Attributes("id").InnerText, signalProg, signalPlan.Attributes("id").InnerText), _
                       MsgBoxStyle.Information)
            Else
                Throw New Exception(String.Format("Unable to find any Signal Programs for Signal Controller {0}.", xmlSigCtrl.Attributes("id").InnerText))
            End If
        End If

        Dim result As SignalController = Nothing
        Select Case signalPlan.LocalName
            Case "prog"
                result = LoadSignalControllerFixedTime(xmlSigCtrl, signalPlan, sigProgTemplates)
            Case "stageProg"
                result = LoadSignalControllerActuated(xmlSigCtrl, signalPlan, sigProgTemplates)
            Case Else
                Throw New Exception(String.Format("Cannot Find Signal Controller {0} in signal file.", xmlSigCtrl.Attributes("id").InnerText))
        End Select

        Return result
    End Function

    ''' <summary>
    ''' For each "sg" declared on the controller, finds that group's entry in the program and loads
    ''' its timeline, then derives the green periods using the program's cycle time. The id passed
    ''' on as signalPlanId is the controller's own id attribute. A group with no entry in the
    ''' program stops the whole load with an exception.
    ''' </summary>
    Private Shared Function LoadSignalControllerFixedTime(ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal xmlSignalPlan As System.Xml.XmlNode, ByVal sigProgTemplates As IDictionary(Of Integer, SignalSequence)) As SignalController
        Dim signalPlanId As Integer = xmlSigCtrl.Attributes("id").InnerText
        Dim cycletime As Integer = xmlSignalPlan.Attributes("cycletime").InnerText
        Dim offset As Integer = xmlSignalPlan.Attributes("offset").InnerText
        Dim signalPlanName As String = xmlSignalPlan.Attributes("name").InnerText

        Dim SignalGroups As New Dictionary(Of Integer, SignalGroup)

        Dim sigGrpsXNode As Xml.XmlNode = xmlSigCtrl.SelectSingleNode("sgs")
        For Each signalGroupXNode As Xml.XmlNode In sigGrpsXNode.SelectNodes("sg")
            Dim signalGroupId As Integer = signalGroupXNode.Attributes("id").InnerText
            Dim sigCtrlSigGrpPlan As Xml.XmlNode = xmlSignalPlan.SelectSingleNode(String.Format("sgs/sg[@sg_id='{0}']", signalGroupId))
            If sigCtrlSigGrpPlan IsNot Nothing Then
                Dim signalSequence As SignalProgram = LoadSignalSequence(sigProgTemplates, sigCtrlSigGrpPlan)
                Dim GreenPeriods As List(Of SignalGroupGreenPeriod) = GetGreenPeriods(signalSequence, cycletime, signalPlanId, signalGroupId)
                If SignalGroups.ContainsKey(signalGroupId) Then
                    SignalGroups.Remove(signalGroupId)
                End If
                SignalGroups.Add(signalGroupId, New SignalGroup(signalGroupId, GreenPeriods, signalSequence))
            Else
                Throw New Exception("Unable to find Signal Group Program XmlNode")
            End If
        Next

        Return New SignalController(signalPlanId, SignalGroups, cycletime)

    End Function

    ''' <summary>
    ''' Unlike the fixed-time loader, there is no per-group entry in a stage-based program. Each
    ''' group's timeline is assembled from the interstage transitions by LoadActuatedSignalSequence.
    ''' </summary>
    Private Shared Function LoadSignalControllerActuated(ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal xmlSignalPlan As System.Xml.XmlNode, ByVal sigProgTemplates As IDictionary(Of Integer, SignalSequence)) As SignalController
        Dim signalPlanId As Integer = xmlSigCtrl.Attributes("id").InnerText
        Dim cycletime As Integer = xmlSignalPlan.Attributes("cycletime").InnerText
        Dim offset As Integer = xmlSignalPlan.Attributes("offset").InnerText
        Dim signalPlanName As String = xmlSignalPlan.Attributes("name").InnerText

        Dim SignalGroups As New Dictionary(Of Integer, SignalGroup)

        Dim sigGrpsXNode As Xml.XmlNode = xmlSigCtrl.SelectSingleNode("sgs")
        For Each signalGroupXNode As Xml.XmlNode In sigGrpsXNode.SelectNodes("sg")
            Dim signalGroupId As Integer = signalGroupXNode.Attributes("id").InnerText
            Dim signalSequence As SignalProgram = LoadActuatedSignalSequence(sigProgTemplates, xmlSigCtrl, xmlSignalPlan, signalGroupId)
            Dim GreenPeriods As List(Of SignalGroupGreenPeriod) = GetGreenPeriods(signalSequence, cycletime, signalPlanId, signalGroupId)
            If SignalGroups.ContainsKey(signalGroupId) Then
                SignalGroups.Remove(signalGroupId)
            End If
            SignalGroups.Add(signalGroupId, New SignalGroup(signalGroupId, GreenPeriods, signalSequence))
        Next

        Return New SignalController(signalPlanId, SignalGroups, cycletime)
    End Function

    ''' <summary>
    ''' For every interstage in the program, looks up the interstage program whose id equals the
    ''' interstage's display attribute. It reads the from-stage and to-stage of that program and
    ''' checks whether this group is activated in each stage. "ON" maps to Green and "OFF" to Red;
    ''' any other value throws. It also loads this group's sequence inside the interstage program.
    ''' Missing stage or activation elements surface as null reference errors.
    ''' </summary>
    Private Shared Function LoadActuatedSignalSequence(ByVal sigProgTemplates As IDictionary(Of Integer, SignalSequence), ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal xmlSignalPlan As System.Xml.XmlNode, ByVal sigGroupId As Integer) As SignalProgram
        Dim intstageProgs As New List(Of InterstageTransition)

        Dim interstageProgsXNode As Xml.XmlNode = xmlSigCtrl.SelectSingleNode("interstageProgs")
        Dim stgsXNode As Xml.XmlNode = xmlSigCtrl.SelectSingleNode("stages")

        Dim interstages As Xml.XmlNode = xmlSignalPlan.SelectSingleNode("interstages")
        For Each InterstageXNode As Xml.XmlNode In interstages.SelectNodes("interstage")
            Dim interstageDisplay As Integer = InterstageXNode.Attributes("display").InnerText
            Dim interstageBegin As Integer = InterstageXNode.Attributes("begin").InnerText
            Dim intstageProgXm As Xml.XmlNode = interstageProgsXNode.SelectSingleNode(String.Format("interstageProg[@id='{0}']", interstageDisplay))
            Dim fromstage As Integer = intstageProgXm.Attributes("fromStage").InnerText
            Dim toStage As Integer = intstageProgXm.Attributes("toStage").InnerText
            Dim fromStageSgAct As Xml.XmlNode = stgsXNode.SelectSingleNode(String.Format("stage[@id='{0}']/activations/activation[@sg_id='{1}']", fromstage, sigGroupId))
            Dim toStageSgAct As Xml.XmlNode = stgsXNode.SelectSingleNode(String.Format("stage[@id='{0}']/activations/activation[@sg_id='{1}']", toStage, sigGroupId))

            Dim sigGrpInterstageProgXNode As Xml.XmlNode = intstageProgXm.SelectSingleNode(String.Format("sgs/sg[@sg_id='{0}']", sigGroupId))
            Dim interstageCondition_FromStageAct As SignalAspect = SignalAspect.Red
            Select Case fromStageSgAct.Attributes("activation").InnerText
                Case "ON"
                    interstageCondition_FromStageAct = SignalAspect.Green
                Case "OFF"
                    interstageCondition_FromStageAct = SignalAspect.Red
                Case Else
                    Throw New Exception("Unknown Activation State")
            End Select

            Dim interstageCondition_ToStageAct As SignalAspect = SignalAspect.Red
            Select Case toStageSgAct.Attributes("activation").InnerText
                Case "ON"
                    interstageCondition_ToStageAct = SignalAspect.Green
                Case "OFF"
                    interstageCondition_ToStageAct = SignalAspect.Red
                Case Else
                    Throw New Exception("Unknown Activation State")
            End Select

            Dim interstageCondition_interstageProg As SignalProgram = LoadSignalSequence(sigProgTemplates, sigGrpInterstageProgXNode)
            intstageProgs.Add(New InterstageTransition(interstageBegin, interstageCondition_interstageProg, interstageCondition_FromStageAct, interstageCondition_ToStageAct))
        Next

        ' Orders the transitions using InterstageTransition's own comparison. The timeline below
        ' is then built in that order.
        intstageProgs.Sort()

        Dim resultTimingInfo As New List(Of SignalTimingPoint)
        Dim resultBSS As SignalSequence = Nothing

        ' Only transitions where the group actually changes state add points. For those, the walk
        ' skips forward to the first point after the start whose state equals FromState. It then
        ' copies every later point up to and including the first one in ToState, shifting timed
        ' points by the interstage begin. Example: begin 20 and a copied green point at 3 gives
        ' 23. resultBSS takes the base sequence of the last changing transition and stays Nothing
        ' if the group never changes.
        For Each intstageProg As InterstageTransition In intstageProgs
            If intstageProg.FromState <> intstageProg.ToState Then
                resultBSS = intstageProg.sequence.BaseSequence
                Dim stageEnd As SignalTimingPoint = intstageProg.sequence.SignalTimingInfoFirst
                Dim sigTiming As SignalTimingPoint

                Do
                    stageEnd = intstageProg.sequence.GetNext(stageEnd)
                Loop Until stageEnd.SignalDisplay.StateTransyt = intstageProg.FromState

                Do
                    stageEnd = intstageProg.sequence.GetNext(stageEnd)
                    sigTiming = stageEnd.Copy()

                    If sigTiming.TimePresent Then
                        sigTiming.SetTime(sigTiming.Time + intstageProg.begin)
                    End If

                    resultTimingInfo.Add(sigTiming)
                Loop Until stageEnd.SignalDisplay.StateTransyt = intstageProg.ToState
            End If
        Next

        Return New SignalProgram("Signal Program", resultTimingInfo, resultBSS)

    End Function

    ''' <summary>
    ''' The signal_sequence attribute must name a template sequence id; otherwise the dictionary
    ''' lookup throws.
    ''' </summary>
    Private Shared Function LoadSignalSequence(ByVal sigProgTemplates As IDictionary(Of Integer, SignalSequence), ByVal sigGrpPlanProgXNode As System.Xml.XmlNode) As SignalProgram
        Dim signalSequenceId As Integer = sigGrpPlanProgXNode.Attributes("signal_sequence").InnerText

        Dim adapSeq As SignalSequence = sigProgTemplates.Item(signalSequenceId)

        ' Define signalGroupSequence
        Dim cmdsXNode As Xml.XmlNode = sigGrpPlanProgXNode.SelectSingleNode("cmds")
        Dim stateXNode As Xml.XmlNode = sigGrpPlanProgXNode.SelectSingleNode("fixedstates")

        ' The repeat count is the largest number of cmds that share one display, and is at least
        ' 1. Example: cmds on displays 3,1,3,1 give 2, so the program is built from the base
        ' sequence with a count of 2.
        Dim cmdStateCount As Integer = 1
        For Each sigCmdXNode As Xml.XmlNode In cmdsXNode.SelectNodes("cmd")
            Dim displayNumber As Integer = sigCmdXNode.Attributes("display").InnerText
            cmdStateCount = Math.Max(cmdStateCount, cmdsXNode.SelectNodes(String.Format("cmd[@display='{0}']", displayNumber)).Count)
        Next
        Dim signalGroupSequence As New SignalProgram(adapSeq, cmdStateCount)

        ' Populate sequence with cmds
        Dim sqCurrentState As SignalTimingPoint = signalGroupSequence.SignalTimingInfoFirst
        Dim firstCmd As Boolean = True
        ' Cmds are matched in document order. After the first cmd, the cursor always moves past
        ' the previously timed point and then on to the next point with the cmd's display. Cmds
        ' must therefore follow the sequence order, or a later cmd lands on a later repetition.
        For Each sigCmdXNode As Xml.XmlNode In cmdsXNode.SelectNodes("cmd")
            Dim displayNumber As Integer = sigCmdXNode.Attributes("display").InnerText
            Dim dispBegin As Integer = sigCmdXNode.Attributes("begin").InnerText
            If Not firstCmd Then
                sqCurrentState = signalGroupSequence.GetNext(sqCurrentState)
            End If
            firstCmd = False
            While sqCurrentState.SignalDisplay.id <> displayNumber
                sqCurrentState = signalGroupSequence.GetNext(sqCurrentState)
            End While
            sqCurrentState.SetTime(dispBegin)
        Next

        ' Populate sequence with fixed state times
        For Each sigFixedStateXNode As Xml.XmlNode In stateXNode.SelectNodes("fixedstate")
            Dim displayNum As Integer = sigFixedStateXNode.Attributes("display").InnerText
            Dim dispTime As Integer = sigFixedStateXNode.Attributes("duration").InnerText

            For Each timingInfo In signalGroupSequence.SignalTimingInfo
                If timingInfo.SignalDisplay.id = displayNum Then
                    timingInfo.SetDuration(dispTime)
                End If
            Next
        Next
        Return signalGroupSequence
    End Function

    ''' <summary>
    ''' Green starts and red starts are both reduced into the range 0 to cycletime-1 by adding one
    ''' cycle when negative and then taking the remainder.
    ''' </summary>
    Private Shared Function GetGreenPeriods(ByVal SignalSequence As ISignalTimeline, ByVal cycletime As Integer, ByVal signalControllerId As Integer, ByVal signalGroupId As Integer) As List(Of SignalGroupGreenPeriod)
        Dim RedPresent As Boolean = False
        Dim GreenPresent As Boolean = False

        For Each sstimeinfo In SignalSequence.SignalTimingInfo
            If sstimeinfo.SignalDisplay.StateTransyt = SignalAspect.Red Then
                RedPresent = True
            End If
            If sstimeinfo.SignalDisplay.StateTransyt = SignalAspect.Green Then
                GreenPresent = True
            End If
        Next

        ' A timeline that is only red, or only green, yields no green periods. One with neither
        ' red nor green is rejected. Only timelines that contain both continue to the period walk.
        If Not RedPresent And GreenPresent Then
            Return New List(Of SignalGroupGreenPeriod)
        ElseIf RedPresent And Not GreenPresent Then
            Return New List(Of SignalGroupGreenPeriod)
        ElseIf Not (RedPresent And GreenPresent) Then
            Throw New Exception(String.Format("Permanent Off Green/Red signal sequence has been found in Vissim. Please remove any of this sequence from Signal Group in Vissim.  Signal Controller {0}, Signal Group {1}.", signalControllerId, signalGroupId))
        End If

        Dim GreenPeriods As New List(Of SignalGroupGreenPeriod)

        Dim CurrentState As SignalTimingPoint = SignalSequence.SignalTimingInfoFirst

        Dim FirstGreenStart As SignalTimingPoint = Nothing
        ' Moves to the first green point. FirstGreenStart is recorded on the first pass of the
        ' loop below, which ends when the walk comes back to that point. This relies on GetNext
        ' returning to it after cycling through the timeline.
        While (CurrentState.SignalDisplay.StateTransyt <> SignalAspect.Green)
            CurrentState = SignalSequence.GetNext(CurrentState)
        End While

        While Not CurrentState.Equals(FirstGreenStart)
            If FirstGreenStart Is Nothing Then
                FirstGreenStart = CurrentState
            End If

            If CurrentState.TimePresent Then

                ' The start time of the green point, normalised into the cycle. Example: cycle 60
                ' and a time of -5 gives 55.
                Dim GreenStartMs As Integer = CurrentState.Time
                If GreenStartMs < 0 Then
                    GreenStartMs += cycletime
                End If
                GreenStartMs = GreenStartMs Mod cycletime

                Dim CurrentGreenDuration As Integer = 0

                ' From the green point, the walk goes to the next red point and sums the durations
                ' of the amber points passed on the way. The green period ends where the amber
                ' begins, not at the red.
                While Not CurrentState.SignalDisplay.StateTransyt = SignalAspect.Red
                    If CurrentState.SignalDisplay.StateTransyt = SignalAspect.Amber Then
                        CurrentGreenDuration += CurrentState.Duration
                    End If
                    CurrentState = SignalSequence.GetNext(CurrentState)
                End While

                If CurrentState.TimePresent Then
                    ' Example: red at 40 with 3 of amber before it gives a red start of 37. In
                    ' cycle 60 the period added is (55, 37), which wraps past zero.
                    Dim RedStartMs As Integer = CurrentState.Time - CurrentGreenDuration

                    If RedStartMs < 0 Then
                        RedStartMs += cycletime
                    End If
                    RedStartMs = RedStartMs Mod cycletime

                    GreenPeriods.Add(New SignalGroupGreenPeriod(GreenStartMs, RedStartMs, Visibility.Visible))
                Else
                    Throw New Exception(String.Format("Missing Red Time in Vissim for Red Start on Signal Controller {0}, Signal Group {1}.  If this persists, delete the TRANSYT signal program from the Vissim file and then try again.", signalControllerId, signalGroupId))
                End If
            Else
                Throw New Exception(String.Format("Missing Green Time in Vissim for Green Start on Signal Controller {0}, Signal Group {1}.  If this persists, delete the TRANSYT signal program from the Vissim file and then try again.", signalControllerId, signalGroupId))
            End If

            ' Advances to the next green point so that each green phase in the timeline produces
            ' one period.
            While (CurrentState.SignalDisplay.StateTransyt <> SignalAspect.Green)
                CurrentState = SignalSequence.GetNext(CurrentState)
            End While
        End While

        Return GreenPeriods

    End Function

    ''' <summary>
    ''' Looks for the id among fixed-time programs first, then among stage-based programs. If both
    ''' kinds use the same id, the fixed-time one wins. Returns Nothing when neither has it.
    ''' </summary>
    Private Shared Function FindAnySignalProgram(ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal signalProg As Integer) As Xml.XmlNode
        Dim result As Xml.XmlNode

        Dim FixedTime As Xml.XmlNode = xmlSigCtrl.SelectSingleNode(String.Format("progs/prog[@id='{0}']", signalProg))
        Dim Actuated As Xml.XmlNode = xmlSigCtrl.SelectSingleNode(String.Format("stageProgs/stageProg[@id='{0}']", signalProg))
        If FixedTime IsNot Nothing Then
            result = FixedTime
        ElseIf Actuated IsNot Nothing Then
            result = Actuated
        Else
            result = Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the first fixed-time program in document order, or, if there is none, the first
    ''' stage-based program.
    ''' </summary>
    Private Shared Function FindFirstSignalProgram(ByVal xmlSigCtrl As System.Xml.XmlNode) As Xml.XmlNode
        Dim result As Xml.XmlNode

        Dim FixedTime As Xml.XmlNode = xmlSigCtrl.SelectSingleNode(String.Format("progs/prog"))
        Dim Actuated As Xml.XmlNode = xmlSigCtrl.SelectSingleNode(String.Format("stageProgs/stageProg"))
        If FixedTime IsNot Nothing Then
            result = FixedTime
        ElseIf Actuated IsNot Nothing Then
            result = Actuated
        Else
            result = Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gives the program at signalProg the smallest unused id above it. Example: ids 1, 2 and 3
    ''' exist and signalProg is 1, so 2 and 3 are taken, 4 is free, and program 1 becomes 4.
    ''' </summary>
    Private Shared Sub IncrementSignalProgramIds(ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal signalProg As Integer)
        Dim Program As Xml.XmlNode = FindAnySignalProgram(xmlSigCtrl, signalProg)
        If Program IsNot Nothing Then
            Dim newSignalProgNumber As Integer = signalProg
            Dim TestProgram As Xml.XmlNode = Nothing
            Do
                newSignalProgNumber += 1
                TestProgram = FindAnySignalProgram(xmlSigCtrl, newSignalProgNumber)
            Loop Until TestProgram Is Nothing

            Program.Attributes("id").InnerText = newSignalProgNumber
        End If
    End Sub

    Private Shared Function AppendNewTransytProgramToSignalController(ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal signalProg As SignalController, ByVal signalGroupProgId As Integer) As Xml.XmlNode
        ' Append new Signal Plan
        Dim progs As Xml.XmlNode = xmlSigCtrl.SelectSingleNode(String.Format("progs"))
        ' Appending through InnerXml reparses the whole "progs" content. This is why the new prog
        ' is selected again by id instead of being kept from the string.
        progs.InnerXml &= String.Format("<prog id=""{0}"" cycletime=""0"" switchpoint=""0"" offset=""0"" intergreens=""0"" name=""""><sgs></sgs></prog>", signalGroupProgId)
        Dim sigProgXmlNode As Xml.XmlNode = progs.SelectSingleNode(String.Format("prog[@id='{0}']", signalGroupProgId))

        ' Append template node for each signal group - blank by default
        Dim sigGrps As Xml.XmlNode = sigProgXmlNode.SelectSingleNode(String.Format("sgs", signalGroupProgId))
        For Each signalGroup As SignalGroup In signalProg.SignalGroups.Values
            ' Each group of the controller gets an empty entry. The signal_sequence value written
            ' here is later replaced in PopulateSignalProgram by the group's base sequence id.
            sigGrps.InnerXml &= String.Format("<sg sg_id=""{0}"" signal_sequence=""{1}""><cmds></cmds><fixedstates></fixedstates></sg>", signalGroup.Id, 3)
        Next

        Return sigProgXmlNode
    End Function

    ''' <summary>
    ''' Every group in the controller object must exist both in the controller element's "sgs" and
    ''' in the new program's entries; otherwise an exception stops the save. The file is only
    ''' written after all groups succeed.
    ''' </summary>
    Private Shared Sub PopulateSignalProgram(ByVal xmlSigCtrl As System.Xml.XmlNode, ByVal xmlSigProg As System.Xml.XmlNode, ByVal sigProgTemplates As IDictionary(Of Integer, SignalSequence), ByVal signalController As SignalController)
        Dim signalSequenceData As Xml.XmlNode = xmlSigCtrl.SelectSingleNode("sgs")

        For Each signalGroup In signalController.SignalGroups.Values
            If (signalSequenceData.SelectSingleNode(String.Format("sg[@id='{0}']", signalGroup.Id)) IsNot Nothing) Then
                Dim planSequence As Xml.XmlNode = xmlSigProg.SelectSingleNode(String.Format("sgs/sg[@sg_id='{0}']", signalGroup.Id))
                If planSequence IsNot Nothing Then
                    planSequence.Attributes("signal_sequence").InnerText = signalGroup.SignalSequence.BaseSequence.id
                    PopulateSignalGroupInformation(planSequence, signalController.cycletime, signalGroup)
                Else
                    Throw New Exception("Unable to find Signal Group Program XmlNode")
                End If
            Else
                Throw New Exception("Unable to find Signal Group XmlNode")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the group's timeline from its base sequence, with one repetition per green period.
    ''' Untimed points copy their duration from the loaded timeline, matched by display id. Each
    ''' green period then sets a green start and a red start on the new timeline.
    ''' </summary>
    Private Shared Sub PopulateSignalGroupInformation(ByVal sigGrpDetXNode As System.Xml.XmlNode, ByVal cycletime As Integer, ByVal sigGrup As SignalGroup)
        Dim xmlCmds As Xml.XmlNode = sigGrpDetXNode.SelectSingleNode("cmds")
        Dim xmlFixedStates As Xml.XmlNode = sigGrpDetXNode.SelectSingleNode("fixedstates")

        Dim cmdStateCount As Integer = sigGrup.GreenPeriods.Count
        Dim signalGroupSequence As New SignalProgram(sigGrup.SignalSequence.BaseSequence, cmdStateCount)

        For Each adapTimes As SignalTimingPoint In sigGrup.SignalSequence.SignalTimingInfo
            If Not adapTimes.TimePresent Then
                For Each sqTimes As SignalTimingPoint In signalGroupSequence.SignalTimingInfo
                    If sqTimes.SignalDisplay.id = adapTimes.SignalDisplay.id Then
                        sqTimes.SetDuration(adapTimes.Duration)
                    End If
                Next
            End If
        Next

        ' The cursor is carried on from one period to the next, so green periods fill successive
        ' green points in list order.
        Dim sqCurrentState As SignalTimingPoint = signalGroupSequence.SignalTimingInfoFirst
        For Each greenPeriod As SignalGroupGreenPeriod In sigGrup.GreenPeriods
            While sqCurrentState.SignalDisplay.StateTransyt <> SignalAspect.Green
                sqCurrentState = signalGroupSequence.GetNext(sqCurrentState)
            End While
            sqCurrentState.SetTime(greenPeriod.GreenStartMs)

            Dim RedIntergreenTime As Integer = 0
            While Not sqCurrentState.SignalDisplay.StateTransyt = SignalAspect.Red
                If sqCurrentState.SignalDisplay.StateTransyt = SignalAspect.Amber Then
                    RedIntergreenTime += sqCurrentState.Duration
                End If
                sqCurrentState = signalGroupSequence.GetNext(sqCurrentState)
            End While
            ' Adds the amber time back onto the green end to get the red start, which undoes the
            ' subtraction in GetGreenPeriods. Example: end 37 with 3 of amber gives 40; end 58
            ' with 4 in cycle 60 gives 62 mod 60 = 2.
            Dim CorrectedRedEnd As Integer = greenPeriod.GreenEndMs + RedIntergreenTime

            CorrectedRedEnd = CorrectedRedEnd Mod cycletime
            sqCurrentState.SetTime(CorrectedRedEnd)
        Next

        ' Reset cmds and fixedstates
        xmlCmds.InnerXml = ""
        ' Both lists are cleared and regenerated. Timed points become cmds with their begin time,
        ' and untimed points become fixedstates with their duration.
        xmlFixedStates.InnerXml = ""
        For Each sigTiming In signalGroupSequence.SignalTimingInfo
            If sigTiming.TimePresent Then
                xmlCmds.InnerXml &= String.Format("<cmd display='{0}' begin='{1}' />", sigTiming.SignalDisplay.id, sigTiming.Time)
            Else
                xmlFixedStates.InnerXml &= String.Format("<fixedstate display='{0}' duration='{1}' />", sigTiming.SignalDisplay.id, sigTiming.Duration)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the distinct cycle times of the controllers, in the order they are first
    ''' encountered.
    ''' </summary>
    Private Function GetCycleTimes(ByVal sigs As IDictionary(Of Integer, SignalController)) As IList(Of Integer)
        Dim result As New List(Of Integer)
        For Each sig In sigs.Values
            If Not result.Contains(sig.cycletime) Then
                result.Add(sig.cycletime)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns a new dictionary with the same keys, holding only the controllers whose cycle time
    ''' equals the given value.
    ''' </summary>
    Private Function FilterByCycleTime(ByVal sigs As IDictionary(Of Integer, SignalController), ByVal cycletime As Integer) As IDictionary(Of Integer, SignalController)
        Dim result As New Dictionary(Of Integer, SignalController)
        For Each kvp In sigs
            If kvp.Value.cycletime = cycletime Then
                result.Add(kvp.Key, kvp.Value)
            End If
        Next
        Return result
    End Function

End Class

End Namespace
