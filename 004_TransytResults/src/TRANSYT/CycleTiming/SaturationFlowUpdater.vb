' Sets the cell saturation flow of each traffic stream flagged for auto-calculation to 1800 PCU
' per hour per lane, so three lanes give 5400; unflagged streams keep their value.
Namespace Transyt.CycleTiming
Friend Class SaturationFlowUpdater

  Public Shared Sub SetCellSaturationFlows(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt)

    For Each turn In dataFileTransyt.TransytData.Network.Arms.Arms
      For Each trafficStream In turn.TrafficStreams.TrafficStreams
        If trafficStream.AutoCalculateCellSaturationFlow.Value Then
          trafficStream.CellSaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(1800 * trafficStream.Lanes.Lanes.Count, Cpdm.Units.Kind.Hours)
        End If
      Next
    Next

  End Sub

End Class
End Namespace
