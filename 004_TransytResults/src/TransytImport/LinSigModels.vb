' Holds imported analysis data in plain in-memory classes: an AnalysisModel keys analysis sets by
' integer, each set keys phases and stages by string, and each phase keeps an ordered list of
' green periods. Every stored value is a String, so nothing is parsed or checked at this level.
' The collections are created with their owners and the properties have no setters. Contents are
' therefore changed through the returned dictionaries and list, never by replacing them.
Namespace TransytImport

    Class AnalysisModel

#Region "Attributes"

        Private _analysisSets As New Dictionary(Of Integer, LinSigAnalysisSet)

#End Region ' Attributes

#Region "Properties"

        ReadOnly Property AnalysisSets() As IDictionary(Of Integer, LinSigAnalysisSet)
            Get
                Return _analysisSets
            End Get
        End Property

#End Region ' Properties

    End Class

    Class LinSigAnalysisSet

#Region "Attributes"

        Private _phases As New Dictionary(Of String, Phase)
        Private _stages As New Dictionary(Of String, Stage)

#End Region ' Attributes

#Region "Properties"

        ReadOnly Property Phases() As IDictionary(Of String, Phase)
            Get
                Return _phases
            End Get
        End Property

        ReadOnly Property Stages() As IDictionary(Of String, Stage)
            Get
                Return _stages
            End Get
        End Property

#End Region ' Properties

    End Class

    Class Phase

#Region "Attributes"

        ''' <summary>
        ''' List order is insertion order, so green periods stay in the order they were added.
        ''' </summary>
        Private _greenPeriods As New List(Of LinSigGreenPeriod)

#End Region ' Attributes

        ReadOnly Property GreenPeriods As IList(Of LinSigGreenPeriod)
            Get
                Return _greenPeriods
            End Get
        End Property
    End Class

    Class Stage

#Region "Attributes"

        Public Name As String
        Public Description As String
        Public Code As String
        Public Units As String

#End Region ' Attributes

    End Class

    Class LinSigGreenPeriod
        ''' <summary>
        ''' Start and End are kept as raw text; no conversion or range check happens here.
        ''' </summary>
        Public Start As String
        ''' <summary>
        ''' End is a reserved word in Visual Basic, hence the brackets.
        ''' </summary>
        Public [End] As String
        Public Colour As String
        Public Signal As String
        Public Note As String
    End Class

End Namespace
