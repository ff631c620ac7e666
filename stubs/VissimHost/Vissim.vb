' Stand-in for the traffic microsimulator that the TRANSYT link drives through COM as
' CreateObject("VISSIM.Vissim"). There is no COM here: CreateObject makes the class whose ProgId
' fits from the assemblies beside the program, so this library is built into the program's folder.
' It has only what the link calls late bound: AttValue (version and folders), LoadNet, Net (links
' with lanes and points, signal controllers with their groups, signal heads, delay, queue and
' travel-time measurements), Evaluation, Graphics and Simulation.RunContinuous.
'
' The network file it loads is XML: <network> with <links> of <link No NumLanes Width Flow SatFlow
' Speed> holding <point X Y> elements, <signalControllers> of <signalController No Type
' SupplyFile1 SupplyFile2 ProgNo> and <signalHeads> of <signalHead No Pos Link Lane SC SG>. The
' supply files are signal-controller XML files (relative to the network file); the controller's
' groups come from their <sgs>, and each run reads the timings of program ProgNo from them, so
' the timings the link writes there change the next run's measurements (Simulation.vb).

Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("VISSIM.Vissim")>
Public Class Vissim
    Inherits NetObject

    Public ReadOnly Property Net As New Net
    Public ReadOnly Property Evaluation As New NetObject
    Public ReadOnly Property Graphics As New NetworkWindows
    Public ReadOnly Property Simulation As Simulation

    Friend NetworkFile As String

    Public Sub New()
        AttValue("VERSION") = "Vissim 11.00-01 (stand-in)"
        AttValue("EXEFOLDER") = Path.GetDirectoryName(GetType(Vissim).Assembly.Location)
        Simulation = New Simulation(Me)
    End Sub

    Public Sub LoadNet(networkFile As String, additive As Object)
        Dim document As New Xml.XmlDocument
        document.Load(networkFile)
        Me.NetworkFile = Path.GetFullPath(networkFile)
        Dim folder As String = Path.GetDirectoryName(Me.NetworkFile)
        AttValue("WORKINGFOLDER") = folder

        For Each element As Xml.XmlElement In document.SelectNodes("/network/links/link")
            Dim link As New Link
            link.ReadAttributes(element)
            For laneNo As Integer = 1 To CInt(link.AttValue("NumLanes"))
                Dim lane As New Lane With {.Link = link}
                lane.AttValue("No") = laneNo
                lane.AttValue("Width") = link.AttValue("Width")
                link.Lanes.Items.Add(lane)
            Next
            For Each pointElement As Xml.XmlElement In element.SelectNodes("point")
                Dim point As New NetObject
                point.ReadAttributes(pointElement)
                link.Points3D.Items.Add(point)
            Next
            Net.Links.Items.Add(link)
        Next

        For Each element As Xml.XmlElement In document.SelectNodes("/network/signalControllers/signalController")
            Dim controller As New SignalControllerObject
            controller.ReadAttributes(element)
            controller.AttValue("SupplyFile1") = Path.Combine(folder, CStr(controller.AttValue("SupplyFile1")))
            controller.AttValue("SupplyFile2") = Path.Combine(folder, CStr(controller.AttValue("SupplyFile2")))
            Dim signalFile As New Xml.XmlDocument
            signalFile.Load(CStr(controller.AttValue("SupplyFile2")))
            For Each groupElement As Xml.XmlElement In signalFile.SelectNodes("/sc/sgs/sg")
                Dim group As New SignalGroupObject With {.SC = controller}
                group.AttValue("No") = CInt(groupElement.GetAttribute("id"))
                controller.SGs.Items.Add(group)
            Next
            Net.SignalControllers.Items.Add(controller)
        Next

        For Each element As Xml.XmlElement In document.SelectNodes("/network/signalHeads/signalHead")
            Dim head As New SignalHead
            head.ReadAttributes(element)
            Dim link As Link = DirectCast(Net.Links.ItemByKey(head.AttValue("Link")), Link)
            head.Lane = DirectCast(link.Lanes.ItemByKey(head.AttValue("Lane")), Lane)
            Dim controller As SignalControllerObject = DirectCast(Net.SignalControllers.ItemByKey(head.AttValue("SC")), SignalControllerObject)
            head.SG = DirectCast(controller.SGs.ItemByKey(head.AttValue("SG")), SignalGroupObject)
            Net.SignalHeads.Items.Add(head)
        Next

        Simulation.AddMeasurements()
    End Sub

End Class
