' Keeps one shared ConsoleDialogueService, created when the class is first used, that any code can
' read or replace through UtilImport.
Namespace TransytImport
Friend Class ImportUtilityHolder
    Private Shared _utilImport As New ConsoleDialogueService
    Public Shared Property UtilImport() As ConsoleDialogueService
        Get
            Return ImportUtilityHolder._utilImport
        End Get
        Set(ByVal value As ConsoleDialogueService)
            ImportUtilityHolder._utilImport = value
        End Set
    End Property
End Class
End Namespace
