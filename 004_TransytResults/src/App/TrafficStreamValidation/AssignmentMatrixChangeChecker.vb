' Decides how a single assignment-matrix field appears in the data editor. It does this by
' checking which container node is the item's direct parent, and which of that container's fields
' the item is. The rules run one after another with no early exit, so an item can collect several
' changes. Later assignments to IsVisible win over earlier calls. The adjusted displayState is
' returned for the caller to apply.
Namespace App.TrafficStreamValidation
    Friend Class AssignmentMatrixChangeChecker

        Public Shared Function ApplyAssignmentChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, assignmentMatrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            ' TryCast gives Nothing unless the item's direct parent is a normal-flows node, so
            ' deeper descendants are not matched here.
            Dim normalFlows As TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows = TryCast(item.Parent, TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
            If normalFlows IsNot Nothing Then
                ' In time segment 0 the normal flow is marked intermediate. In every segment it is
                ' then forced visible, so a segment-0 flow ends up both intermediate and visible.
                If item.Equals(normalFlows.NormalFlow) AndAlso normalFlows.Parent.AttTimesegment.Value = 0 Then
                    displayState.MarkIntermediate()
                End If
                If item.Equals(normalFlows.NormalFlow) Then
                    displayState.IsVisible = True
                End If
            End If
            Dim flowAndResult As TransytResults.IFlowMatrixFlowAndResult = TryCast(item.Parent, TransytResults.IFlowMatrixFlowAndResult)
            ' PCU and vehicle normal flows are marked intermediate in every time segment, whatever
            ' AttTimesegment holds.
            If flowAndResult IsNot Nothing AndAlso (item.Equals(flowAndResult.NormalFlowPCU) Or item.Equals(flowAndResult.NormalFlowVeh)) Then
                displayState.MarkIntermediate()
                displayState.IsVisible = True
            End If
            If flowAndResult IsNot Nothing Then
                ' Example: a bus flow with AttTimesegment 0 is marked intermediate and then made
                ' visible by the next rule. In segment 2 it is only made visible. Journey times
                ' are never marked intermediate here.
                If (item.Equals(flowAndResult.NormalFlow) Or item.Equals(flowAndResult.BusFlow) Or item.Equals(flowAndResult.TramFlow) Or item.Equals(flowAndResult.PedestrianFlow)) AndAlso flowAndResult.AttTimesegment.Value = 0 Then
                    displayState.MarkIntermediate()
                End If
                If item.Equals(flowAndResult.NormalFlow) Or item.Equals(flowAndResult.BusFlow) Or item.Equals(flowAndResult.TramFlow) Or item.Equals(flowAndResult.PedestrianFlow) Or item.Equals(flowAndResult.AvgJourneyTime) Or item.Equals(flowAndResult.NormalJourneyTime) Or item.Equals(flowAndResult.BusJourneyTime) Or item.Equals(flowAndResult.TramJourneyTime) Or item.Equals(flowAndResult.PedestrianJourneyTime) Then
                    displayState.IsVisible = True
                End If
            End If
            Dim path As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath = TryCast(item.Parent, TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath)
            ' Path ID and path items become read-only while AutoCalculate is set on the node two
            ' levels above the path.
            If path IsNot Nothing AndAlso (path.Parent.Parent.AutoCalculate.Value And (item.Equals(path.UniqueID) Or item.Equals(path.PathItems))) Then
                displayState.MakeReadOnly()
            End If
            Dim odPathFlows As TRANSYTDataModel.TRANSYTData.IOdpathFlows
            If TypeOf item.Parent Is TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPathFlowsAndResults Then
                Dim pathFlowsAndResults As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPathFlowsAndResults = DirectCast(item.Parent, TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPathFlowsAndResults)
                If item.Equals(pathFlowsAndResults.PedestrianCalculatedFlow) Or item.Equals(pathFlowsAndResults.NormalJourneyTime) Or item.Equals(pathFlowsAndResults.BusJourneyTime) Or item.Equals(pathFlowsAndResults.TramJourneyTime) Or item.Equals(pathFlowsAndResults.PedestrianJourneyTime) Or item.Equals(pathFlowsAndResults.AvgJourneyTime) Then
                    displayState.HideAndWarn()
                End If
            End If
            ' Each limit field is marked not available while its own enabling flag is off. The two
            ' flags are independent of each other.
            If item.Equals(assignmentMatrix.PathNumberLimit) AndAlso Not assignmentMatrix.LimitPathsByNumber.Value Then
                displayState.MarkNotAvailable()
            End If
            If item.Equals(assignmentMatrix.PathLengthLimitMultiplier) AndAlso Not assignmentMatrix.LimitPathsByLength.Value Then
                displayState.MarkNotAvailable()
            End If
            ' This matches any parent that implements IOdpathFlows, whatever its concrete type.
            odPathFlows = TryCast(item.Parent, TRANSYTDataModel.TRANSYTData.IOdpathFlows)
            If odPathFlows IsNot Nothing AndAlso (item.Equals(odPathFlows.AllocationType) Or item.Equals(odPathFlows.FixedFlow) Or item.Equals(odPathFlows.Percentage)) Then
                displayState.HideAndWarn()
            End If
            Return displayState
        End Function
    End Class
End Namespace
