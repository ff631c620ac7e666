' Records a user action in two places: the undo history and the data file's event log. Each public
' method builds the same active-sets label from the current analysis and demand sets. Most of them
' store an undo point first and then write the log entry. They differ in which undo call they use,
' whether the text is cleaned, whether extra details are passed, and whether an undo point is
' stored at all.
Imports BendContracts
Imports Framework.DataFileNS
Imports Framework.DataFileNS.EventLogging
Imports Localisation

Namespace AuditTrail

    ''' <summary>
    ''' Adds events to the current (in-memory) log and to the undo history.
    ''' </summary>
    Friend Class EventLogHelper

        ''' <summary>
        ''' Does nothing when the data file has no event log manager, so no undo point is stored
        ''' either. This is the only method here that checks for that.
        ''' </summary>
        Public Shared Sub LogEvent(dataFile As DataFile, eventName As String, Optional eventDescription As String = "", Optional eventType As EnumEventType = EnumEventType.None)
            If dataFile.EventLogManager IsNot Nothing Then
                Dim activeSets As String = GetActiveSetsText(dataFile)
                dataFile.UndoManager.StoreUndoPoint(String.Format("{0} {1}", eventName, activeSets), False)
                dataFile.EventLogManager.LogEventAsCurrentUser(eventName, eventDescription, activeSets, eventType)
            End If
        End Sub

        ''' <summary>
        ''' Unlike LogEvent, this has no check for a missing event log manager. It writes through
        ''' LogEventAsUser so that the extra details string goes into the entry.
        ''' </summary>
        Public Shared Sub LogEventWithDetails(dataFile As DataFile, eventName As String, eventDescription As String, eventType As EnumEventType, details As String)
            Dim activeSets As String = GetActiveSetsText(dataFile)
            dataFile.UndoManager.StoreUndoPoint(String.Format("{0} {1}", eventName, activeSets), False)
            dataFile.EventLogManager.LogEventAsUser(eventName, eventDescription, activeSets, eventType, details)
        End Sub

        ''' <summary>
        ''' The undo label and the logged event name can differ. Only the undo label has its CR/LF
        ''' pairs removed, which keeps it on one line.
        ''' </summary>
        Public Shared Sub LogEventWithoutLineBreaks(dataFile As DataFile, undoText As String, eventName As String, eventDescription As String)
            Dim activeSets As String = GetActiveSetsText(dataFile)
            dataFile.UndoManager.StoreUndoPoint(String.Format("{0} {1}", undoText.Replace(vbCrLf, ""), activeSets), False)
            dataFile.EventLogManager.LogEventAsCurrentUser(eventName, eventDescription, activeSets, EnumEventType.None)
        End Sub

        ''' <summary>
        ''' Stores an undo point that carries the given network file's data through
        ''' StoreUndoPointData, instead of a plain labelled undo point.
        ''' </summary>
        Public Shared Sub LogEventWithUndo(dataFile As DataFile, eventName As String, eventDescription As String, networkFile As INetworkFile)
            Dim activeSets As String = GetActiveSetsText(dataFile)
            dataFile.UndoManager.StoreUndoPointData(String.Format("{0} {1}", eventName, activeSets), networkFile)
            dataFile.EventLogManager.LogEventAsCurrentUser(eventName, eventDescription, activeSets, EnumEventType.None)
        End Sub

        ''' <summary>
        ''' Writes the log entry only. No undo point is stored, so this action cannot be undone
        ''' through the history.
        ''' </summary>
        Public Shared Sub LogEventOnly(dataFile As DataFile, eventName As String, eventDescription As String, Optional eventType As EnumEventType = EnumEventType.None)
            Dim activeSets As String = GetActiveSetsText(dataFile)
            dataFile.EventLogManager.LogEventAsCurrentUser(eventName, eventDescription, activeSets, eventType)
        End Sub

        ''' <summary>
        ''' The current analysis and demand sets, as shown in the undo history and event log.
        ''' </summary>
        ''' <param name="dataFile"></param>
        ''' <returns></returns>
        Private Shared Function GetActiveSetsText(dataFile As DataFile) As String
            ' If the translated pattern stays "[A{0},D{1}]", then analysis set index 2 and demand
            ' set index 3 give "[A2,D3]". Both current sets must be present.
            Return String.Format(Translator.Translate("[A{0},D{1}]"), dataFile.AnalysisSetManager.CurrentDataSet.Index.Value, dataFile.DemandSetManager.CurrentDataSet.Index.Value)
        End Function

    End Class

End Namespace
