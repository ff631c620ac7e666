' Holds one stage plan as three collections: library stages keyed by ID, resultant stages, and
' phase delays. The constructor keeps the passed references and does not copy them.
Imports SignalModel
Imports TransytSignals.Model

Namespace App.SignalStages
Friend Class StagePlan
    Public ReadOnly Property Stages As List(Of GuiResultantStage)
    Public ReadOnly Property Delays As List(Of PhaseDelayBase)
    Public ReadOnly Property LibraryStages As Dictionary(Of String, PlanLibraryStage)
    Public Sub New(libraryStagesIn As Dictionary(Of String, PlanLibraryStage), stagesIn As List(Of GuiResultantStage), delaysIn As List(Of PhaseDelayBase))
        _LibraryStages = libraryStagesIn
        _Stages = stagesIn
        _Delays = delaysIn
    End Sub
End Class
End Namespace
