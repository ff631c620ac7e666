' Names of three telemetry properties recorded for a run: traffic model, run type and
' optimisation.
Namespace FrameworkGui.Utilities

  Public Enum TelemetryProperty
    Run_TrafficModel
    Run_Type
    Run_Optimisation
  End Enum
End Namespace
