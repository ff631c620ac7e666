' The display format for phases and stages, either letters or numbers. The values are 0 and 1 in
' declaration order.
Namespace TRANSYT.Utilities
  <Serializable()> _
  Public Enum PhaseStageDisplayFormat
    Letters
    Numbers
  End Enum
End Namespace
