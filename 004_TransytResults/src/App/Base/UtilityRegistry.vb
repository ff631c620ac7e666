' Keeps one shared object for each utility role in static fields and hands it out through shared
' properties, so all code in the process reads the same instance for a role. A setter swaps the
' object in its slot. Later reads from anywhere return the new object, while references fetched
' earlier still point at the old one. A replacement therefore has to be assigned before the code
' meant to use it reads the slot. Each property is typed as its base class, so a subclass instance
' can be stored in its place.
Namespace App.Base
''' <summary>
''' Process-wide slots for replaceable utility services. Each starts with a default base instance,
''' so reads return a usable object until something is assigned.
''' </summary>
Friend Class UtilityRegistry

    ''' <summary>
    ''' Created when the class is first used. Replacing a slot affects every caller in the process.
    ''' </summary>
    Private Shared _utilGraph As GraphUtilityBase = New GraphUtilityBase
    Private Shared _utilGrid As ReportLayoutProviderBase = New ReportLayoutProviderBase
    Private Shared _utilDataOutline As DataOutlineProviderBase = New DataOutlineProviderBase
    Private Shared _utilDataEditor As DataItemCollectorBase = New DataItemCollectorBase
    Private Shared _utilFormDisplayer As DataEditorDispatcherBase = New DataEditorDispatcherBase
    Private Shared _utilReport As ReportProviderBase = New ReportProviderBase
    Private Shared _utilWindowLayout As FormNameResolverBase = New FormNameResolverBase
    Private Shared _utilDataGrid As FilterProviderBase = New FilterProviderBase
    ''' <summary>
    ''' Unlike the other default types, this one has no Base suffix, but the rule is the same: a
    ''' replacement must be an ItemSelectionResolver or a class derived from it.
    ''' </summary>
    Private Shared _utilSelection As ItemSelectionResolver = New ItemSelectionResolver
    Private Shared _utilAuditTrail As StatusListBase = New StatusListBase
    Private Shared _utilAnalyserGraphs As AnalyserGraphsBase = New AnalyserGraphsBase
    Private Shared _utilUsageTracking As UsageTrackerBase = New UsageTrackerBase

    Public Shared Property UtilGraph As GraphUtilityBase
        Get
            Return _utilGraph
        End Get
        Set(value As GraphUtilityBase)
            ' Only UtilGraph, UtilWindowLayout and UtilDataGrid reject Nothing. The other setters
            ' accept it, and their getters then return Nothing.
            If value Is Nothing Then
                ' A plain Exception is raised rather than an argument-specific type, so a handler
                ' has to catch Exception itself. The throw comes before the assignment, so the
                ' slot keeps its previous object.
                Throw New Exception("Item must not be null!")
            End If
            _utilGraph = value
        End Set
    End Property

    Public Shared Property UtilGrid As ReportLayoutProviderBase
        Get
            Return _utilGrid
        End Get
        Set(value As ReportLayoutProviderBase)
            ' Nothing in this class restores the default after this assignment. An emptied slot
            ' stays empty until a later set stores an object.
            _utilGrid = value
        End Set
    End Property

    Public Shared Property UtilDataOutline As DataOutlineProviderBase
        Get
            Return _utilDataOutline
        End Get
        Set(value As DataOutlineProviderBase)
            _utilDataOutline = value
        End Set
    End Property

    Public Shared Property UtilDataEditor As DataItemCollectorBase
        Get
            Return _utilDataEditor
        End Get
        Set(value As DataItemCollectorBase)
            _utilDataEditor = value
        End Set
    End Property

    Public Shared Property UtilFormDisplayer As DataEditorDispatcherBase
        Get
            Return _utilFormDisplayer
        End Get
        Set(value As DataEditorDispatcherBase)
            _utilFormDisplayer = value
        End Set
    End Property

    Public Shared Property UtilReport As ReportProviderBase
        Get
            Return _utilReport
        End Get
        Set(value As ReportProviderBase)
            _utilReport = value
        End Set
    End Property

    Public Shared Property UtilWindowLayout As FormNameResolverBase
        Get
            Return _utilWindowLayout
        End Get
        Set(value As FormNameResolverBase)
            If value Is Nothing Then
                ' This has the same guard as UtilGraph. On Nothing, the current resolver stays in
                ' place and the caller receives the Exception.
                Throw New Exception("Item must not be null!")
            End If
            _utilWindowLayout = value
        End Set
    End Property

    Public Shared Property UtilDataGrid As FilterProviderBase
        Get
            Return _utilDataGrid
        End Get
        Set(value As FilterProviderBase)
            If value Is Nothing Then
                ' The filter provider slot is protected the same way, so a failed assignment
                ' leaves reads unchanged.
                Throw New Exception("Item must not be null!")
            End If
            _utilDataGrid = value
        End Set
    End Property

    Public Shared Property UtilSelection As ItemSelectionResolver
        Get
            Return _utilSelection
        End Get
        Set(value As ItemSelectionResolver)
            _utilSelection = value
        End Set
    End Property

    Public Shared Property UtilAuditTrail As StatusListBase
        Get
            Return _utilAuditTrail
        End Get
        Set(value As StatusListBase)
            _utilAuditTrail = value
        End Set
    End Property

    Public Shared Property UtilAnalyserGraphs As AnalyserGraphsBase
        Get
            Return _utilAnalyserGraphs
        End Get
        Set(value As AnalyserGraphsBase)
            _utilAnalyserGraphs = value
        End Set
    End Property

    Public Shared Property UtilUsageTracking As UsageTrackerBase
        Get
            Return _utilUsageTracking
        End Get
        Set(value As UsageTrackerBase)
            ' This slot follows the unchecked pattern. The stored object is seen only by reads
            ' made after this assignment.
            _utilUsageTracking = value
        End Set
    End Property

End Class
End Namespace
