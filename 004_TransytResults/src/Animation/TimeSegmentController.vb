' Tracks the number of time segments and the current one for a data file, and raises
' CurrentTimeSegmentChange whenever the current segment is set. It turns a segment number into a
' clock-range label from the start time and segment length. It also rewrites node paths so that
' the listed result and input elements and the flow elements carry a TimeSegment predicate for a
' given segment. The fields are protected so subclasses can fill in the count, start time and
' length; until then the count is -1 and the length is zero minutes. IsInCurrentSegment compares
' items against the data file's TimeSegmentManager, not against this controller's own current
' segment.
Imports Framework.DataFileNS
Imports Cpdm.Units
Imports Core
Imports Localisation


Namespace Animation
Public Class TimeSegmentController

    ''' <summary>
    ''' Object should generate an event if current time segment is changed
    ''' </summary>
    Public Event CurrentTimeSegmentChange As TimeSegmentChangedHandler

    Public Delegate Sub TimeSegmentChangedHandler()

    ''' <summary>
    ''' protected variable so inherting class can access them
    ''' </summary>
    Protected _dataFile As DataFile
    ''' <summary>
    ''' While this stays -1, SetCurrentTimeSegment rejects every segment from 0 upwards.
    ''' </summary>
    Protected _timeSegmentCount As Integer = -1
    Protected _currentSegment As Integer = 1
    Protected _startTime As New DateTime(2000, 1, 1, 8, 0, 0)
    Protected _timeSegmentLength As New Duration(0, Kind.Minutes)
    Protected _alternativeLength As Duration
    Private _timeSegmentElements As String() = New String() {"Results", "TimeSegment", "TimeSegmentResults", "TimeSegmentInput"}

    Public ReadOnly Property NumberOfTimeSegments As Integer
        Get
            Return Me._timeSegmentCount
        End Get
    End Property

    Public ReadOnly Property CurrentTimeSegment As Integer
        Get
            Return Me._currentSegment
        End Get
    End Property

    Public ReadOnly Property TimeSegmentLength As Duration
        Get
            Return Me._timeSegmentLength
        End Get
    End Property

    Public Sub New(ByVal dataFileIn As DataFile)
        Me._dataFile = dataFileIn
    End Sub

    ''' <summary>
    ''' Sets the change time segment - will generate a change event
    ''' which will update data
    ''' </summary>
    ''' <param name="intNewTimeSeg"></param>
    ''' <remarks></remarks>
    Public Sub SetCurrentTimeSegment(ByVal intNewTimeSeg As Integer)
        ' Only the upper bound is checked; the event is raised even when the value does not
        ' change.
        If intNewTimeSeg > Me._timeSegmentCount Then Throw New Exception("Invalid Timestep")
        Me._currentSegment = intNewTimeSeg
        RaiseEvent CurrentTimeSegmentChange()
    End Sub

    Public Function FormatTimeSegment(ByVal timesegment As Integer, Optional ByVal drawInStep As Boolean = False) As String
        Return TimeSegmentController.FormatTimeSegmentLabel(_timeSegmentLength, _startTime, timesegment, drawInStep)
    End Function

    Protected Shared Function FormatTimeSegmentLabel(ByVal segmentLength As Duration, ByVal startTime As DateTime, ByVal timesegment As Integer, Optional ByVal drawInStep As Boolean = False) As String
        If timesegment = 0 Then
            Return Translator.Translate("Summary")
        End If
        ' Segment n spans minutes (n-1)*length to n*length after the start; e.g. start 08:00, 15
        ' minutes, segment 3 gives 08:30-08:45.
        Dim segmentStart As DateTime = startTime.AddMinutes(segmentLength.minute * (timesegment - 1))
        Dim segmentEnd As DateTime = startTime.AddMinutes(segmentLength.minute * (timesegment - 0))

        ' The format string passes through Translator as well; drawInStep only adds spaces around
        ' the dash.
        If drawInStep Then
            Return String.Format(Translator.Translate("{0:HH:mm} - {1:HH:mm}"), segmentStart, segmentEnd)
        Else
            Return String.Format(Translator.Translate("{0:HH:mm}-{1:HH:mm}"), segmentStart, segmentEnd)
        End If
    End Function

    Public Function IsInCurrentSegment(ByVal modelObject As IModelObject) As Boolean
        ' Time Segment Checking
        If modelObject Is Nothing Then
            ' Reaching Nothing ends the walk up the parent chain with True; any time-segment item
            ' on the way with a different segment returns False.
            Return True
        End If
        Dim timeSegmentItem As ITimeSegmentItem = TryCast(modelObject, ITimeSegmentItem)
        If timeSegmentItem IsNot Nothing Then
            If timeSegmentItem.AttTimesegment.Value <> Me._dataFile.TimeSegmentManager.CurrentTimeSegment Then
                Return False
            End If
        End If
        Return Me.IsInCurrentSegment(modelObject.Parent)
    End Function

    Public Overridable Function ShouldShowSegment(ByVal query As Integer) As Boolean
        ' Hides //tms/flows/totflow[@ts=0] due to available flag being for tss
        If Me.NumberOfTimeSegments = 1 And query = 0 Then
            Return False
        End If
        Return True
    End Function

    Public Function ToTimeSegmentPath(ByVal path As String, ByVal query As Integer) As String
        ' Adds attribute query if not exists
        ' and changes it to
        '    /tms[@ts='queryvalue']/flows[@ts='queryvalue']/
        If path.Contains("@TimeSegment=") = False Then
            ' The leading "/" lets the first element match the "/name/" pattern; it is stripped
            ' again after the loop, and only elements followed by "/" get a placeholder.
            path = "/" & path
            For Each item As String In _timeSegmentElements
                path = path.Replace(String.Format("/{0}/", item), String.Format("/{0}[@TimeSegment=]/", item))
            Next
            path = path.Substring(1)
            path = path.Replace("Flows/TotalFlow", "Flows[@TimeSegment=]/TotalFlow")
            path = path.Replace("Flows/NormalFlow", "Flows[@TimeSegment=]/NormalFlow")
            path = path.Replace("Flows/BusFlow", "Flows[@TimeSegment=]/BusFlow")
            path = path.Replace("Flows/TramFlow", "Flows[@TimeSegment=]/TramFlow")
        End If


        ' Paths with neither an existing predicate nor a matched element cannot be tied to a
        ' segment.
        If path.Contains("@TimeSegment=") = False Then
            Return Nothing
        End If

        Dim attributeIndex As Integer = path.IndexOf("@TimeSegment")
        ' The -1 drops the "[" before the first predicate, so the predicate can be rebuilt with
        ' the query value.
        Dim pathStart As String = path.Substring(0, attributeIndex - 1)
        Dim pathEnd As String = path.Substring(attributeIndex)

        ' Example with query 2: "Results[@TimeSegment=]/TimeSegment[@TimeSegment=]/Value" becomes
        ' "Results[@TimeSegment='2']/TimeSegment[@TimeSegment='2']/Value"; later predicates that
        ' already hold a value stay unchanged.
        pathEnd = pathEnd.Substring(pathEnd.IndexOf("]") + 1)
        pathEnd = pathEnd.Replace("[@TimeSegment=]", String.Format("[@TimeSegment='{0}']", query))

        ' construct string
        Dim newPath As String = String.Format("{0}[@TimeSegment='{1}']{2}", pathStart, query, pathEnd)
        ' Nothing also signals that rewriting changed nothing, e.g. when the first predicate
        ' already holds this value and no placeholders remain.
        If newPath = path Then
            Return Nothing
        Else
            Return newPath
        End If
    End Function

    Public Function ToCurrentTimeSegmentPath(ByVal path As String) As String
        Return Me.ToTimeSegmentPath(path, Me.CurrentTimeSegment)
    End Function


    ''' <summary>
    ''' Empty hook for subclasses.
    ''' </summary>
    Public Overridable Sub OnStateChanged(ByVal viewIn As Boolean)
    End Sub
End Class

End Namespace
