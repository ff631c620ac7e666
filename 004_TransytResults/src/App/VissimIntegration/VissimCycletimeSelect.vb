' A dialog that lists signal controllers in a checked list, each shown as its id and resultant
' cycle time, alongside a drop-down of those cycle times headed by an "All" entry. Picking a cycle
' time checks only the controllers with that time, and "All" checks every controller. On OK, the
' ids of the checked controllers are gathered into SelectedControllers and the dialog result is
' set.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Localisation
Imports TransytVissimLink

Namespace App.VissimIntegration
Friend Class VissimCycletimeSelect

    Private Class SignalGroupItem
        Public Property Controller As SignalController
        Public Overrides Function ToString() As String
            Return Me.Controller.Id.ToString() & " - " & Me.Controller.ResultantCycleTime.ToString()
        End Function
    End Class

    Public Property SelectedControllers As List(Of Integer)

    Public Sub New(sigControllers As List(Of SignalController))
        Me.InitializeComponent()
        For Each controller As SignalController In sigControllers
            chkListSignalGroups.Items.Add(New SignalGroupItem() With {.Controller = controller})
            drpCycleTime.Items.Add(controller.ResultantCycleTime)
        Next
        ' Putting "All" at index 0 moves the cycle times to index 1 onward, which the change
        ' handler relies on.
        drpCycleTime.Items.Insert(0, Translator.Translate("All"))
        ' Moving from no selection to index 0 raises the change handler, so every controller
        ' starts checked.
        drpCycleTime.SelectedIndex = 0
    End Sub

    Private Sub drpCycleTime_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles drpCycleTime.SelectedIndexChanged
        If drpCycleTime.SelectedIndex < 0 Then Return
        If drpCycleTime.SelectedIndex = 0 Then
            ' -1 tells CheckAll to check every item whatever its cycle time.
            CheckAll(-1)
        Else
            ' Picking 90, for example, checks controllers whose time is 90 and unchecks the rest.
            CheckAll(CInt(drpCycleTime.SelectedItem))
        End If
    End Sub

    Private Sub CheckAll(cycleTime As Integer)
        For t As Integer = 0 To chkListSignalGroups.Items.Count - 1
            If (CType(chkListSignalGroups.Items(t), SignalGroupItem).Controller.ResultantCycleTime = cycleTime) Then
                chkListSignalGroups.SetItemCheckState(t, CheckState.Checked)
            ElseIf cycleTime = -1 Then
                chkListSignalGroups.SetItemCheckState(t, CheckState.Checked)
            Else
                chkListSignalGroups.SetItemCheckState(t, CheckState.Unchecked)
            End If
        Next
    End Sub


    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' SelectedControllers is reset first, so on the cancel path below it is an empty list
        ' rather than Nothing.
        Me.SelectedControllers = New List(Of Integer)

        If (chkListSignalGroups.CheckedItems.Count < 1) Then
            MsgBox("Select atleast one controller.")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If
        For Each controllerclass As SignalGroupItem In chkListSignalGroups.CheckedItems()
            SelectedControllers.Add(controllerclass.Controller.Id)
        Next
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub


End Class
End Namespace
