' Holds one approach to a stopline: its settings, its demand flow and per-step entry flow pattern,
' and the link sources that join it to approaches upstream and downstream. The constructor fixes
' the settings. The network then wires sources in through the Friend add and remove methods, and
' the Set methods attach a default source and giveway data. Entry flow is derived on request:
' UpdateCurrentEntryFlow or SetEntryFlow rebuild CurrentEntryFlow from the stored pattern, and
' MergeFlow folds another approach's demand into this one. ComputeAverages caches cruise time and
' speed, and Dispose tears down the sources.
Namespace NetworkModel
Public Class Approach

    Public ReadOnly Network As SignalizedNetwork = Nothing

    Public ReadOnly Stopline As CtmLink = Nothing

    Public ReadOnly Id As String = ""

    Public ReadOnly Label As String = ""

    Public ReadOnly Length As FrameworkModelUnits.UnitDistance

    Public ReadOnly CapacityFactor As Double = -1.0

    Public ReadOnly FlowFactor As Double = -1.0

    Public ReadOnly QueueExcessLimit As Double = -1.0


    Public ReadOnly DosExcessLimit As Double = -1.0


    Public ReadOnly DosLowLimit As Double = -1.0


    Public ReadOnly IncludeInPi As Boolean = False


    Public ReadOnly StopWeighting As Double = 1.0


    Public ReadOnly DelayWeighting As Double = 1.0


    Public ReadOnly DetectorDistance As FrameworkModelUnits.UnitDistance

    Public ReadOnly IncludeInTxC As Boolean = False


    Private _givewayData As GivewayParameters ' the giveway data

    Public ReadOnly Property GivewayData() As GivewayParameters
        Get
            Return _givewayData
        End Get
    End Property

    Private _flow As Cpdm.Units.FlowRate

    Public ReadOnly Property Flow() As Cpdm.Units.FlowRate
        Get
            Return _flow
        End Get
    End Property
    Private _entryFlowPattern As FlowPattern

    Private _uniformFlow As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly Property UniformFlow() As FrameworkModelUnits.Flow.UnitFlowPCU
        Get
            Return _uniformFlow
        End Get
    End Property
    Private _cruiseSpeed As Cpdm.Units.Speed

    Public ReadOnly Property CruiseSpeed() As Cpdm.Units.Speed
        Get
            Return _cruiseSpeed
        End Get
    End Property


    Private _upstreamSources As New List(Of LinkSource)

    Public ReadOnly Property UpstreamSources() As IEnumerable(Of LinkSource)
        Get
            Return _upstreamSources
        End Get
    End Property

    Private _downstreamSources As New List(Of LinkSource)

    Public ReadOnly Property DownstreamSources() As IEnumerable(Of LinkSource)
        Get
            Return _downstreamSources
        End Get
    End Property

    Private _defaultSource As LinkSource

    Public ReadOnly Property DefaultSource() As LinkSource
        Get
            Return _defaultSource
        End Get
    End Property

    Private _currentEntryFlow As FlowPattern

    Public ReadOnly Property CurrentEntryFlow() As FlowPattern
        Get
            Return _currentEntryFlow
        End Get
    End Property
    Private _averageCruiseTime As Cpdm.Units.Duration


    Public ReadOnly Property AverageCruiseTime() As Cpdm.Units.Duration
        Get
            Return _averageCruiseTime
        End Get
    End Property


    Public Sub New(networkIn As SignalizedNetwork, stoplineIn As CtmLink, idIn As String, flowIn As Cpdm.Units.FlowRate, entryFlowPatternIn As FlowPattern, uniformFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU, lengthIn As FrameworkModelUnits.UnitDistance, queueExcessLimitValueIn As Double, dosExcessLimitValueIn As Double, dosLowLimitValueIn As Double, includeInPiIn As Boolean, stopWeightingIn As Double, delayWeightingIn As Double, includeInTxCIn As Boolean, detectorDistanceIn As FrameworkModelUnits.UnitDistance)
        Network = networkIn
        Stopline = stoplineIn
        Id = idIn
        ' Capacity and flow factors start at 1.0 for every approach, replacing the -1.0 field
        ' defaults, and no constructor argument sets them.
        CapacityFactor = 1.0
        FlowFactor = 1.0
        _flow = flowIn
        _entryFlowPattern = entryFlowPatternIn
        _uniformFlow = uniformFlowIn
        Length = lengthIn
        QueueExcessLimit = queueExcessLimitValueIn
        DosExcessLimit = dosExcessLimitValueIn
        DosLowLimit = dosLowLimitValueIn
        IncludeInPi = includeInPiIn
        StopWeighting = stopWeightingIn
        DelayWeighting = delayWeightingIn
        IncludeInTxC = includeInTxCIn
        DetectorDistance = detectorDistanceIn
    End Sub

    Public Sub SetDefaultSource(sourceIn As LinkSource)
        _defaultSource = sourceIn
    End Sub

    Public Sub SetGivewayData(givewayDataIn As GivewayParameters)
        _givewayData = givewayDataIn
    End Sub

    ''' <summary>
    ''' Duplicates are kept, so the same source added twice is held twice.
    ''' </summary>
    Friend Sub AddUpstreamSource(sourceIn As LinkSource)
        _upstreamSources.Add(sourceIn)
    End Sub

    Friend Sub AddDownstreamSource(sourceIn As LinkSource)
        _downstreamSources.Add(sourceIn)
    End Sub

    ''' <summary>
    ''' Both remove methods take out only the first matching entry and do nothing if the source is
    ''' absent.
    ''' </summary>
    Friend Sub RemoveUpstreamSource(sourceIn As LinkSource)
        _upstreamSources.Remove(sourceIn)
    End Sub

    Friend Sub RemoveDownstreamSource(sourceIn As LinkSource)
        _downstreamSources.Remove(sourceIn)
    End Sub

    ''' <summary>
    ''' AverageCruiseTime and CruiseSpeed hold the ApproachMetrics results only after this runs, and
    ''' they are not refreshed when sources or flows change later.
    ''' </summary>
    Public Sub ComputeAverages()
        _averageCruiseTime = GapAnalysis.ApproachMetrics.GetAverageCruiseTime(Me)
        _cruiseSpeed = GapAnalysis.ApproachMetrics.GetCruiseSpeed(Me)
    End Sub

    ''' <summary>
    ''' Disposes each upstream source and the default source, then drops the source lists, so
    ''' UpstreamSources and DownstreamSources return Nothing and UpdateCurrentEntryFlow would throw
    ''' on a disposed approach.
    ''' </summary>
    Public Sub Dispose()
        For Each source As LinkSource In UpstreamSources
            source.Dispose()
        Next
        If _defaultSource IsNot Nothing Then
            _defaultSource.Dispose()
        End If
        _givewayData = Nothing
        _upstreamSources = Nothing
        _downstreamSources = Nothing
    End Sub

    Public Sub MergeFlow(other As Approach)
        ' Adds the other pattern step by step, so both must have the same number of steps or
        ' AddPattern throws. The pattern is changed in place, so after SetEntryFlow, when
        ' CurrentEntryFlow is the same object, it changes too.
        _entryFlowPattern.AddPattern(other._entryFlowPattern)
        Dim mergedFlow As Cpdm.Units.FlowRate = _flow + other._flow
        _flow = mergedFlow
        _uniformFlow += other._uniformFlow
    End Sub

    Public Sub UpdateCurrentEntryFlow()
        ' An approach fed by upstream sources gets no entry pattern of its own. Otherwise the
        ' stored pattern is copied at its own average, which gives a scale factor of 1: steps 100,
        ' 200 and 300 with average 200 stay 100, 200 and 300.
        If UpstreamSources.Count > 0 Then
            _currentEntryFlow = Nothing
        Else
            _currentEntryFlow = New FlowPattern(_entryFlowPattern, _entryFlowPattern.AverageFlow)
        End If
    End Sub

    Public Function GetCurrentEntryFlow() As FlowPattern
        Return _currentEntryFlow
    End Function

    Public Sub SetEntryFlow(entryFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU)
        ' Rescales the stored pattern to the new average: steps 100 and 300 (average 200) set to
        ' 400 become 200 and 600. The result is kept as the new stored pattern, so later updates
        ' start from it.
        _currentEntryFlow = New FlowPattern(_entryFlowPattern, entryFlowIn)
        _entryFlowPattern = _currentEntryFlow
    End Sub

    ''' <summary>
    ''' Shadows hides Object.ToString, so Id is returned only when the call goes through an
    ''' Approach-typed reference.
    ''' </summary>
    Public Shadows Function ToString() As String
        Return Id
    End Function

End Class
End Namespace
