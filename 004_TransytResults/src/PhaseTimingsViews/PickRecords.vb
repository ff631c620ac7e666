' Records for hit-testing in phase timing views. PickRegion links a drawing region to the object
' it stands for, plus an optional tag. PickPhaseRecord keeps, under a phase id, a list of hit
' indices and a map from index to name.
Imports Framework.DataFileNS

Namespace PhaseTimingsViews
Friend Class PickRegion
    Public ReadOnly _region As System.Drawing.Region
    Public ReadOnly _objectRef As Object
    Public ReadOnly _tag As String

    Public Sub New(objectRegionIn As System.Drawing.Region, objectRefIn As Object, Optional tagIn As String = "")
        _region = objectRegionIn
        _objectRef = objectRefIn
        _tag = tagIn
    End Sub

End Class

Friend Class PickPhaseRecord
    Public ReadOnly _hits As System.Collections.Generic.List(Of Integer)
    Public ReadOnly _names As System.Collections.Generic.Dictionary(Of Integer, String)
    Public ReadOnly _phaseId As String
    ''' <summary>
    ''' Both collections start empty; only the phase id comes from the arguments.
    ''' </summary>
    Public Sub New(ByVal phase As SignalModel.PlanPhase,
                        ByVal dataFile As DataFile)

        _phaseId = phase.Id
        _hits = New System.Collections.Generic.List(Of Integer)
        _names = New Dictionary(Of Integer, String)
    End Sub

End Class

End Namespace
