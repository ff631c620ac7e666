' Builds a details list with six translated columns, takes the data file's event log manager, and
' fills the list at once. Every fill clears the list and rebuilds it from the whole log, and fills
' run from the constructor, each FileEventLogged event and each refresh. OnRelease drops the log,
' which unhooks the event handler.
Imports Framework.DataFileNS

Namespace FrameworkGui.Forms.AuditTrail
''' <summary>
''' Lists the events logged in the file's audit trail, newest first, and follows new events as they
''' are logged.
''' </summary>
Friend Class frmEventLogAuditTrail
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private lstEvents As ListView
    ''' <summary>
    ''' Because this is WithEvents, setting it to Nothing in OnRelease detaches the FileEventLogged
    ''' handler.
    ''' </summary>
    Private WithEvents _eventLog As Global.AuditTrail.AuditLogBase

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(760, 360)
        SetTitle(Localisation.Translator.Translate("Event Log / Audit Trail"))
        lstEvents = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .GridLines = True}
        For Each heading As String In {"Date", "Event", "Description", "User", "Data Sets", "Type"}
            lstEvents.Columns.Add(Localisation.Translator.Translate(heading), If(heading = "Description", 260, 100))
        Next
        Me.Controls.Add(lstEvents)
        _eventLog = dataFileIn.EventLogManager
        FillList()
    End Sub

    ''' <summary>The rows shown, newest first.</summary>
    Public ReadOnly Property Rows As List(Of String())
        Get
            ' Each row is its subitem texts in column order, and the first subitem is the item's
            ' own text, the date.
            Return (From item As ListViewItem In lstEvents.Items Select (From subItem As ListViewItem.ListViewSubItem In item.SubItems Select subItem.Text).ToArray()).ToList()
        End Get
    End Property

    Private Sub FillList()
        lstEvents.BeginUpdate()
        ' The list is cleared before refilling, so repeated fills never duplicate rows.
        lstEvents.Items.Clear()
        If _eventLog IsNot Nothing Then
            ' With no event log the list stays empty. Entries with equal dates keep the order the
            ' log returned them in.
            For Each entry As BendContracts.IEventLog In _eventLog.GetFileEventLog.OrderByDescending(Function(e) e.Date.Value)
                lstEvents.Items.Add(New ListViewItem(New String() {entry.Date.Value.ToString("g"), entry.EventName.Value, entry.Description.Value, entry.UserName.Value, entry.DataSets.Value, entry.EventType.Value}))
            Next
        End If
        lstEvents.EndUpdate()
    End Sub

    Private Sub OnFileEventLogged() Handles _eventLog.FileEventLogged
        FillList()
    End Sub

    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        FillList()
    End Sub

    Protected Overrides Sub OnRelease()
        MyBase.OnRelease()
        ' Later refreshes still call FillList, which then leaves the list empty.
        _eventLog = Nothing
    End Sub

End Class
End Namespace
