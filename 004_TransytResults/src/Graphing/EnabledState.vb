' Holds whether something is enabled, together with a message explaining why it is disabled; both
' can be changed after construction.
Namespace Graphing
Friend Class EnabledState
    ''' <summary>
    ''' These defaults are always overwritten, since the only constructor sets both fields.
    ''' </summary>
    Private _enabled As Boolean = True
    Private _disabledExplanationMessage As String = ""

    Public Property Enabled As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property

    Public Property DisabledExplanationMessage As String
        Get
            Return _disabledExplanationMessage
        End Get
        Set(ByVal value As String)
            _disabledExplanationMessage = value
        End Set
    End Property

    Public Sub New(EnabledIn As Boolean, DisabledExplanationMessageIn As String)
        _enabled = EnabledIn
        _disabledExplanationMessage = DisabledExplanationMessageIn
    End Sub

End Class
End Namespace
