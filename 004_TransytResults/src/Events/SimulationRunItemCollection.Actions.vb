' Holds the pending events of one simulation run and hands them out one at a time. Events added as
' ready are served first, in the order they arrived, and timed events are kept in a list sorted by
' _timeSeconds and served from its front. Cancelling is lazy: MarkCancelled only records the
' event, and the event is dropped when it reaches the front of the timed list, either while taking
' the next event or while adding a new one. AddEvent places an event by checking both ends of the
' list first and otherwise searching with FindInsertNode, which reuses the node found by the
' previous search to narrow its range. Reset empties all three collections and advances the run
' number, which also decides whether the optional file logging writes anything.
Imports System.IO

Namespace Events
    Public Class EventList
        ''' <summary>
        ''' Events to be run at once, served first in, first out, ahead of every timed event.
        ''' </summary>
        Private _readyEvents As LinkedList(Of SimulationEvent) = New LinkedList(Of SimulationEvent)()
        Private _events As LinkedList(Of SimulationEvent) = New LinkedList(Of SimulationEvent)()
        ''' <summary>
        ''' Events marked by MarkCancelled; an entry leaves this set when its event is discarded
        ''' from the front of _events.
        ''' </summary>
        Private _cancelledEvents As HashSet(Of SimulationEvent) = New HashSet(Of SimulationEvent)()
        ''' <summary>
        ''' Node found by the last middle insert, kept as a search hint; once that node leaves the
        ''' list its List property is Nothing and the hint is ignored.
        ''' </summary>
        Private _lastInsertNode As LinkedListNode(Of SimulationEvent)

        ''' <summary>
        ''' Logging writes only when this is True, the current run equals LoggedRun and the shared
        ''' line count is under 6000; each write opens the log file in append mode and closes it
        ''' again.
        ''' </summary>
        Private _logEnabled As Boolean = False
        Private Const LogFilePath As String = "C:\data\temp\events.txt"
        Private Const LoggedRun As Integer = 1
        ''' <summary>
        ''' Starts at 0 and is raised by each Reset, so the run after the first Reset is the one
        ''' that matches LoggedRun.
        ''' </summary>
        Private _runNumber As Integer = 0
        Private Shared _loggedLineCount As Integer = 0


        Public Function GetAndRemoveNextEvent() As SimulationEvent
            Dim eventAction As SimulationEvent = TakeNextEvent()
            If _logEnabled Then
                If _runNumber = LoggedRun Then
                    If _loggedLineCount < 6000 Then
                        Dim m_file As New StreamWriter(LogFilePath, True)
                        m_file.WriteLine(CStr(_runNumber) + ";" + "List.GetAndRemoveNextEvent; " + " Current Time Now; " + CStr(eventAction._time.second) + "; Processing; " + eventAction.ToString)
                        m_file.Close()
                    End If
                End If
            End If
            Return eventAction
        End Function

        Private Function TakeNextEvent() As SimulationEvent
            ' Ready events win over timed ones whatever their time, and they are not checked
            ' against the cancelled set.
            If _readyEvents.Count > 0 Then
                Dim node As LinkedListNode(Of SimulationEvent) = _readyEvents.First
                _readyEvents.Remove(node)
                Return node.Value
            ElseIf _events.Count = 0 Then
                ' Both lists are empty, so there is nothing to hand out.
                Return Nothing
            Else
                Dim node As LinkedListNode(Of SimulationEvent) = _events.First
                _events.Remove(node)
                ' A cancelled event is discarded and its mark cleared, then the search repeats, so
                ' a run of cancelled events at the front is skipped in one call.
                If _cancelledEvents.Contains(node.Value) Then
                    _cancelledEvents.Remove(node.Value)
                    Return TakeNextEvent()
                Else
                    Return node.Value
                End If
            End If
        End Function

        Public Sub MarkCancelled(ByVal eventAction As SimulationEvent)
            _cancelledEvents.Add(eventAction)
        End Sub

        Public Sub AddEvent(ByVal eventAction As SimulationEvent)
            If _logEnabled Then
                If _runNumber = LoggedRun Then
                    If _loggedLineCount < 6000 Then
                        Dim m_file As New StreamWriter(LogFilePath, True)
                        m_file.WriteLine(CStr(_runNumber) + ";" + "List.AddEvent; " + "time; " + CStr(eventAction._timeSeconds) + "; event;" + eventAction.ToString)
                        m_file.Close()
                    End If
                End If
            End If

            ' Cancelled events at the head are discarded first, so the comparison with the first
            ' event below uses a live event.
            While _events.Count > 0
                If _cancelledEvents.Contains(_events.First.Value) Then
                    _cancelledEvents.Remove(_events.First.Value)
                    _events.RemoveFirst()
                Else
                    Exit While
                End If
            End While
            If _events.Count = 0 Then
                _events.AddFirst(eventAction)
                Exit Sub
            End If
            ' A time equal to the head's goes in front of it; for example, with the head at 10 s,
            ' a new event at 10 s is placed first.
            If _events.First.Value._timeSeconds >= eventAction._timeSeconds Then
                _events.AddFirst(eventAction)
                Exit Sub
            End If
            'Put event before the event which starts after it
            'Same time should get put at the back of the queue
            If eventAction._timeSeconds >= _events.Last.Value._timeSeconds Then
                _events.AddLast(eventAction)
            Else
                ' At this point the first event is earlier and the last is later than the new one,
                ' so a later node is sure to exist inside the list.
                Dim node = FindInsertNode(eventAction._timeSeconds)
                If node Is Nothing Then
                    _events.AddLast(eventAction)
                Else
                    _events.AddBefore(node, eventAction)
                End If
                ' The hint is the successor that was found, not the newly inserted node.
                _lastInsertNode = node
            End If
        End Sub

        ''' <summary>
        ''' Returns the first node whose time is strictly greater than timeSeconds, so an event with
        ''' an equal time lands after the existing ones. With a usable hint, the range runs from the
        ''' hint to the last node when timeSeconds is not earlier than the hint, and otherwise from
        ''' the first node to the hint.
        ''' </summary>
        Private Function FindInsertNode(ByVal timeSeconds As Double) As LinkedListNode(Of SimulationEvent)
            Dim lower As LinkedListNode(Of SimulationEvent)
            Dim upper As LinkedListNode(Of SimulationEvent)
            Dim limit As LinkedListNode(Of SimulationEvent)
            If _lastInsertNode IsNot Nothing AndAlso _lastInsertNode.List IsNot Nothing Then
                If timeSeconds >= _lastInsertNode.Value._timeSeconds Then
                    lower = _lastInsertNode
                    upper = _events.Last
                    limit = _events.Last
                Else
                    lower = _events.First
                    upper = _lastInsertNode
                    limit = _lastInsertNode
                End If
            Else
                lower = _events.First
                upper = _events.Last
                limit = _events.Last
            End If
            ' lower walks forward and upper walks backward together. A lower that is later than
            ' timeSeconds is the answer, and an upper that is not later means its Next is. For
            ' example, with times 0, 5, 10, 15 and timeSeconds 7, the pairs (0,15) and (5,10)
            ' advance, then lower at 10 is later and is returned, so 7 goes between 5 and 10.
            Do While lower.Next IsNot Nothing
                If lower.Value._timeSeconds <= timeSeconds Then
                    If upper.Value._timeSeconds > timeSeconds Then
                        ' When lower sits just before the range limit and the limit is later, the
                        ' limit itself is the insert point.
                        If lower.Next.Equals(limit) AndAlso timeSeconds < limit.Value._timeSeconds Then
                            Return limit
                        End If
                        lower = lower.Next
                        upper = upper.Previous
                    Else
                        Return upper.Next
                    End If
                Else
                    Return lower
                End If
            Loop
            ' Reached only if lower gets to the last node without a later node being found.
            Throw New Exception("This should never happen")
        End Function

        Public Sub AddReadyEvent(ByVal eventAction As SimulationEvent)
            If _logEnabled Then
                If _runNumber = LoggedRun Then
                    If _loggedLineCount < 6000 Then
                        Dim m_file As New StreamWriter(LogFilePath, True)
                        m_file.WriteLine(CStr(_runNumber) + ";" + "List.AddNowEvent; " + "time; " + CStr(eventAction._timeSeconds) + "; event;" + eventAction.ToString)
                        m_file.Close()
                    End If
                End If
            End If

            _readyEvents.AddLast(eventAction)
        End Sub

        Public Sub Reset()
            _readyEvents.Clear()
            _events.Clear()
            _cancelledEvents.Clear()
            _lastInsertNode = Nothing
            ' The run counter is not cleared, so it counts the resets made on this list.
            _runNumber += 1
        End Sub
    End Class
End Namespace
