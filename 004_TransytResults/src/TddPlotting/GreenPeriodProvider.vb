Namespace TddPlotting
''' <summary>
''' Supplies the green windows of a link from one of two sources, chosen by flow mode in Configure.
''' Windows are in seconds within the signal cycle.
''' </summary>
Friend Class GreenPeriodProvider
    

#Region "Shared Members"

    ''' <summary>
    ''' Signals mode
    ''' </summary>
    Public Enum SignalSource
        ''' <summary>
        ''' Signals are read from the network through controller models that are built on demand and
        ''' cached per stream.
        ''' </summary>
        Network
        ''' <summary>
        ''' Signals are read from the signal plan of the configured time segment in the data file,
        ''' with no local cache.
        ''' </summary>
        ControllerStream
    End Enum

#End Region 'Shared Members

#Region "Private Members"

    ''' <summary>Ingoing data file</summary>
    Private mDataFile As TRANSYT.DataFileNS.DataFileTransyt

    ''' <summary>Signals (if reading from controller streams)</summary>
    Private mSignals As SignalControl.SignalPlan

    ''' <summary>Local buffer</summary>
    Private mControllerCache As System.Collections.Generic.Dictionary(Of String, SignalModel.SignalControllerModel)

    ''' <summary>Mode we are reading signals from</summary>
    Private mSignalSource As SignalSource

#End Region 'Private Members

#Region "Constructors"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="dataFile">Data file for reading signals from</param>
    ''' <param name="flowMode">Flow Mode (influences which set of signals are used)</param>
    Public Sub New(ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal flowMode As Weight, ByVal timesegment As Integer)
        mDataFile = dataFile
        ' Configure can be called again later to change the mode or the time segment without
        ' rebuilding the provider.
        Configure(flowMode, timesegment)
    End Sub

    ''' <summary>
    ''' Only drops references. Any call that reads mDataFile afterwards throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub Dispose()
        mDataFile = Nothing
        mSignals = Nothing
        mControllerCache = Nothing
    End Sub

#End Region 'Constructors

