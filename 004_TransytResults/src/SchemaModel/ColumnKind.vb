' This Friend enum tags a column by what it holds: structural kinds, then general value types,
' then flow, traffic and delay result kinds split by PCU, vehicle or pedestrian.
Namespace SchemaModel

    Friend Enum ColumnKind
        ''' <summary>
        ''' None is 0, so an unset ColumnKind field reads as None.
        ''' </summary>
        None
        dataSimple
        paramini
        node
        link
        otherSupport
        Text
        Number
        Percentage
        Time
        Distance
        Speed
        Flow
        Delay
        Queue
        Colour
        Reference
        List
        Notes
        Identifier
        Hidden
        Unknown
        Blank
        ''' <summary>
        ''' Every value is implicit, so inserting a member renumbers all the members after it.
        ''' </summary>
        FlowResults
        FlowInput
        FlowPcu
        FlowVeh
        FlowPed
        TrafficResults
        TrafficPcu
        DelayAveragePcu
        DelayAverageVeh
        DelayTotalPcu
        DelayTotalVeh
        DelayTotalResults
        DelayRatePcu
        DelayRateVeh
        DelayRateResults
        VolumeDistance
        VolumeTime
        Mass
    End Enum

End Namespace
