' Translates settings read from a controller stream into the values the signal model uses:
' manipulation mode, gaining delay type, the stage sequence in use and that sequence's cycling
' multiplicity. Each mapping is a Select Case that throws NotImplementedException on any value it
' does not list, so a new setting value fails instead of defaulting. IsStageCountConsistent builds
' on GetMultipleCyclingCount.
Imports TRANSYTDataModel.TRANSYTData

Namespace App.SignalDefaults
    Public Class StreamSettingsConverter
        Public Enum ManipulationMode
            Off
            [On]
        End Enum

        ''' <summary>
        ''' StageBased maps to Off and PhaseBased to On. The result is the local enum, not
        ''' BendContracts.ManipulationMode.
        ''' </summary>
        Public Shared Function GetSignalsManipulationMode(ByVal stream As ControllerStream) As ManipulationMode
            Dim result As ManipulationMode

            Select Case stream.Advanced.SignalsManipulationMode.Value
                Case BendContracts.ManipulationMode.ManipulationModeValue.StageBased
                    result = ManipulationMode.Off
                Case BendContracts.ManipulationMode.ManipulationModeValue.PhaseBased
                    result = ManipulationMode.On
                Case Else
                    Throw New System.NotImplementedException("Unknown Signals Manipulation Mode")
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Yields Flag.Relative or Flag.Absolute, the same flag kind that DelayCalculator compares
        ''' model.GainingDelayType against.
        ''' </summary>
        Public Shared Function GetGainingDelayType(ByVal stream As ControllerStream) As SignalModel.Flag
            Dim result As SignalModel.Flag

            Select Case stream.Properties.GainingDelayType.Value
                Case BendContracts.GainingDelaySetting.GainingDelayType.Relative
                    result = SignalModel.Flag.Relative
                Case BendContracts.GainingDelaySetting.GainingDelayType.Absolute
                    result = SignalModel.Flag.Absolute
                Case Else
                    Throw New NotImplementedException("Unknown Gaining Delay Type")
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Prefers the stream's UseSequenceObj and falls back to the first entry in StageSequences.
        ''' ArgumentException is raised only when that fallback also yields Nothing.
        ''' </summary>
        Public Shared Function GetStageSequence(ByVal stream As ControllerStream) As StageSequence
            Dim sequence = stream.UseSequenceObj
            If sequence Is Nothing Then
                sequence = stream.StageSequences.StageSequences.First()
            End If

            If sequence Is Nothing Then
                Throw New ArgumentException("Missing Stage Sequence!")
            End If

            Return sequence
        End Function

        Public Shared Function GetMultipleCyclingText(ByVal sequence As StageSequence) As String
            Return BendContracts.CyclingMultiplicity.FormatCyclingMultiplicity(sequence.MultipleCycling.Value)
        End Function

        ''' <summary>
        ''' Single through Quadruple map to 1 through 4 cycles per sequence.
        ''' </summary>
        Public Shared Function GetMultipleCyclingCount(ByVal sequence As StageSequence) As Integer
            Dim multipleCycling = sequence.MultipleCycling.Value

            Dim result As Integer
            Select Case multipleCycling
                Case BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Single
                    result = 1
                Case BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Double
                    result = 2
                Case BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Triple
                    result = 3
                Case BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Quadruple
                    result = 4
                Case Else
                    Throw New System.NotImplementedException("Unknown Multiple Cycling Number")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' The check is that the stage count equals base stages times cycles. For example, 3 base
        ''' stages with Double cycling need exactly 6 stages, and 5 stages give False.
        ''' </summary>
        Public Shared Function IsStageCountConsistent(ByVal stream As ControllerStream, ByVal sequence As StageSequence) As Boolean
            Dim numCycles = StreamSettingsConverter.GetMultipleCyclingCount(sequence)

            Dim numStages As Integer = stream.Stages.Stages.Count
            If stream.getBaseStagesObj.Count * numCycles <> numStages Then
                Return False
            Else
                Return True
            End If
        End Function
    End Class
End Namespace
