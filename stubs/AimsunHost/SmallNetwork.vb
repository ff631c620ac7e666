' Stand-in for the traffic simulator's network model (used by the AimsunHost stand-in program): a
' small network of three signalled junctions with their signal groups, green periods and signal
' heads, two fixed time control plans, two experiments, the roads of the overlay, and a simple
' delay model that turns the current signal timings into run results.

''' <summary>
''' The network the simulator stand-in holds. Signal timings are kept per control plan; a run of an
''' experiment uses the timings of its plan, so other timings give other results.
''' </summary>
Public Class SmallNetwork

    ''' <summary>
    ''' One approach lane group into a junction. dx, dy point along the traffic towards the junction.
    ''' </summary>
    Public Class Approach
        Public ReadOnly dx As Double
        Public ReadOnly dy As Double
        Public ReadOnly flow As Double
        Public ReadOnly saturation As Double
        Public Sub New(dx_in As Double, dy_in As Double, flow_in As Double, saturation_in As Double)
            dx = dx_in
            dy = dy_in
            flow = flow_in
            saturation = saturation_in
        End Sub
    End Class

    Public Class SignalGroup
        Public ReadOnly id As Integer
        Public ReadOnly name As String
        Public ReadOnly approaches As List(Of Approach)
        Public Sub New(id_in As Integer, name_in As String, ParamArray approaches_in As Approach())
            id = id_in
            name = name_in
            approaches = approaches_in.ToList
        End Sub
    End Class

    Public Class Junction
        Public ReadOnly id As Integer
        Public ReadOnly name As String
        Public ReadOnly x As Double
        Public ReadOnly y As Double
        Public ReadOnly groups As List(Of SignalGroup)
        Public Sub New(id_in As Integer, name_in As String, x_in As Double, y_in As Double, ParamArray groups_in As SignalGroup())
            id = id_in
            name = name_in
            x = x_in
            y = y_in
            groups = groups_in.ToList
        End Sub
    End Class

    ''' <summary>
    ''' A control plan: the cycle time of each junction and the green periods of each signal group,
    ''' keyed "junction id/group id".
    ''' </summary>
    Public Class ControlPlan
        Public ReadOnly id As Integer
        Public ReadOnly name As String
        Public ReadOnly cycletimes As New Dictionary(Of Integer, Integer)
        Public ReadOnly greens As New Dictionary(Of String, List(Of TRANSYT_Aimsun_GreenPeriod))
        Public Sub New(id_in As Integer, name_in As String)
            id = id_in
            name = name_in
        End Sub
        Public Sub SetTimings(junction_id As Integer, cycletime As Integer, ParamArray greens_per_group As Integer()())
            cycletimes(junction_id) = cycletime
            For group_index = 0 To greens_per_group.Length - 1
                Dim periods As New List(Of TRANSYT_Aimsun_GreenPeriod)
                For i = 0 To greens_per_group(group_index).Length - 1 Step 2
                    periods.Add(New TRANSYT_Aimsun_GreenPeriod(greens_per_group(group_index)(i), greens_per_group(group_index)(i + 1)))
                Next
                greens(Key(junction_id, group_index + 1)) = periods
            Next
        End Sub
    End Class

    Public Class Experiment
        Public ReadOnly id As Integer
        Public ReadOnly name As String
        Public ReadOnly controlplan_id As Integer
        Public ReadOnly flow_factor As Double
        Public Sub New(id_in As Integer, name_in As String, controlplan_id_in As Integer, flow_factor_in As Double)
            id = id_in
            name = name_in
            controlplan_id = controlplan_id_in
            flow_factor = flow_factor_in
        End Sub
    End Class

    ' Approaches are this long (m); free flow speed 50 km/h.
    Private Const _approach_length As Double = 300
    Private Const _free_speed As Double = 50 / 3.6
    ' The signal head line runs from this far upstream to just before the junction centre (m).
    Private Const _head_start As Double = 60
    Private Const _head_end As Double = 8

    Public Const default_seed As Integer = 1
    Public Const default_resolution As Double = 1.0

    Private ReadOnly _junctions As New List(Of Junction)
    Private ReadOnly _plans As New List(Of ControlPlan)
    Private ReadOnly _experiments As New List(Of Experiment)
    Private ReadOnly _last_results As New Dictionary(Of Integer, TRANSYT_Aimsun_Results)

    Public Sub New()
        _junctions.Add(New Junction(101, "High Street / Mill Lane", 1000, 2000,
            New SignalGroup(1, "High Street", New Approach(1, 0, 700, 1900), New Approach(-1, 0, 600, 1900)),
            New SignalGroup(2, "Mill Lane", New Approach(0, 1, 300, 1800), New Approach(0, -1, 250, 1800))))
        _junctions.Add(New Junction(102, "High Street / Church Road", 1300, 2000,
            New SignalGroup(1, "High Street", New Approach(1, 0, 650, 1900), New Approach(-1, 0, 700, 1900)),
            New SignalGroup(2, "Church Road South", New Approach(0, 1, 350, 1750)),
            New SignalGroup(3, "Church Road North", New Approach(0, -1, 300, 1750))))
        _junctions.Add(New Junction(103, "Church Road / Station Approach", 1300, 2250,
            New SignalGroup(1, "Church Road", New Approach(0, 1, 300, 1800), New Approach(0, -1, 350, 1800)),
            New SignalGroup(2, "Station Approach", New Approach(1, 0, 250, 1700), New Approach(-1, 0, 200, 1700))))

        Dim morning As New ControlPlan(1, "Morning")
        morning.SetTimings(101, 90, {0, 50}, {56, 84})
        morning.SetTimings(102, 90, {10, 50}, {56, 72}, {76, 4})
        morning.SetTimings(103, 60, {0, 30}, {36, 54})
        _plans.Add(morning)

        Dim evening As New ControlPlan(2, "Evening")
        evening.SetTimings(101, 80, {0, 44}, {50, 74})
        evening.SetTimings(102, 80, {0, 36}, {42, 58}, {64, 74})
        evening.SetTimings(103, 80, {0, 40}, {46, 74})
        _plans.Add(evening)

        _experiments.Add(New Experiment(1, "Morning peak", 1, 1.0))
        _experiments.Add(New Experiment(2, "Evening peak", 2, 0.85))
    End Sub

    Private Shared Function Key(junction_id As Integer, group_id As Integer) As String
        Return junction_id & "/" & group_id
    End Function

    Private Function FindPlan(controlplan_id As Integer) As ControlPlan
        Dim plan = _plans.FirstOrDefault(Function(p) p.id = controlplan_id)
        If plan Is Nothing Then Throw New Exception(String.Format("Unknown control plan {0}", controlplan_id))
        Return plan
    End Function

    Public Function Handshake() As TRANSYT_Aimsun_Handshake
        Dim experiments = _experiments.Select(Function(e) New TRANSYT_Aimsun_Experiment(e.id, e.name)).ToList
        Dim plans = _plans.Select(Function(p) New TRANSYT_Aimsun_ControlPlan(p.id, p.name, p.cycletimes.Values.Distinct.ToList)).ToList
        Return New TRANSYT_Aimsun_Handshake(experiments, plans)
    End Function

    ''' <summary>
    ''' The junctions of a plan that run at the given cycle time. With use_sg_names the groups are
    ''' known by their names instead of their ids.
    ''' </summary>
    Public Function Signals(controlplan_id As Integer, cycletime As Integer, use_sg_names As Boolean) As TRANSYT_Aimsun_Signals
        Dim plan = FindPlan(controlplan_id)
        Dim nodes As New List(Of TRANSYT_Aimsun_Node)
        For Each junction In _junctions.Where(Function(j) plan.cycletimes(j.id) = cycletime)
            Dim groups As New List(Of TRANSYT_Aimsun_SignalGroup)
            For Each group In junction.groups
                Dim heads As New List(Of TRANSYT_Aimsun_SignalHead)
                For Each approach In group.approaches
                    heads.Add(New TRANSYT_Aimsun_SignalHead(junction.x - approach.dx * _head_start, junction.y - approach.dy * _head_start, junction.x - approach.dx * _head_end, junction.y - approach.dy * _head_end))
                Next
                Dim group_id As String = If(use_sg_names, group.name, CStr(group.id))
                groups.Add(New TRANSYT_Aimsun_SignalGroup(group_id, group.name, New List(Of TRANSYT_Aimsun_GreenPeriod)(plan.greens(Key(junction.id, group.id))), heads))
            Next
            nodes.Add(New TRANSYT_Aimsun_Node(junction.id, junction.name, groups))
        Next
        Return New TRANSYT_Aimsun_Signals(plan.id, cycletime, nodes)
    End Function

    ''' <summary>
    ''' Takes the cycle time and the green periods of each junction and group sent. An unknown
    ''' junction or group throws; what was taken before it stays.
    ''' </summary>
    Public Sub UpdateSignals(signals As TRANSYT_Aimsun_Signals, use_sg_names As Boolean)
        Dim plan = FindPlan(signals.controlplan_id)
        For Each node In signals.nodes
            Dim junction = _junctions.FirstOrDefault(Function(j) j.id = node.id)
            If junction Is Nothing Then Throw New Exception(String.Format("Unknown junction {0}", node.id))
            plan.cycletimes(junction.id) = signals.cycletime
            For Each sent In node.signal_groups
                Dim group = junction.groups.FirstOrDefault(Function(g) If(use_sg_names, g.name, CStr(g.id)) = sent.id)
                If group Is Nothing Then Throw New Exception(String.Format("Unknown signal group {0} at junction {1}", sent.id, junction.id))
                plan.greens(Key(junction.id, group.id)) = New List(Of TRANSYT_Aimsun_GreenPeriod)(sent.green_periods)
            Next
        Next
    End Sub

    Public Function Overlay() As TRANSYT_Aimsun_Overlay
        Dim roads As New List(Of TRANSYT_Aimsun_Road)
        roads.Add(Road(10, 700, 2000, 1000, 2000, 1300, 2000, 1600, 2000)) ' High Street
        roads.Add(Road(7, 1000, 1700, 1000, 2000, 1000, 2300))              ' Mill Lane
        roads.Add(Road(8, 1300, 1700, 1300, 2000, 1300, 2250, 1300, 2550)) ' Church Road
        roads.Add(Road(7, 1000, 2250, 1300, 2250, 1600, 2250))              ' Station Approach
        Return New TRANSYT_Aimsun_Overlay(roads)
    End Function

    Private Shared Function Road(width As Double, ParamArray coordinates As Double()) As TRANSYT_Aimsun_Road
        Dim points As New List(Of TRANSYT_Aimsun_Vector)
        For i = 0 To coordinates.Length - 1 Step 2
            points.Add(New TRANSYT_Aimsun_Vector(coordinates(i), coordinates(i + 1)))
        Next
        Return New TRANSYT_Aimsun_Road(width, points)
    End Function

    ''' <summary>
    ''' Runs an experiment with the timings of its control plan. Each approach's flow varies by up
    ''' to ±5% with the seed; its delay is Webster's uniform delay plus the time-dependent
    ''' overflow delay over one hour, rounded to the resolution (the simulation step, in s).
    ''' </summary>
    Public Sub Run(experiment_id As Integer, seed As Integer, resolution As Double)
        ' The figures come from closed-form delay and stop formulas for each approach, worked out
        ' at once from the plan's green times, rather than from simulating vehicles through the
        ' network as the traffic simulator does. The seed only varies each approach's flow, and
        ' the visualisation flag has no effect on them.
        Dim experiment = _experiments.FirstOrDefault(Function(e) e.id = experiment_id)
        If experiment Is Nothing Then Throw New Exception(String.Format("Unknown experiment {0}", experiment_id))
        Dim plan = FindPlan(experiment.controlplan_id)
        Dim random As New Random(seed)
        Dim results As New List(Of TRANSYT_Aimsun_Result)
        Dim prefix As String = String.Format("Replication {0} SRC", experiment.id)

        Dim network_flow, network_delay, network_stops, network_travel_time As Double
        For Each junction In _junctions
            Dim cycletime As Integer = plan.cycletimes(junction.id)
            Dim junction_flow As Double = 0
            Dim junction_delay As Double = 0
            Dim junction_queue As Double = 0
            For Each group In junction.groups
                Dim green As Integer = plan.greens(Key(junction.id, group.id)).Sum(Function(gp) gp.duration(cycletime))
                Dim green_ratio As Double = Math.Max(green, 1) / cycletime
                For Each approach In group.approaches
                    Dim flow As Double = approach.flow * experiment.flow_factor * (0.95 + 0.1 * random.NextDouble())
                    Dim capacity As Double = approach.saturation * green_ratio
                    Dim saturation_degree As Double = flow / capacity
                    Dim uniform_delay As Double = 0.5 * cycletime * (1 - green_ratio) ^ 2 / (1 - Math.Min(1, saturation_degree) * green_ratio)
                    Dim overflow_delay As Double = 900 * ((saturation_degree - 1) + Math.Sqrt((saturation_degree - 1) ^ 2 + 4 * saturation_degree / capacity))
                    Dim delay As Double = uniform_delay + overflow_delay
                    If resolution > 0 Then delay = Math.Round(delay / resolution) * resolution
                    Dim stops As Double = 0.9 * (1 - green_ratio) / (1 - Math.Min(1, saturation_degree) * green_ratio) + Math.Max(0, saturation_degree - 1)
                    Dim served As Double = Math.Min(flow, capacity)
                    junction_flow += served
                    junction_delay += served * delay
                    junction_queue += flow * delay / 3600
                    network_stops += served * stops
                    network_travel_time += served * (_approach_length / _free_speed + delay)
                Next
            Next
            network_flow += junction_flow
            network_delay += junction_delay
            results.Add(New TRANSYT_Aimsun_Result(String.Format("{0} Delay Time - Junction {1}", prefix, junction.id), String.Format("Delay Time (s/veh) - {0}", junction.name), junction_delay / junction_flow))
            results.Add(New TRANSYT_Aimsun_Result(String.Format("{0} Mean Queue - Junction {1}", prefix, junction.id), String.Format("Mean Queue (veh) - {0}", junction.name), junction_queue))
        Next
        results.Add(New TRANSYT_Aimsun_Result(prefix & " Delay Time - Network", "Delay Time (s/veh) - Network", network_delay / network_flow))
        results.Add(New TRANSYT_Aimsun_Result(prefix & " Number of Stops - Network", "Number of Stops (per veh) - Network", network_stops / network_flow))
        results.Add(New TRANSYT_Aimsun_Result(prefix & " Flow - Network", "Flow (veh/h) - Network", network_flow))
        results.Add(New TRANSYT_Aimsun_Result(prefix & " Travel Time - Network", "Travel Time (s/veh) - Network", network_travel_time / network_flow))
        results.Add(New TRANSYT_Aimsun_Result(prefix & " Speed - Network", "Speed (km/h) - Network", 3.6 * _approach_length * network_flow / network_travel_time))
        _last_results(experiment.id) = New TRANSYT_Aimsun_Results(results)
    End Sub

    Public Function Results(experiment_id As Integer) As TRANSYT_Aimsun_Results
        If Not _last_results.ContainsKey(experiment_id) Then Throw New Exception(String.Format("Experiment {0} has not been run", experiment_id))
        Return _last_results(experiment_id)
    End Function
End Class
