Imports BendContracts
Imports TransytResults

Namespace TRANSYT.DataFileNS
''' <summary>
''' Event log of a program data file. Events and status labels are kept in the audit trail of the
''' file's network, so they are saved with the file.
''' </summary>
Friend Class EventLogManagerImpl
    Inherits AuditTrail.AuditLogBase

    ''' <summary>
    ''' Logging starts stopped when the file's audit trail has event logging switched off.
    ''' </summary>
    Public Sub New(ByVal dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
        MyBase.New()
        CurrentDataFile = dataFileIn
        AuditTrailInstance = dataFileIn.TransytData.Network.AuditTrail
        LoggingStopped = Not AuditTrailInstance.LogEvents.Value
    End Sub

    Private ReadOnly Property NetworkAuditTrail As NetworkAuditTrail
        Get
            Return DirectCast(AuditTrailInstance, NetworkAuditTrail)
        End Get
    End Property

    Protected Overrides Function CreateEvent() As IEventLog
        Return New EventLogItem(NetworkAuditTrail.EventLogss, True)
    End Function

    Protected Overrides Sub SaveEvent(ByVal item As IEventLog)
        NetworkAuditTrail.EventLogss.EventLogss.Add(DirectCast(item, EventLogItem))
    End Sub

    ''' <summary>
    ''' A status not yet in the file's list of status labels is added to it.
    ''' </summary>
    Protected Overrides Sub AddComment(ByVal status As String)
        Dim statuses = NetworkAuditTrail.CustomStatuss.CustomStatuss
        If statuses.Any(Function(s) s.Status.Value = status) Then Return

        Dim newStatus As New CustomStatus(NetworkAuditTrail.CustomStatuss, True)
        newStatus.Status.Value = status
        statuses.Add(newStatus)
    End Sub

End Class
End Namespace
