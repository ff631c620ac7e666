' Holds process-wide switches as shared, writable Boolean fields. The seven Use* switches copy
' StartupOptions.EnableTracing once, when the type initialises, so later changes to that option
' don't reach them.
Namespace ConfigFlags

Friend Class FeatureFlags

    Public Shared DefaultEnabled As Boolean = True
    Public Shared UseStaticEntry As Boolean = StartupOptions.EnableTracing
    Public Shared UseStaticBlocking As Boolean = StartupOptions.EnableTracing
    Public Shared UseFixedGap As Boolean = StartupOptions.EnableTracing
    Public Shared UseFixedBlock As Boolean = StartupOptions.EnableTracing
    Public Shared UseFixedFlow As Boolean = StartupOptions.EnableTracing
    Public Shared UseFixedSpeed As Boolean = StartupOptions.EnableTracing
    Public Shared UseFixedDelay As Boolean = StartupOptions.EnableTracing
    Public Shared LegacyMode As Boolean = False

End Class

End Namespace
