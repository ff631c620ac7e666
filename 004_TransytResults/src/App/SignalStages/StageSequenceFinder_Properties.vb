' Exposes the finder's counts and its output-ordering switch. NumberOfPhases must be set before
' GenerateStages or BuildSequences. NumberOfStages can be set directly instead of running
' GenerateStages, and the two sequence counts are read-only results.
Namespace App.SignalStages
    Partial Class StageSequenceFinder
        Public Property NumberOfPhases() As Int32
            Get
                Return mNumberOfPhases
            End Get
            Set(value As Int32)
                mNumberOfPhases = value
            End Set
        End Property


        Public Property NumberOfStages() As Int32
            Get
                Return mNumberOfStages
            End Get
            Set(value As Int32)
                mNumberOfStages = value
            End Set
        End Property


        Public ReadOnly Property NumberOfDistinctSequences() As Int32
            Get
                Return NumDistinctSeqs
            End Get
        End Property

        Public ReadOnly Property TotalSequencesGenerated() As Int64
            Get
                Return TotalSeqs
            End Get
        End Property

        ''' <summary>
        ''' Typed as Object but stored as a Boolean through CBool, so a value CBool cannot convert
        ''' throws; when True, BuildSequences rotates each sequence to start at its lowest stage and
        ''' removes duplicates.
        ''' </summary>
        Public Property OrderOutput() As Object
            Get
                Return mOrderOutput
            End Get
            Set(value As Object)
                mOrderOutput = CBool(value)
            End Set
        End Property

    End Class
End Namespace
