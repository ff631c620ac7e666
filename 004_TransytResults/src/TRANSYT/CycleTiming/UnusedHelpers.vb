' Declares an empty friend class with no members.
Namespace Transyt.CycleTiming
    Friend Class UnusedHelpers
    End Class
End Namespace