#Region "Public Methods"
    ''' <summary>
    ''' Returns Nothing in ControllerStream mode, or until GetPhaseGreenIntervals has read this
    ''' stream in Network mode. The cache is only filled there.
    ''' </summary>
    Public Function GetCachedController(ByVal link As String) As SignalModel.SignalControllerModel
        If Me.mControllerCache Is Nothing Then
            Return Nothing
        ElseIf Not Me.mControllerCache.ContainsKey(link) Then
            Return Nothing
        Else
            Return Me.mControllerCache(link)
        End If
    End Function

    ''' <summary>
    ''' Gets the mode we will be using to read signals in
    ''' </summary>
    ''' <param name="FlowMode">Flow Mode (determines which set of signals to read)</param>
    ''' <returns>output mode</returns>
    Private Function GetSignalSource(ByVal flowMode As Weight) As SignalSource

        'Ensure we use the correct files
        Select Case flowMode
            Case Weight.Lightest, Weight.Light, Weight.Normal
                Return SignalSource.Network

            Case Weight.Heavy, Weight.Heaviest
                Return SignalSource.ControllerStream

            ' Any Weight not listed above throws, so a new flow mode must be mapped here before
            ' Configure can accept it.
            Case Else
                Throw New NotImplementedException("Unknown Flow Mode")

        End Select

    End Function

    ''' <summary>
    ''' Setup the signals in this class
    ''' </summary>
    Public Sub Configure(ByVal flowMode As Weight, ByVal timesegment As Integer)

        ' The mode is set before the branch below relies on it. Switching to ControllerStream
        ' drops the cache. Switching to Network keeps an existing cache, so models built earlier
        ' are reused.
        mSignalSource = GetSignalSource(flowMode)

        Select Case Me.mSignalSource

            Case SignalSource.ControllerStream

                'Don't need the local buffer, we can read from TRANSYTData
                Me.mControllerCache = Nothing

                'Setup the signals for read from TRANSYTData
                Me.mSignals = Nothing
                ' If the data file has nothing for this time segment, mSignals stays Nothing.
                If mDataFile(timesegment) IsNot Nothing Then
                    Me.mSignals = mDataFile(timesegment).InputData.signals
                End If

            Case SignalSource.Network

                If Me.mControllerCache Is Nothing Then
                    Me.mControllerCache = New System.Collections.Generic.Dictionary(Of String, SignalModel.SignalControllerModel)
                End If
                Me.mSignals = Nothing

        End Select

        'Refresh the buffer (if it is in use)
        If Me.mControllerCache IsNot Nothing Then
            ' Only models whose controller has UseSequence set get their first stage sequence
            ' reapplied. In ControllerStream mode the cache is Nothing, so this loop is skipped.
            For Each signal As SignalModel.SignalControllerModel In Me.mControllerCache.Values
                If signal.XSignalController.UseSequence IsNot Nothing Then
                    signal.ApplyFirstStageSequence()
                End If
            Next signal
        End If

    End Sub

    ''' <summary>
    ''' Get effective green times for the link
    ''' </summary>
    ''' <param name="Link">Link</param>
    ''' <returns>Signal periods</returns>
    Public Function GetPhaseWindows(ByVal link As TddPlotting.ControlItem, ByVal startTime As Double, ByVal endTime As Double, ByVal cycleTime As Integer, ByVal left As Boolean) As System.Collections.Generic.List(Of TddPlotting.TimeWindow)

        'Get all green times
        Dim allGreens = Me.GetPhaseIntervals(link, PeriodTimeBasis.Effective, left)

        Dim output As New System.Collections.Generic.List(Of TimeWindow)

        ' The basis is always Effective, so left has no influence here; it only matters when the
        ' basis is Automatic.
        For Each green As TddPlotting.TimeWindow In allGreens

            'Adjust by start time / end time
            Dim slices = App.FileLoading.CircularRangeMath.SplitWrappedRange(
                            CInt(green.StartTime), CInt(green.EndTime),
                            CInt(startTime) Mod cycleTime, CInt(endTime) Mod cycleTime,
                            cycleTime
                         )

            'Add to output
            For Each item As App.Utilities.TextRange In slices
                output.Add(New TddPlotting.TimeWindow(item.Start, item.End))
            Next item
        Next green

        Return output

    End Function

    ''' <summary>
    ''' Get green times for the link
    ''' </summary>
    ''' <param name="Link">Link</param>
    ''' <param name="SignalStyle">Signals Style to return</param>
    ''' <returns>Signal periods</returns>
    Public Function GetPhaseIntervals(ByVal link As TddPlotting.ControlItem, ByVal SignalStyle As PeriodTimeBasis, ByVal Left As Boolean) As System.Collections.Generic.List(Of TddPlotting.TimeWindow)
        Dim actualSignalStyle As PeriodTimeBasis = SignalStyle

        If SignalStyle = PeriodTimeBasis.Automatic Then
            If Left Then
                actualSignalStyle = PeriodTimeBasis.Effective
            Else
                actualSignalStyle = PeriodTimeBasis.Actual
            End If
        End If

        'If we aren't controlled, ensure that we return that
        If Not link.IsSignalControlled Then
            'No signals bodge in
            Dim cycleTime As Double = Me.mDataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value
            ' An uncontrolled link is green for the whole network cycle. With a 90 s cycle this is
            ' one window from 0 to 90, which GetPhaseWindows then clips like any other green.
            Dim entirely As New TimeWindow(0, cycleTime)
            Return New System.Collections.Generic.List(Of TddPlotting.TimeWindow)(New TimeWindow() {entirely})
        End If

        'Get our signals for this link
        Dim firstPhase As String = link.Phase
        Dim rtnVal = New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
        ' Both phases are read from the same controller stream. Their windows are appended without
        ' merging, so overlapping greens appear twice.
        rtnVal.AddRange(Me.GetPhaseGreenIntervals(link.ControllerStreamID, firstPhase, actualSignalStyle))

        'If special phase, get the additional signals
        If link.Phase2Enabled Then
            Dim secondPhase As String = link.Phase2
            rtnVal.AddRange(Me.GetPhaseGreenIntervals(link.ControllerStreamID, secondPhase, actualSignalStyle))
        End If

        Return rtnVal

    End Function

    ''' <summary>
    ''' Get signals for a signals phase (which may or may not be active against a particular link).
    ''' Caches the values read from the file, and then returns them as required.
    ''' </summary>
    ''' <param name="ControllerStream">Controller stream</param>
    ''' <param name="signalStage">Signal stage to retrieve for</param>
    ''' <param name="SignalStyle">Signals Style to return</param>
    ''' <returns>Signal periods</returns>
    ''' <remarks>Exception thrown if file cannot be read, or 
    ''' Signals mode is unknown</remarks>
    Public Function GetPhaseGreenIntervals(ByVal controllerStream As String, ByVal signalStage As String, ByVal signalStyle As PeriodTimeBasis) As System.Collections.Generic.List(Of TddPlotting.TimeWindow)

        Select Case Me.mSignalSource

            Case SignalSource.ControllerStream
                'Read from TRANSYT

                If Me.mSignals Is Nothing OrElse Not Me.mSignals.ControllerStreams.ContainsKey(controllerStream) Then
                    'No stream? No green
                    Return New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
                End If
                Dim stream As SignalControl.ControllerStreamModel = Me.mSignals.ControllerStreams(controllerStream)

                If Not stream.Phases.ContainsKey(signalStage) Then
                    'No stage? No green then
                    Return New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
                End If

                ' Automatic lands in Case Else and throws, so callers must resolve it first. A
                ' missing stream or stage gives an empty list rather than an error.
                Select Case signalStyle
                    Case PeriodTimeBasis.Effective
                        Return Me.GetEffectivePeriods(stream.Phases(signalStage).GreenPeriods)
                    Case PeriodTimeBasis.Actual
                        Return Me.GetActualPeriods(stream.Phases(signalStage).GreenPeriods)
                    Case Else
                        Throw New System.NotImplementedException("Unknown Signal Style")
                End Select
                'Shouldn't get here

            Case SignalSource.Network

                ' A stream that is not found in the network gives an empty list, the same as a
                ' missing stream in ControllerStream mode.
                Dim xControllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = Me.mDataFile.TransytData.Network.GetControllerStream(controllerStream)
                If xControllerStream Is Nothing Then
                    Return New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
                End If

                ' A controller model is built once per stream, with its first stage sequence
                ' applied, and is reused by every later call. Configure keeps this cache while the
                ' mode stays Network.
                If Not Me.mControllerCache.ContainsKey(controllerStream) Then
                    Me.mControllerCache.Add(controllerStream, New SignalModel.SignalControllerModel(Me.mDataFile, xControllerStream))
                    Me.mControllerCache(controllerStream).ApplyFirstStageSequence()
                End If

                If Not Me.mControllerCache(controllerStream).Phases.ContainsKey(signalStage) Then
                    Return New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
                End If

                ' Automatic is rejected here just as it is for controller streams.
                Select Case signalStyle
                    Case PeriodTimeBasis.Effective
                        Return Me.GetEffectiveModelPeriods(Me.mControllerCache(controllerStream).Phases(signalStage).GreenPeriods)
                    Case PeriodTimeBasis.Actual
                        Return Me.GetActualModelPeriods(Me.mControllerCache(controllerStream).Phases(signalStage).GreenPeriods)
                    Case Else
                        Throw New System.NotImplementedException("Unknown Signal Style")
                End Select

                'Should not get here
            Case Else
                Throw New System.NotImplementedException("Unrecognised Signals Mode")

        End Select

    End Function
#End Region 'Public Methods

#Region "Private Methods"

    ''' <summary>
    ''' Gets the effective signal periods
    ''' </summary>
    ''' <param name="periods">Green periods to get from</param>
    ''' <returns>Effective signal periods</returns>
    Private Function GetEffectivePeriods(ByVal periods As System.Collections.Generic.IEnumerable(Of SignalControl.PhaseGreenPeriod)) As System.Collections.Generic.List(Of TddPlotting.TimeWindow)

        Dim super As New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
        For Each green As SignalControl.PhaseGreenPeriod In periods
            ' Effective start and end times are converted to Double to build the windows.
            super.Add(New TddPlotting.TimeWindow(CDbl(green.EffectiveStartTime), CDbl(green.EffectiveEndTime)))
        Next green

        Return super

    End Function

    ''' <summary>
    ''' Gets the actual signal periods
    ''' </summary>
    ''' <param name="periods">Green periods to get from</param>
    ''' <returns>Actual signal periods</returns>
    Private Function GetActualPeriods(ByVal periods As System.Collections.Generic.IEnumerable(Of SignalControl.PhaseGreenPeriod)) As System.Collections.Generic.List(Of TddPlotting.TimeWindow)

        Dim super As New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
        For Each green As SignalControl.PhaseGreenPeriod In periods
            super.Add(New TddPlotting.TimeWindow(CDbl(green.ActualStartTime), CDbl(green.ActualEndTime)))
        Next green

        Return super

    End Function

    ''' <summary>
    ''' Gets the effective signal periods
    ''' </summary>
    ''' <param name="periods">Green periods to get from</param>
    ''' <returns>Effective signal periods</returns>
    Private Function GetEffectiveModelPeriods(ByVal periods As System.Collections.Generic.IEnumerable(Of SignalModel.PhaseGreenPeriod)) As System.Collections.Generic.List(Of TddPlotting.TimeWindow)

        Dim super As New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
        For Each green As SignalModel.PhaseGreenPeriod In periods
            super.Add(New TddPlotting.TimeWindow(green.StartTimeEffective, green.EndTimeEffective))
        Next green

        Return super

    End Function

    ''' <summary>
    ''' Gets the actual signal periods
    ''' </summary>
    ''' <param name="periods">Green periods to get from</param>
    ''' <returns>Actual signal periods</returns>
    Private Function GetActualModelPeriods(ByVal periods As System.Collections.Generic.IEnumerable(Of SignalModel.PhaseGreenPeriod)) As System.Collections.Generic.List(Of TddPlotting.TimeWindow)

        Dim super As New System.Collections.Generic.List(Of TddPlotting.TimeWindow)
        For Each green As SignalModel.PhaseGreenPeriod In periods
            super.Add(New TddPlotting.TimeWindow(green.StartTime, green.EndTime))
        Next green

        Return super

    End Function

#End Region 'Private Methods

#Region "Public Enums"
    ''' <summary>
    ''' Automatic is resolved only in GetPhaseIntervals. GetPhaseGreenIntervals throws for it, so
    ''' any other caller must pass Actual or Effective.
    ''' </summary>
    Public Enum PeriodTimeBasis
        Actual
        Effective
        Automatic
    End Enum
#End Region 'Public Enums

End Class
End Namespace
