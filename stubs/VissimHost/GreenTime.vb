' Stand-in for the microsimulator's signal control (see Vissim.vb): reads a signal group's
' effective green in its controller's current fixed-time program from the signal files.

''' <summary>
''' The cycle time and the effective green (ms) of one signal group in program ProgNo of its
''' controller (the first program when that one is missing). The displays' states come from
''' SupplyFile1, the program from SupplyFile2. Each green command runs until the next red command
''' (round the cycle), less the group's amber fixed state.
''' </summary>
Friend Class GreenTime

    Public Property CycleMs As Double
    Public Property GreenMs As Double

    Public Shared Function Read(group As SignalGroupObject) As GreenTime
        Dim controller As SignalControllerObject = group.SC
        Dim displays As New Xml.XmlDocument
        displays.Load(CStr(controller.AttValue("SupplyFile1")))
        Dim states As New Dictionary(Of String, String)
        For Each display As Xml.XmlElement In displays.SelectNodes("/*/signaldisplays/display")
            states(display.GetAttribute("id")) = display.GetAttribute("state").ToUpperInvariant()
        Next

        Dim signalFile As New Xml.XmlDocument
        signalFile.Load(CStr(controller.AttValue("SupplyFile2")))
        Dim program As Xml.XmlElement = DirectCast(signalFile.SelectSingleNode(String.Format("/sc/progs/prog[@id='{0}']", controller.AttValue("ProgNo"))), Xml.XmlElement)
        If program Is Nothing Then program = DirectCast(signalFile.SelectSingleNode("/sc/progs/prog"), Xml.XmlElement)

        Dim result As New GreenTime With {.CycleMs = CDbl(program.GetAttribute("cycletime"))}
        Dim groupProgram As Xml.XmlNode = program.SelectSingleNode(String.Format("sgs/sg[@sg_id='{0}']", group.AttValue("No")))
        If groupProgram Is Nothing Then Return result

        Dim amberMs As Double = 0
        For Each fixedState As Xml.XmlElement In groupProgram.SelectNodes("fixedstates/fixedstate")
            If states(fixedState.GetAttribute("display")) = "AMBER" Then amberMs = Math.Max(amberMs, CDbl(fixedState.GetAttribute("duration")))
        Next

        Dim commands = groupProgram.SelectNodes("cmds/cmd").Cast(Of Xml.XmlElement)() _
            .Select(Function(command) New With {.State = states(command.GetAttribute("display")), .Begin = CDbl(command.GetAttribute("begin"))}) _
            .OrderBy(Function(command) command.Begin).ToList()
        For index As Integer = 0 To commands.Count - 1
            If commands(index).State <> "GREEN" Then Continue For
            For offset As Integer = 1 To commands.Count
                Dim following = commands((index + offset) Mod commands.Count)
                If following.State = "RED" Then
                    Dim greenMs As Double = (following.Begin - commands(index).Begin + result.CycleMs) Mod result.CycleMs
                    result.GreenMs += Math.Max(0, greenMs - amberMs)
                    Exit For
                End If
            Next
        Next
        Return result
    End Function

End Class
