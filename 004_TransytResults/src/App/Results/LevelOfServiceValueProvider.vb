' Customises result totalling for level-of-service and related results. SpecialMetaStringTotal
' turns "SignalledLoS" nodes into a grade string: it sums the mean delay per PCU of only the
' signal-controlled items, then grades that delay. For "FlareComponents" nodes it passes the first
' item's string through. FindNode redirects two relative paths when a node sits directly under an
' ILTSResults, and defers to the base class otherwise. TotalChildren pairs each entry of the
' parent's results dictionary with the same-keyed entries of every child, then writes the computed
' total back into the parent's entry.
Imports Core
Imports Framework.DataFileNS
Imports Framework.DataModel.Types
Imports LevelOfService
Imports SchemaModel
Imports Totalling
Imports TransytResults
Imports TRANSYTDataModel.TRANSYTData

Namespace App.Results

    Friend Class LevelOfServiceValueProvider
        Inherits Totaliser

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Returns Nothing for any schema node name other than the two handled here.
        ''' </summary>
        Public Overrides Function SpecialMetaStringTotal(ByVal dataFile As DataFile, ByVal schemaNode As SchemaElement, ByVal mode As TotallingMode, ByVal items As ICollection(Of IXmlTextSerializable)) As MetaStringResult
            Dim result As MetaStringResult
            If schemaNode.Name = "SignalledLoS" Then
                Dim meanDelays As New List(Of IXmlTextSerializable)
                Dim meanDelay As Double
                For Each item In items
                    Dim isSignalled As Boolean = False
                    ' The signalled flag comes from the item's great-grandparent. A link or
                    ' traffic stream supplies its own IsSignalControlled value, and a Side always
                    ' counts as signalled. Any other ancestor throws, even for items that would
                    ' not have been counted.
                    If TypeOf item.Parent.Parent.Parent Is ILink Then
                        isSignalled = DirectCast(item.Parent.Parent.Parent, ILink).IsSignalControlled.Value
                    ElseIf TypeOf item.Parent.Parent.Parent Is TrafficStream Then
                        isSignalled = DirectCast(item.Parent.Parent.Parent, TrafficStream).IsSignalControlled.Value
                    ElseIf TypeOf item.Parent.Parent.Parent Is Side Then
                        isSignalled = True
                    Else
                        Throw New Exception("Unable to find Is Signal Controlled item for LoS totalling")
                    End If

                    Dim meanDelayItem As IXmlTextSerializable = Nothing
                    ' The delay to total must come from the grandparent. It must be an
                    ' ILTSResults, otherwise totalling stops with an exception.
                    If TypeOf item.Parent.Parent Is ILTSResults Then
                        meanDelayItem = DirectCast(item.Parent.Parent, ILTSResults).StopsAndDelays.MeanDelayPerPCU
                    Else
                        Throw New Exception("Unable to find Mean Delay Per PCU item for LoS totalling")
                    End If

                    If isSignalled Then
                        meanDelays.Add(meanDelayItem)
                    End If
                Next

                ' If no item is signal-controlled, including when items is empty, the grade is
                ' "N/A" rather than a total over nothing.
                If meanDelays.Count = 0 Then
                    result = New MetaStringResult("N/A")
                Else
                    ' The first collected item's schema serves as the schema for the whole list.
                    ' The total is divided by 60 because the grader takes minutes, so a total of
                    ' 90 becomes 1.5. The Freeway road class is used whatever kind of link the
                    ' items belong to.
                    meanDelay = DecimalResult.Total(dataFile, meanDelays(0).Schema, mode, meanDelays).InternalResult
                    result = New MetaStringResult(LevelOfServiceGrader.GradeFromMinutes(LevelOfServiceGrader.RoadClass.Freeway, meanDelay / 60.0))
                End If
            ElseIf schemaNode.Name = "FlareComponents" Then
                If items.Count = 0 Then
                    result = New MetaStringResult("N/A")
                Else
                    ' Only the first item's value is used, and any further items are ignored. The
                    ' item must be a MetaString or the conversion fails.
                    result = New MetaStringResult(CType(items.ElementAtOrDefault(0), MetaString).Value)
                End If
            Else
                result = Nothing
            End If
            Return result
        End Function

        Protected Overrides Function FindNode(ByVal node As IModelObject, ByVal path As String) As IXmlTextSerializable
            ' The redirects apply only when the node's direct parent is an ILTSResults. Every
            ' other case goes to the base lookup.
            If TypeOf node.Parent Is ILTSResults Then
                Dim ltsResults As ILTSResults = DirectCast(node.Parent, ILTSResults)
                ' The pedestrian, side-vehicle, side journey-time and side fuel summaries have no
                ' flow-entering value, so the path resolves to Nothing for them. Every other node
                ' under the same results gets the sibling FlowsAndSignals value.
                If path = "../FlowsAndSignals/CalculatedFlowEnteringLTS" Then
                    If TypeOf node Is TrafficStreamPedestrianSummary Then
                        Return Nothing
                    End If
                    If TypeOf node Is SideVehicleSummary Then
                        Return Nothing
                    End If
                    If TypeOf node Is SideJourneyTimesResults Then
                        Return Nothing
                    End If
                    If TypeOf node Is SideFuelResults Then
                        Return Nothing
                    End If
                    Return ltsResults.FlowsAndSignals.CalculatedFlowEnteringLTS
                End If
                If path = "TimeSpent" Then
                    Return ltsResults.JourneyTimes.TimeSpent
                End If
            End If
            Return MyBase.FindNode(node, path)
        End Function

        Public Overrides Sub TotalChildren(ByVal dataFile As DataFile, ByVal children As List(Of IModelObject), ByVal parent As IModelObject, ByVal mode As TotallingMode)
            Dim groups As New Dictionary(Of String, DestinationGroup)

            ' One group is made per key in the parent's results dictionary. A key repeated in that
            ' dictionary would make Add throw.
            For Each pair In ResultsDictionaryBuilder.ToDictionary(parent)
                groups.Add(pair.Key, New DestinationGroup(pair.Value))
            Next

            For Each child In children
                For Each pair In ResultsDictionaryBuilder.ToDictionary(child)
                    ' Every key a child yields must already exist among the parent's keys, or the
                    ' dictionary lookup throws.
                    groups(pair.Key).SourceItems.Add(pair.Value)
                Next
            Next

            ' Each destination is recomputed from its collected sources using the destination's
            ' own schema and the same totalling mode. A parent key that no child shares is
            ' totalled over an empty list.
            For Each group In groups.Values
                ComputeResult(dataFile, group.Destination.Schema, mode, group.SourceItems).SetTargetValue(group.Destination)
            Next
        End Sub

        ''' <summary>
        ''' Holds one target item in the parent together with the matching items gathered from the
        ''' children.
        ''' </summary>
        Private Class DestinationGroup
            Public ReadOnly Destination As IXmlTextSerializable
            Public SourceItems As New List(Of IXmlTextSerializable)

            Public Sub New(ByVal destinationIn As IXmlTextSerializable)
                Destination = destinationIn
            End Sub
        End Class

    End Class

End Namespace
