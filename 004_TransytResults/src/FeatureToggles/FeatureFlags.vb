' Five process-wide Boolean switches that any code can read or reassign at run time; all start as
' True.
Namespace FeatureToggles
Class FeatureFlags
    Public Shared EnableFeature1 As Boolean = True
    Public Shared EnableFeature2 As Boolean = True
    Public Shared EnableFeature3 As Boolean = True
    Public Shared EnableFeature4 As Boolean = True
    Public Shared EnableFeature5 As Boolean = True

End Class
End Namespace
