' Overwrites every time segment's flows on OD paths, on traffic streams and their sources, and on
' links and their sources with random whole-number hourly values, and gives each traffic stream
' and link a random saturation flow. Each object draws one value from 0 to 399 and uses it for
' every non-zero flow field, in both vehicles and PCU, so total equals normal. Bus, tram and
' pedestrian flows are set to zero. Updates on the data file are switched off for the whole fill
' and switched back on at the end.
Namespace Transyt.CycleTiming
Friend Class RandomFlowGenerator

  Public Shared Sub FillRandomFlows(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt)

    ' Static, so the generator is created once and reused, and each call continues the same random
    ' sequence.
    Static randomNumbers As New Random

    ' Held off until every value below is written; switching updates back on is the last step.
    dataFileTransyt.UpdatesEnabled = False

    For timeSegmentIndex = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments

      For Each od In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs

        For Each pth In od.Paths.Paths

          ' Next's upper bound is exclusive, so flows run from 0 to 399 per hour; the same draw
          ' feeds both the vehicle and PCU fields.
          Dim randomFlow = randomNumbers.Next(0, 400)
          pth.FlowsAndResultss(timeSegmentIndex).CalculatedTotalFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)
          pth.FlowsAndResultss(timeSegmentIndex).CalculatedTotalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
          pth.FlowsAndResultss(timeSegmentIndex).NormalCalculatedFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
          pth.FlowsAndResultss(timeSegmentIndex).NormalCalculatedFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)
          pth.FlowsAndResultss(timeSegmentIndex).BusCalculatedFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
          pth.FlowsAndResultss(timeSegmentIndex).BusCalculatedFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
          pth.FlowsAndResultss(timeSegmentIndex).TramCalculatedFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
          pth.FlowsAndResultss(timeSegmentIndex).TramCalculatedFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
          pth.FlowsAndResultss(timeSegmentIndex).PedestrianCalculatedFlow.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero

        Next
      Next

      For Each turn In dataFileTransyt.TransytData.Network.Arms.Arms

        For Each ts In turn.TrafficStreams.TrafficStreams

          Dim randomFlow = randomNumbers.Next(0, 400)
          ts.GetFlowAt(timeSegmentIndex).TotalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
          ts.GetFlowAt(timeSegmentIndex).TotalFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)
          ts.GetFlowAt(timeSegmentIndex).NormalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
          ts.GetFlowAt(timeSegmentIndex).NormalFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)
          ts.GetFlowAt(timeSegmentIndex).BusFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
          ts.GetFlowAt(timeSegmentIndex).BusFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
          ts.GetFlowAt(timeSegmentIndex).TramFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
          ts.GetFlowAt(timeSegmentIndex).TramFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero

          ' Saturation flow is not kept per time segment, so it is redrawn (800 to 2499) on each
          ' pass and the value from the last time segment remains.
          ts.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomNumbers.Next(800, 2500), Cpdm.Units.Kind.Hours)


          ' Each source draws its own value, independent of its stream's flow, so source flows
          ' need not add up to the stream total.
          For Each sr In ts.Sources.Sources
            randomFlow = randomNumbers.Next(0, 400)
            sr.GetFlowAt(timeSegmentIndex).TotalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
            sr.GetFlowAt(timeSegmentIndex).TotalFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)
            sr.GetFlowAt(timeSegmentIndex).NormalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
            sr.GetFlowAt(timeSegmentIndex).NormalFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)
            sr.GetFlowAt(timeSegmentIndex).BusFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
            sr.GetFlowAt(timeSegmentIndex).BusFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
            sr.GetFlowAt(timeSegmentIndex).TramFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
            sr.GetFlowAt(timeSegmentIndex).TramFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
          Next
        Next
      Next

      For Each link In dataFileTransyt.TransytData.Network.Links.Links

        ' Links also set the plain TotalFlow value and have no normal, bus or tram fields here.
        Dim randomFlow = randomNumbers.Next(0, 400)
        link.Flows.getFlowsObj(timeSegmentIndex).TotalFlow.Value = New Cpdm.Units.FlowValue(randomFlow, Cpdm.Units.Kind.Hours)
        link.Flows.getFlowsObj(timeSegmentIndex).TotalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
        link.Flows.getFlowsObj(timeSegmentIndex).TotalFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)

        ' As with traffic streams, the draw from the last time segment is the one kept.
        link.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomNumbers.Next(800, 2500), Cpdm.Units.Kind.Hours)

        For Each lsr In link.Sources.Sources
          randomFlow = randomNumbers.Next(0, 400)
          lsr(timeSegmentIndex).TotalFlow.Value = New Cpdm.Units.FlowValue(randomFlow, Cpdm.Units.Kind.Hours)
          lsr(timeSegmentIndex).TotalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(randomFlow, Cpdm.Units.Kind.Hours)
          lsr(timeSegmentIndex).TotalFlowVeh.Value = New Cpdm.Units.VehicleFlowRate(randomFlow, Cpdm.Units.Kind.Hours)

        Next

      Next

    Next

    ' Re-enabled only after all time segments are filled.
    dataFileTransyt.UpdatesEnabled = True

  End Sub

End Class

End Namespace
