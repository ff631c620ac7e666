' Provides the shared logic for writing audit events into a project log held by a data file.
' Storage and event creation are left to subclasses through SaveEvent, AddComment and CreateEvent.
' The public entry points check excluded sources and the stop flag before calling LogEvent, which
' filters status messages, enforces the schema's maximum number of entries, fills in the new event
' and raises FileEventLogged. Clearing, removing and trimming edit the stored EventLogs directly
' and then announce the change through the same event. Setting StopLogging writes a start or stop
' entry itself, even while logging is stopped.
Imports Framework.DataFileNS
Imports Framework.DataFileNS.EventLogging
Imports Localisation
Imports Utilities
Imports BendContracts

Namespace AuditTrail
    Public MustInherit Class AuditLogBase

        Protected AuditTrailInstance As IProjectLog
        Protected CurrentDataFile As DataFile
        ''' <summary>
        ''' Set through StopLogging and also when the entry limit is reached; while True, only
        ''' Comment events pass IsLoggingEnabledType.
        ''' </summary>
        Protected LoggingStopped As Boolean = False
        ''' <summary>
        ''' Guards LogStartStop, so the start/stop entry is written only after the base constructor
        ''' has run.
        ''' </summary>
        Protected IsConstructed As Boolean = False

        Protected MustOverride Sub SaveEvent(ByVal item As IEventLog)
        Protected MustOverride Sub AddComment(ByVal status As String)
        Protected MustOverride Function CreateEvent() As IEventLog

        Public ReadOnly Property GetFileEventLog() As IEnumerable(Of IEventLog)
            Get
                Return AuditTrailInstance.EventLogss.EventLogs
            End Get
        End Property

        ''' <summary>
        ''' Event names containing any of these strings are never logged; matching is a
        ''' case-sensitive substring search.
        ''' </summary>
        Protected Function GetExcludedSources() As IList(Of String)
            Return {"Netcon"}
        End Function

        Public ReadOnly Property AuditTrail() As IProjectLog
            Get
                Return AuditTrailInstance
            End Get
        End Property

        Public Event FileEventLogged As FileEventLoggedHandler

        Protected Function LogEvent(ByVal EventName As String, _
                                 ByVal Description As String, _
                                 ByVal DataSets As String, _
                                 ByVal UserName As String, _
                                 ByVal EventType As EventLogging.EnumEventType) As Boolean
            ' Without a data file, nothing is logged and False is returned.
            If CurrentDataFile Is Nothing Then Return False

            For Each eventItem In GetExcludedSources()
                If EventName.IndexOf(eventItem) > -1 Then
                    Return False
                End If
            Next

            Dim prefix = Translator.Translate("Status: ")
            ' A Comment whose name starts with the translated "Status: " prefix also has its text,
            ' minus the prefix, passed to AddComment; with an 8-character prefix, "Status: Ready"
            ' gives "Ready". Such a comment is still logged below.
            If EventType = EventLogging.EnumEventType.Comment And _
                EventName.StartsWith(prefix) Then

                AddComment(EventName.Substring(prefix.Count))
                CurrentDataFile.RaiseRefresh(True, Me)

            ElseIf EventType = EventLogging.EnumEventType.None And _
                    EventName.StartsWith(Translator.Translate("'Status'")) Then
                ' Events of type None whose names start with the translated 'Status' text are
                ' discarded without logging.
                Return False
            End If

            Dim AuditItemContainer = AuditTrailInstance.EventLogss.EventLogs
            Dim newAuditItem = CreateEvent()

            ' The limit comes from the schema's MaxOccurs for an event entry. At the limit, the
            ' user is warned, logging is stopped and the file's LogEvents flag is turned off, so
            ' no further entries are added until earlier ones are deleted.
            If AuditItemContainer.Count >= newAuditItem.Schema.MaxOccurs Then
                MsgBox(Translator.Translate("Audit Trail log limit reached!  To continue logging new events, please delete earlier items from the log."), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                LoggingStopped = True
                AuditTrailInstance.LogEvents.Value = False
                CurrentDataFile.RaiseRefresh(True, Me)
                Return False
            End If

            ' Date is set to the local time of logging, and RemoveEvents later matches on this
            ' value.
            newAuditItem.Date.Value = Now()
            newAuditItem.EventName.Value = EventName
            newAuditItem.Description.Value = Description
            newAuditItem.UserName.Value = UserName
            newAuditItem.DataSets.Value = DataSets
            newAuditItem.EventType.Value = EventType.ToString


            SaveEvent(newAuditItem)

            OnFileEventLogged()
            Return True
        End Function

        Public Sub ClearEventLog()
            ' The undo point is stored before the deletion, so the whole clear can be undone as
            ' one step.
            CurrentDataFile.UndoManager.StoreUndoPoint(Translator.Translate("Clear Event Log"), False)
            DataModelUtilities.UtilDataModelModification.DeleteAllOfType(CurrentDataFile, "EventLogs", AuditTrailInstance.EventLogss, _
                                       AuditTrailInstance.EventLogss.EventLogs.Schema, True, False)
            ' LogEvent is called directly, bypassing the stop flag, so the emptied log records
            ' that it was cleared unless the name is excluded or the file is missing.
            LogEvent(Translator.Translate("Clear"), Translator.Translate("Clear Event Log"), _
                          "", GetMachineAndUser(), EventLogging.EnumEventType.None)
            ' Raised again because LogEvent raises FileEventLogged only when it stores an entry.
            OnFileEventLogged()
        End Sub

        Public Sub RemoveEvents(ByVal IEnumerable As IEnumerable(Of CustomEventLogFriendly))
            CurrentDataFile.UndoManager.StoreUndoPoint(Translator.Translate("Clear Event Log"), False)
            For Each eventItem In IEnumerable
                ' An event is matched by date, description, name and user name. Only the first
                ' match is removed for each requested item, so two identical entries need two
                ' requests.
                Dim desiredEvent = (From evt In AuditTrailInstance.EventLogss.EventLogs
                                   Where evt.Date.Value = eventItem.EventDate And _
                                   evt.Description.Value = eventItem.EventDescription And _
                                   evt.EventName.Value = eventItem.EventName And _
                                   evt.UserName.Value = eventItem.EventUserName).FirstOrDefault

                DataModelUtilities.UtilDataModelModification.RemoveNode(CurrentDataFile, desiredEvent, True)
            Next

            LogEvent(Translator.Translate("Clear"), Translator.Translate("Clear Event Log"), _
                         "", GetMachineAndUser(), EventLogging.EnumEventType.None)
            OnFileEventLogged()
        End Sub

        Public Sub TrimEventLog(ByVal noOfLogsToClear As Integer)
            ' Removes entries from the end of the list and stops early once it is empty; a zero or
            ' negative count removes nothing but still raises the event.
            For i As Integer = 1 To noOfLogsToClear
                Dim lastEvent = AuditTrailInstance.EventLogss.EventLogs().LastOrDefault
                If lastEvent Is Nothing Then Exit For
                DataModelUtilities.UtilDataModelModification.RemoveNode(CurrentDataFile, lastEvent, True)
            Next
            OnFileEventLogged()
        End Sub

        Public Sub New()
            IsConstructed = True
        End Sub


        ''' <summary>
        ''' Setting the value, even to its current value, writes a start or stop entry through
        ''' LogStartStop.
        ''' </summary>
        Public Property StopLogging() As Boolean
            Get
                Return LoggingStopped
            End Get
            Set(ByVal Value As Boolean)
                LoggingStopped = Value
                LogStartStop()

            End Set
        End Property

        Protected Shared Function GetMachineAndUser() As String
            Return String.Format("{0}\{1}", Environment.MachineName, Environment.UserName)
        End Function

        ''' <summary>
        ''' Is Logging of this Item Currently Allowed?
        ''' </summary>
        Private Function IsLoggingEnabledType(ByVal EventType As EventLogging.EnumEventType) As Boolean
            ' Comment events are allowed even while logging is stopped; every other type needs
            ' StopLogging to be False.
            If (StopLogging = False) Or (EventType = EventLogging.EnumEventType.Comment) Then
                Return True
            Else
                Return False
            End If
        End Function

        Private Function IsLoggingEnabledType(ByVal EventName As String) As Boolean
            For Each eventItem In GetExcludedSources()
                If EventName.IndexOf(eventItem) > -1 Then
                    Return False
                End If
            Next
            Return True
        End Function

        Public Sub LogEventAsCurrentUser(ByVal EventName As String, _
                                                ByVal Description As String, _
                                                ByVal DataSets As String, _
                                                ByVal EventType As EventLogging.EnumEventType)

            Dim UserName As String = GetMachineAndUser()


            ' Both overloads must allow the event; LogEvent then applies its own filters and the
            ' entry limit.
            If (IsLoggingEnabledType(EventName) = True) And _
                (IsLoggingEnabledType(EventType) = True) Then

                LogEvent(EventName, _
                    Description, _
                    DataSets, _
                    UserName, _
                    EventType)
            End If
        End Sub

        Public Sub LogEventAsUser(ByVal EventName As String, _
                                    ByVal Description As String, _
                                    ByVal DataSets As String, _
                                    ByVal EventType As EventLogging.EnumEventType, _
                                    ByVal UserName As String)

            If (IsLoggingEnabledType(EventName) = True) And (IsLoggingEnabledType(EventType) = True) Then

                LogEvent(EventName, _
                             Description, _
                             DataSets, _
                             UserName, _
                             EventType)

            End If

        End Sub


        Private Sub LogStartStop()
            If IsConstructed = True Then
                ' The stop entry is written after LoggingStopped has been set, and it still
                ' succeeds because LogEvent does not check the stop flag.
                Dim StartStop As String = CStr(IIf(StopLogging, _
                                                   Translator.Translate("Stop"), _
                                                   Translator.Translate("Start")))
                LogEvent(StartStop, _
                              String.Format(Translator.Translate("{0} Event Log"), StartStop), _
                              "", _
                              GetMachineAndUser(), _
                              EventLogging.EnumEventType.None)
                OnFileEventLogged()
            End If
        End Sub

        Protected Sub OnFileEventLogged()
            RaiseEvent FileEventLogged()
        End Sub


        ''' <summary>
        ''' The inverse of EventTypeToString over the four known types; any other string, including
        ''' one that differs only in case, throws.
        ''' </summary>
        Public Shared Function ParseEventType(ByVal StrEventType As String) As EventLogging.EnumEventType
            Select Case StrEventType
                Case "Comment"
                    Return EventLogging.EnumEventType.Comment
                Case "None"
                    Return EventLogging.EnumEventType.None
                Case "Run"
                    Return EventLogging.EnumEventType.Run
                Case "Save"
                    Return EventLogging.EnumEventType.Save
                Case Else
                    Throw New Exception("Unknown Event Type")
            End Select

        End Function

        Public Shared Function EventTypeToString(ByVal ENT_EventType As EventLogging.EnumEventType) As String
            Select Case ENT_EventType
                Case EventLogging.EnumEventType.Run
                    Return "Run"
                Case EventLogging.EnumEventType.Save
                    Return "Save"
                Case EventLogging.EnumEventType.Comment
                    Return "Comment"
                Case EventLogging.EnumEventType.None
                    Return "None"
                Case Else

                    Throw New Exception("Unknown Event Type")
            End Select
        End Function

        Public Delegate Sub FileEventLoggedHandler()

    End Class
End Namespace
