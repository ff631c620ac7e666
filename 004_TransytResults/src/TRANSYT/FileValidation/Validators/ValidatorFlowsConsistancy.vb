' Warns when the flows that an item's downstream sources take from it in a time segment add up to
' more than the item's own flow in that segment. For each link and traffic stream, OwnFlows
' gathers the flows under its Flows element and TotalsBySegment sums them by segment. The flows of
' each downstream ILinkSource are summed the same way and compared segment by segment. A segment
' that is fed downstream but missing from the item's own totals counts as carrying 0.
Imports Core
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TransytResults
Imports Utilities
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks that, in each time segment, the flow a link or traffic stream feeds to the items
''' downstream of it is no more than the flow it carries.
''' </summary>
Public Class ValidatorFlowsConsistancy

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each item As Framework.DataModel.IisConnectableObject In ValidatorChecks.ConnectableItems(dataFile)
            Dim carried As Dictionary(Of Integer, Double) = TotalsBySegment(OwnFlows(DirectCast(item, IModelObject)))
            ' An item with no flows of its own is never checked, even when sources draw from it.
            If carried.Count = 0 Then Continue For

            Dim fedDownstream As New List(Of IFlowInput)
            For Each connector As IConnectable In item.Downstreams
                Dim source As TRANSYTDataModel.TRANSYTData.ILinkSource = TryCast(connector, TRANSYTDataModel.TRANSYTData.ILinkSource)
                If source IsNot Nothing Then fedDownstream.AddRange(source.Flows)
            Next

            For Each fed As KeyValuePair(Of Integer, Double) In TotalsBySegment(fedDownstream)
                Dim own As Double = 0
                carried.TryGetValue(fed.Key, own)
                ' The tolerance is relative, with a floor of 1. When own is 500, the feed may
                ' reach 500.0005 before a warning. When own is 0, it may reach 0.000001.
                If fed.Value > own + 0.000001 * Math.Max(1.0, Math.Abs(own)) Then
                    errors.AddIssue(dataFile, ViewMode.Warning, Translator.Translate("Flow Consistency"),
                                    String.Format(Translator.Translate("{0} feeds a flow of {1} downstream in time segment {2} but carries only {3}."), item.ID, fed.Value, fed.Key, own),
                                    "", DirectCast(item, IModelObject))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The flows an item carries, one for each time segment: those under its "Flows" element.
    ''' </summary>
    Private Shared Function OwnFlows(ByVal item As IModelObject) As List(Of IFlowInput)
        Dim flows As New List(Of IFlowInput)
        For Each flowsNode As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjectsByName(item, "Flows")
            ' A Flows child may be a flow itself or a container of flows, and both shapes are
            ' gathered.
            If TypeOf flowsNode Is IFlowInput Then
                flows.Add(DirectCast(flowsNode, IFlowInput))
            Else
                flows.AddRange(DataModelUtilities.UtilDataModelExploring.FindAllOfType(Of IFlowInput)(flowsNode))
            End If
        Next
        Return flows
    End Function

    Private Shared Function TotalsBySegment(ByVal flows As IEnumerable(Of IFlowInput)) As Dictionary(Of Integer, Double)
        Dim totals As New Dictionary(Of Integer, Double)
        For Each flow As IFlowInput In flows
            Dim segment As Integer = flow.AttTimesegment.Value
            Dim totalFlow As DataTypes.DoubleField = flow.TotalFlow
            Dim sum As Double = 0
            totals.TryGetValue(segment, sum)
            ' Flows in the same segment add up, so flows of 100 and 50 in segment 1 give totals(1)
            ' = 150.
            totals(segment) = sum + totalFlow.Value
        Next
        Return totals
    End Function

End Class
End Namespace
