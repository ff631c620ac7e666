' Factory methods that turn TRANSYT model elements into path items for the allocation network.
' Each method asks its unit-flow calculator for saturation flow (CalculateOutFlow) and capacity
' (CalculateEntryFlow). It then looks up the element's traffic node by the name stored two parents
' up and passes these values, with length and cruise speed, to the path item constructor. Only the
' traffic stream builder also asks for the randomness factor and the vehicle-in-service flag.
Namespace FlowBuilders
Friend Class LinkFlowBuilder

    Public Shared Function CreateEntryLinkFlow(
                entryLink As TRANSYTDataModel.TRANSYTData.EntryLink,
                trafficNodes As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficNode),
                parameters As FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.EntryLink)) _
                    As FlowAllocation.Paths.EntryLinkPathItem


        If entryLink Is Nothing Then
            Throw New ArgumentException("entry link")
        End If

        Dim saturationFlow As FrameworkModelUnits.Flow.UnitFlowPCU = parameters.CalculateOutFlow(entryLink)
        Dim capacity As FrameworkModelUnits.Flow.UnitFlowPCU = parameters.CalculateEntryFlow(entryLink)


        Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = Nothing

        ' A name that is not in the dictionary leaves the path item with no traffic node instead
        ' of failing.
        Dim trafficNodeName As String = entryLink.Parent.Parent.TrafficNode.Value

        If trafficNodes.ContainsKey(trafficNodeName) Then
            trafficNode = trafficNodes(trafficNodeName)
        End If

        ' Entry links pass no randomness or vehicle-in-service values, matching
        ' EntryLinkParameters, which throws for CalculateDouble and CalculateFlag.
        Return New FlowAllocation.Paths.EntryLinkPathItem(entryLink, saturationFlow, capacity, entryLink.Length.Value,
                        entryLink.Sources.Entry.CruiseSpeed.Value, trafficNode)
    End Function

    Public Shared Function CreateExitLinkFlow(
                exitLink As TRANSYTDataModel.TRANSYTData.ExitLink,
                trafficNodes As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficNode),
                parameters As FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.ExitLink)) _
                   As FlowAllocation.Paths.ExitLinkPathItem


        If exitLink Is Nothing Then
            Throw New ArgumentException("Exit Link")
        End If

        Dim saturationFlow As FrameworkModelUnits.Flow.UnitFlowPCU = parameters.CalculateOutFlow(exitLink)
        Dim capacity As FrameworkModelUnits.Flow.UnitFlowPCU = parameters.CalculateEntryFlow(exitLink)


        Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = Nothing

        Dim trafficNodeName As String = exitLink.Parent.Parent.TrafficNode.Value

        If trafficNodes.ContainsKey(trafficNodeName) Then
            trafficNode = trafficNodes(trafficNodeName)
        End If

        ' As with entry links, the speed comes from the Sources.Entry cruise speed and no
        ' randomness or flag is requested.
        Return New FlowAllocation.Paths.ExitLinkPathItem(exitLink, saturationFlow, capacity, exitLink.Length.Value,
                        exitLink.Sources.Entry.CruiseSpeed.Value, trafficNode)
    End Function
End Class
End Namespace

Namespace FlowBuilders
Friend Class TrafficStreamFlowBuilder

    Public Shared Function CreateTrafficStreamFlow(
                trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream,
                trafficNodes As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficNode),
                parameters As FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream)) As FlowAllocation.Paths.TrafficStreamPathItem

        Dim saturationFlow As FrameworkModelUnits.Flow.UnitFlowPCU = parameters.CalculateOutFlow(trafficStream)
        Dim capacity As FrameworkModelUnits.Flow.UnitFlowPCU = parameters.CalculateEntryFlow(trafficStream)


        ' An entry counts as constrained when the stream is either signal controlled or give way.
        Dim isConstrainedEntry As Boolean = trafficStream.IsSignalControlled.Value Or trafficStream.IsGiveWay.Value
        Dim randomness As Double = parameters.CalculateDouble(trafficStream)
        Dim vehicleInService As Boolean = parameters.CalculateFlag(trafficStream)

        Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = Nothing
        Dim trafficNodeName As String = trafficStream.Parent.Parent.TrafficNode.Value

        If trafficNodes.ContainsKey(trafficNodeName) Then
            trafficNode = trafficNodes(trafficNodeName)
        End If

        ' The stream uses its normal cruise speed and passes its display ID as the item id, which
        ' the base constructor rejects if empty.
        Return New FlowAllocation.Paths.TrafficStreamPathItem(trafficStream, saturationFlow, capacity, isConstrainedEntry,
                           trafficStream.Length.Value, trafficStream.Sources.Entry.NormalCruiseSpeed.Value, randomness,
                           vehicleInService, trafficStream.DisplayID.ToString(), trafficNode)
    End Function
End Class
End Namespace
