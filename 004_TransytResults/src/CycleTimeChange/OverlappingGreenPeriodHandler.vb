' When a value change is being applied, shows a translated, suppressible notice that stages will
' be redistributed for the new cycle time, then releases the dialog.
Imports TRANSYT.Updating

Namespace CycleTimeChange
    Friend Class OverlappingGreenPeriodHandler
        Inherits OnValueChangeTransyt

        Public Overrides Sub OnUpdating()
            Dim c As String = Localisation.Translator.Translate("Proposed cycletime is different to original cycle time, stages will be redistributed to allow this. To return to the previous settings click Undo.")
            Dim d As New FrameworkGui.Forms.frmSuppressableDialogueBox("add_overlapping_greenperiod", c, "", True, DialogResult.None, False, False)
            d.ShowOrRecallResult()
            ' A new dialog is built on each update, so it is disposed as soon as the call returns.
            d.Dispose()
        End Sub
    End Class
End Namespace
