Namespace App.FileLoading
''' <summary>
''' Process-wide slots for the program's file opener and item finder, assigned at startup.
''' </summary>
Friend Class DataFileUtilities

    Public Shared UtilDataFile As FileOpenerBase
    Public Shared UtilItemFinding As ItemFinderBase

End Class
End Namespace
