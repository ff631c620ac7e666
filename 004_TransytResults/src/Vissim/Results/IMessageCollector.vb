' Collects messages into five string-keyed dictionaries of ResultValue, each fetched by its own
' Get method, beside a settable list of discovered messages.
Namespace Vissim.Results
    Friend Interface IMessageCollector
        Property DiscoveredMessages As List(Of String)
        ''' <summary>
        ''' Each Get method takes a refresh flag and an optional filter string.
        ''' </summary>
        Function GetMessagesA(ByVal refresh As Boolean, Optional ByVal filter As String = "") As Dictionary(Of String, ResultValue)
        Function GetMessagesB(ByVal refresh As Boolean, Optional ByVal filter As String = "") As Dictionary(Of String, ResultValue)
        Function GetMessagesC(ByVal refresh As Boolean, Optional ByVal filter As String = "") As Dictionary(Of String, ResultValue)
        Function GetMessagesD(ByVal refresh As Boolean, Optional ByVal filter As String = "") As Dictionary(Of String, ResultValue)
        Function GetMessagesE(ByVal refresh As Boolean, Optional ByVal filter As String = "") As Dictionary(Of String, ResultValue)
    End Interface
End Namespace
