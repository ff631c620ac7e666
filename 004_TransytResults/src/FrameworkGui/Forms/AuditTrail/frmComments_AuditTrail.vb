Namespace FrameworkGui.Forms.AuditTrail
Friend Class frmComments_AuditTrail


#Region "Constructor"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal auditTrailComment As BendContracts.IProjectLog)
        ' This call is required by the designer.
        InitializeComponent()

        mdataFile = dataFileIn

        Localisation.Translator.TranslateFormAndComponents(Me, components)

        'Load the enumerator
        txtEnumerator.Text = How_To_Refer_To_Enumerator_In_Compute_Now_Text()

        me_audit_trail_comment = auditTrailComment

        ' The audit trail comment must not be Nothing here.
        chkPromptOnSaveFile.Checked = auditTrailComment.ShowCommentScreenOnSave.Value

        'load the status values
        loadStatus()

    End Sub
#End Region 'Constructor


#Region "Properties"

    Private mdataFile As Framework.DataFileNS.DataFile
#End Region ' Properties

#Region "Methods"

    ''' <summary>
    ''' Insert Log into the Logger
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub logActivity()
        Dim EvLog_BaseName As String = ""

        If txtEnumerator.Text <> How_To_Refer_To_Enumerator_In_Compute_Now_Text() Then
            EvLog_BaseName = String.Format("{0} [{1}]", txtEnumerator.Text, How_To_Refer_To_Enumerator_In_Compute_Now_Text())
        Else
            EvLog_BaseName = How_To_Refer_To_Enumerator_In_Compute_Now_Text()
        End If

        'update status
        Dim status As String = String.Format(Localisation.Translator.Translate("Status: {0}"), CStr(drpStatus.SelectedValue))

        'insert the log
        Global.AuditTrail.EventLogHelper.LogEventWithDetails(mdataFile, status, txtComments.Text,
                                Framework.DataFileNS.EventLogging.EnumEventType.Comment,
                                EvLog_BaseName)

    End Sub

    Private Sub AddToDatasource(ByVal selected_item As String)

        'get the list from the data source and cast it back into a list
        Dim _ListDataSource As IList(Of String) = DirectCast(drpStatus.DataSource, List(Of String))
        _ListDataSource.Add(selected_item)

        'reset the datasource
        drpStatus.DataSource = Nothing
        ' Clearing the data source before reassigning the same list makes the combo box rebind, so
        ' the newly added entry appears in the drop-down.
        drpStatus.DataSource = _ListDataSource

        'force the index of the status to the added selected item
        drpStatus.SelectedIndex = _ListDataSource.IndexOf(selected_item)
    End Sub

    ''' <summary>
    ''' Value Input Validation
    ''' Shows a message when the enumerator or the status is empty.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Returns True if the input is valid, else False</remarks>
    Private Function ValidateInput() As Boolean
        Dim inputValid = True

        If txtEnumerator.Text.Length = 0 Then
            MsgBox(Localisation.Translator.Translate("Enumerator can not be empty."), MsgBoxStyle.Information)
            inputValid = False
        ElseIf drpStatus.Text.Length = 0 Then
            MsgBox(Localisation.Translator.Translate("Status can not be empty."), MsgBoxStyle.Information)
            inputValid = False
        End If

        Return inputValid
    End Function
#End Region ' Methods

#Region " Event Handlers "
    Private Sub OK_Save_Event_Handler(sender As Object, e As EventArgs) Handles btnSave.Click
        If ValidateInput() Then
            'log the activity
            logActivity()

            ' The dialog closes only after validation passes and the comment has been logged;
            ' invalid input keeps it open.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub Cancel_Event_Handler(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private raiseAddToDataSoure As Boolean = False

    Private Sub DrpStatus_LostFocus(sender As Object, e As EventArgs) Handles drpStatus.LostFocus
        ' The flag is set only by typing, so a status picked from the list is never re-added, and
        ' typed text is added at most once per edit.
        If raiseAddToDataSoure Then
            raiseAddToDataSoure = False

            'check if the value already exist and if it does no nothing
            If Not drpStatus.Items.Contains(drpStatus.Text) Then
                Me.AddToDatasource(drpStatus.Text)
            End If

        End If
    End Sub


    Private Sub drpStatus_TextUpdate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles drpStatus.TextUpdate
        raiseAddToDataSoure = True
    End Sub
#End Region ' Event Handlers

#Region " Fields "
    Private me_audit_trail_comment As BendContracts.IProjectLog
#End Region ' Fields

#Region "Methods"

    Private Sub loadStatus()

        Dim list As New List(Of String)
        list.AddRange(App.Base.UtilityRegistry.UtilAuditTrail.GetStatusNames())
        ' The values are copied into a new List(Of String) so that AddToDatasource can cast the
        ' data source back and append to it without touching the registry's collection.
        drpStatus.DataSource = list
    End Sub

    Private Sub chkPromptOnSaveFile_Click(sender As Object, e As EventArgs) Handles chkPromptOnSaveFile.Click
        ' This is written straight to the project log, so the setting is kept even if the dialog
        ' is then cancelled.
        Me.me_audit_trail_comment.ShowCommentScreenOnSave.Value = chkPromptOnSaveFile.Checked
    End Sub

    Private Function How_To_Refer_To_Enumerator_In_Compute_Now_Text() As String
        Return String.Format("{0}\{1}", Environment.MachineName, Environment.UserName)
    End Function
#End Region ' Methods


End Class
End Namespace
