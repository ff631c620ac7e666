Namespace TransytAnalysis
''' <summary>
''' The time segments of a TRANSYT data file: their number and length come from the network
''' timings, and the first starts at the start time of the current demand set.
''' </summary>
Friend Class ResultsSetManagerImpl
    Inherits Animation.TimeSegmentController

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)
    End Sub

    ''' <summary>
    ''' Reads the segments again from the file. The current segment stays unless the file now has
    ''' fewer segments, when the last one becomes current.
    ''' </summary>
    Public Overrides Sub OnStateChanged(ByVal viewIn As Boolean)
        Dim data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA = DirectCast(_dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt).TransytData
        If data Is Nothing Then Exit Sub
        Dim timings As TransytResults.NetworkTimings = data.Network.NetworkOptions.NetworkTimings
        _timeSegmentCount = timings.NumberOfTimeSegments.Value
        _timeSegmentLength = New Cpdm.Units.Duration(timings.TimeSegmentLength.Value, Cpdm.Units.Kind.Minutes)
        Dim demandSet As TRANSYTDataModel.TRANSYTData.DemandSet = TryCast(_dataFile.DemandSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.DemandSet)
        If demandSet IsNot Nothing Then _startTime = demandSet.StartTime.Value
        If _currentSegment > _timeSegmentCount Then _currentSegment = _timeSegmentCount
    End Sub

End Class
End Namespace
