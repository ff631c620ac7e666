' Holds enabled and locked flags and a default flow, which ResetFlow, overridable by subclasses,
' sets back to zero.
Imports FrameworkModelUnits.Flow
Namespace NetworkModel
    Public Class ResettableFlowState
        Public _isEnabled As Boolean
        Public _isLocked As Boolean
        Public _defaultFlow As UnitFlowPCU = UnitFlowPCU.Zero
        Public Overridable Sub ResetFlow()
            Me._defaultFlow = UnitFlowPCU.Zero
        End Sub
    End Class
End Namespace
