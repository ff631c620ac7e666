''' <summary>
''' Holds one control plan: its id, cycle time and junctions. Shared functions write it to XML and
''' read it back, using a signalcontrollers root element that holds junction elements, each holding
''' signalgroup elements with greenperiod and signalhead children. Phases are never written out.
''' Reading passes the green periods to the node constructor that derives phases from them. Numbers
''' pass through the AIMSUN_eventhandler X_ helpers in both directions, except that controlplan_id,
''' cycletime and group ids are written with plain formatting.
''' </summary>
Public Class TRANSYT_Aimsun_Signals

    Private _controlplan_id As Integer
    Private _cycletime As Integer
    Private _nodes As List(Of TRANSYT_Aimsun_Node)
    Public ReadOnly Property controlplan_id As Integer
        Get
            Return _controlplan_id
        End Get
    End Property
    Public ReadOnly Property cycletime As Integer
        Get
            Return _cycletime
        End Get
    End Property
    Public ReadOnly Property nodes As IList(Of TRANSYT_Aimsun_Node)
        Get
            Return _nodes
        End Get
    End Property
    Public Sub New(controlplan_id_in As Integer, cycletime_in As Integer, nodes_in As List(Of TRANSYT_Aimsun_Node))
        _controlplan_id = controlplan_id_in
        _cycletime = cycletime_in
        _nodes = nodes_in
    End Sub


    ''' <summary>
    ''' Builds the XML by string concatenation, nesting each level's text inside its parent's
    ''' element. Only junction and group names go through SecurityElement.Escape.
    ''' </summary>
    Public Shared Function ConvertToXML(signals As TRANSYT_Aimsun_Signals) As String
        Dim nodes As String = ""
        For Each junction In signals.nodes
            Dim groups As String = ""
            For Each grp In junction.signal_groups
                Dim gp As String = ""
                Dim hd As String = ""
                For Each gprd In grp.green_periods
                    gp += String.Format("<greenperiod greenstart='{0}' greenend='{1}' />", AIMSUN_eventhandler.X_str(gprd.str), AIMSUN_eventhandler.X_str(gprd.end))
                Next
                For Each hdf In grp.SignalHeads
                    hd += String.Format("<signalhead start_pos_x='{0}' start_pos_y='{1}' end_pos_x='{2}' end_pos_y='{3}'/>", AIMSUN_eventhandler.X_str(hdf.StrLocation.x), AIMSUN_eventhandler.X_str(hdf.StrLocation.y), AIMSUN_eventhandler.X_str(hdf.EndLocation.x), AIMSUN_eventhandler.X_str(hdf.EndLocation.y))
                Next
                ' Apostrophes in group names become x before escaping, so such a name reads back
                ' changed.
                Dim name = grp.name.Replace("'", "x")
                groups += String.Format("<signalgroup id='{0}' name='{1}'>{2}{3}</signalgroup>", grp.id, System.Security.SecurityElement.Escape(name), gp, hd)
            Next
            nodes += String.Format("<junction id='{0}' name='{1}'>{2}</junction>", AIMSUN_eventhandler.X_str(junction.id), System.Security.SecurityElement.Escape(junction.name), groups)
        Next
        Return String.Format("<signalcontrollers controlplan_id='{0}' cycletime='{1}'>{2}</signalcontrollers>", signals.controlplan_id, signals.cycletime, nodes)
    End Function

    Public Shared Function ConvertFromXML(xnode As Xml.XmlNode) As TRANSYT_Aimsun_Signals
        ' The path starting with // searches the whole document that xnode belongs to and takes
        ' the first signalcontrollers element found; the junction, signalgroup, greenperiod and
        ' signalhead lookups below are relative child paths.
        Dim node As Xml.XmlNode = xnode.SelectSingleNode("//signalcontrollers")

        Dim junctions As New List(Of TRANSYT_Aimsun_Node)

        For Each junction As Xml.XmlNode In node.SelectNodes("junction")

            Dim groups As New List(Of TRANSYT_Aimsun_SignalGroup)

            For Each grp As Xml.XmlNode In junction.SelectNodes("signalgroup")
                Dim green_periods As New List(Of TRANSYT_Aimsun_GreenPeriod)
                For Each n As Xml.XmlNode In grp.SelectNodes("greenperiod")
                    ' A missing attribute makes Attributes return Nothing, and reading InnerText
                    ' from it fails.
                    Dim grpstr As Integer = AIMSUN_eventhandler.X_int(n.Attributes("greenstart").InnerText)
                    Dim grpend As Integer = AIMSUN_eventhandler.X_int(n.Attributes("greenend").InnerText)
                    green_periods.Add(New TRANSYT_Aimsun_GreenPeriod(grpstr, grpend))
                Next
                Dim signal_heads As New List(Of TRANSYT_Aimsun_SignalHead)
                For Each n As Xml.XmlNode In grp.SelectNodes("signalhead")
                    Dim str_pos_X As Double = AIMSUN_eventhandler.X_dbl(n.Attributes("start_pos_x").InnerText)
                    Dim str_pos_Y As Double = AIMSUN_eventhandler.X_dbl(n.Attributes("start_pos_y").InnerText)
                    Dim end_pos_X As Double = AIMSUN_eventhandler.X_dbl(n.Attributes("end_pos_x").InnerText)
                    Dim end_pos_Y As Double = AIMSUN_eventhandler.X_dbl(n.Attributes("end_pos_y").InnerText)
                    signal_heads.Add(New TRANSYT_Aimsun_SignalHead(str_pos_X, str_pos_Y, end_pos_X, end_pos_Y))
                Next

                Dim grp_id As String = grp.Attributes("id").InnerText
                Dim name As String = grp.Attributes("name").InnerText
                ' The group id stays text, so an id that is not numeric still loads; only id_int
                ' would fail on it.
                groups.Add(New TRANSYT_Aimsun_SignalGroup(grp_id.Trim, name.Trim, green_periods, signal_heads))
            Next

            Dim id As Integer = AIMSUN_eventhandler.X_int(junction.Attributes("id").InnerText)
            Dim jnc_name As String = junction.Attributes("name").InnerText
            ' This constructor derives the junction's phases from the green periods just read.
            junctions.Add(New TRANSYT_Aimsun_Node(id, jnc_name, groups))
        Next

        ' The plan attributes are read only after every junction has been built, so a missing one
        ' fails after all parsing work is done.
        Dim controlplan_id As Integer = AIMSUN_eventhandler.X_int(node.Attributes("controlplan_id").InnerText)
        Dim cycletime As Integer = AIMSUN_eventhandler.X_int(node.Attributes("cycletime").InnerText)

        Return New TRANSYT_Aimsun_Signals(controlplan_id, cycletime, junctions)
    End Function
End Class
