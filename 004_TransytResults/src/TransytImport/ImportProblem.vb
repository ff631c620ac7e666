' Holds one import problem as a message plus the card and line number it came from, each exposed
' read-only with a localised display name attribute.
Namespace TransytImport
    Friend Class ImportProblem

        Private _problem As String
        Private _card As String
        Private _lineNumber As Integer

        <Annotations.LocalisedDisplayName("Problem")>
        Public ReadOnly Property Problem As String
            Get
                Return _problem
            End Get
        End Property

        <Annotations.LocalisedDisplayName("Card Number")>
        Public ReadOnly Property Card As String
            Get
                Return _card
            End Get
        End Property

        <Annotations.LocalisedDisplayName("Line Number")>
        Public ReadOnly Property LineNumber As Integer
            Get
                Return _lineNumber
            End Get
        End Property

        ''' <summary>
        ''' All three values are fixed here and no setters exist, so a problem never changes after
        ''' it is created.
        ''' </summary>
        Public Sub New(problem As String, Card As String, linenumber As Integer)
            _problem = problem
            _card = Card
            _lineNumber = linenumber
        End Sub
    End Class

End Namespace
