' Holds process-wide settings as public shared mutable fields: a debug flag that starts off and a
' default stage minimum that starts at 30.
Namespace App.SignalDefaults
  Friend Class SignalDefaultSettings

    Public Shared _debugEnabled As Boolean = False
    Public Shared _defaultStageMinimum As Integer = 30 'TRANSYT Stream
    Public Shared Sub Reset()
    End Sub


  End Class
End Namespace
