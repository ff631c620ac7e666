' For one time segment, copies demand into each OD matrix that has CopyFlows set and a source
' matrix ID, taking it from the matrix whose unique ID matches. Flow elements are paired by their
' from and to locations. Pairs with no match, or with no data for the segment, are skipped.
Namespace TRANSYT.Updating.Updaters
Public Class Updater_CopyODFlows
  Public Shared Sub CopyFlows(dataFileTransyt As DataFileNS.DataFileTransyt, timeSegmentIndex As Integer)
    Dim allMatrices = dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs.ToList
    Dim matricesWithCopyFlows = allMatrices.Where(Function(m) m.CopyFlows.Value AndAlso m.CopiedFromMatrixID.Value <> String.Empty).ToList

    For Each toMatrix In matricesWithCopyFlows
      ' SingleOrDefault returns Nothing when no matrix has the ID, which skips this target, but it
      ' throws if two matrices share the ID.
      Dim fromMatrix = allMatrices.Where(Function(m) DirectCast(m, Core.IUniquelyIdentified).UniqueID.Value = toMatrix.CopiedFromMatrixID.Value).SingleOrDefault
      If fromMatrix Is Nothing Then Continue For

      For Each fromMatrixFlowElement In fromMatrix.FlowMatrix.Flowelements
        Dim toMatrixFlowElement = toMatrix.FlowMatrix.Flowelements.Where(Function(fe) fe.FromLocation.Value = fromMatrixFlowElement.FromLocation.Value AndAlso fe.ToLocation.Value = fromMatrixFlowElement.ToLocation.Value).SingleOrDefault
        If toMatrixFlowElement Is Nothing Then Continue For

        Dim copyFromFRs = fromMatrixFlowElement.GetFlowsAndResult(timeSegmentIndex)
        Dim copyToFRs = toMatrixFlowElement.GetFlowsAndResult(timeSegmentIndex)

        If copyToFRs Is Nothing OrElse copyFromFRs Is Nothing Then Continue For

        copyToFRs.SetFlowPair(TRANSYTDataModel.Utilities.VehicleType.Kind0, copyFromFRs.GetFlowPair(TRANSYTDataModel.Utilities.VehicleType.Kind0))

        copyToFRs.BusFlow.Value = copyFromFRs.BusFlow.Value
        copyToFRs.PedestrianFlow.Value = copyFromFRs.PedestrianFlow.Value
        copyToFRs.TramFlow.Value = copyFromFRs.TramFlow.Value

        For Each normalFlowFromModel In copyFromFRs.NormalFlowss
          Dim copyFR_NormalFlows = copyToFRs.NormalFlowss.Where(Function(s) s.Type.Value = normalFlowFromModel.Type.Value).ToList

          ' Copied only when the target has exactly one entry of the same type; target entries of
          ' types the source lacks keep their values.
          If copyFR_NormalFlows.Count <> 1 Then Continue For
          copyFR_NormalFlows(0).NormalFlow.Value = normalFlowFromModel.NormalFlow.Value

        Next

      Next
    Next

  End Sub
End Class
End Namespace
