' Builds a LinkPathItem for one TRANSYT link from its out flow, entry flow and two values worked
' out by the supplied calculator, plus the link's own length, entry cruise speed, unique ID and
' matching traffic node.
Imports System.Collections.Generic
Imports FrameworkModelUnits.Flow
Imports FlowAllocation.Paths
Imports FlowParameters

Namespace FlowBuilders
    Friend Class LinkInfoBuilder
        Public Shared Function CreateLinkDescriptor(link As TRANSYTDataModel.TRANSYTData.Link, trafficNodes As System.Collections.Generic.Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficNode), flowCalculator As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link)) As LinkPathItem
            If link Is Nothing Then
                Throw New ArgumentNullException("link")
            End If

            Dim outFlow As FrameworkModelUnits.Flow.UnitFlowPCU = flowCalculator.CalculateOutFlow(link)
            Dim entryFlow As FrameworkModelUnits.Flow.UnitFlowPCU = flowCalculator.CalculateEntryFlow(link)
            ' A link counts as controlled if it is signal controlled or give way, and `Or`
            ' evaluates both values.
            Dim isControlled As Boolean = link.IsSignalControlled.Value Or link.IsGiveWay.Value
            Dim calculatedValue As Double = flowCalculator.CalculateDouble(link)
            Dim calculatedFlag As Boolean = flowCalculator.CalculateFlag(link)
            ' Stays Nothing when the dictionary has no node keyed by the link's TrafficNode value,
            ' so the built item can carry no node.
            Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = Nothing
            If trafficNodes.ContainsKey(link.TrafficNode.Value) Then
                trafficNode = trafficNodes(link.TrafficNode.Value)
            End If

            Return New LinkPathItem(link, outFlow, entryFlow, isControlled, link.Length.Value, link.Sources.Entry.CruiseSpeed.Value, calculatedValue, calculatedFlag, link.UniqueID.Value, trafficNode)
        End Function
    End Class
End Namespace
