' Gives text through GetText, takes a string list through LoadItems and has a Reset.
Namespace DebugLogging
    Friend Interface IStringProvider
        Function GetText() As String
        Sub Reset()
        Sub LoadItems(ByVal items As List(Of String))
    End Interface
End Namespace
