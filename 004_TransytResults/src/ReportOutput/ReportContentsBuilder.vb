Namespace ReportOutput
Public Class ReportContentsBuilder

#Region "Fields and properties"
    Private _contentsHTML As String
    Private _showContentsExpanded As Boolean = False

    Public Property ShowContentsExpanded() As Boolean
        Get
            Return _showContentsExpanded
        End Get
        Set(ByVal Value As Boolean)
            _showContentsExpanded = Value
        End Set
    End Property

    'Read-only due to the private fields; this is on purpose, so code in here must be the only code allowed to set these
    Public ReadOnly Property ReportContentsTree() As String
        Get
            Return _contentsHTML
        End Get
    End Property
#End Region

    Public Sub ClearContents()
        ' Until this or AppendLine is called, ReportContentsTree returns Nothing.
        _contentsHTML = ""
    End Sub
    Public Sub AppendLine(ByVal ContentsEntry As String)
        ' Every entry ends with a newline. Appending to Nothing works because & treats Nothing as
        ' empty.
        _contentsHTML &= ContentsEntry & vbNewLine
    End Sub


End Class
End Namespace
