' Shows the saved usage-tracking setting as a yes/no choice; OK saves the choice and starts or
' turns off tracking to match, while Cancel closes without changes.
Namespace TRANSYT_GUI.Forms
Friend Class frmUsageTrackingPrompt

    Public Sub New()

        ' This must be called in the constructor
        InitializeComponent()
        Call Localisation.Translator.TranslateFormAndComponents(Me, components)

        Dim usageTrackingEnabled As Boolean = App.Startup.AppState.settings.FeatureUsageTrackingEnabled

        ' One option starts checked to match the stored setting.
        radYes.Checked = usageTrackingEnabled
        radNo.Checked = Not usageTrackingEnabled

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' If neither option is checked, as after ClearSelections, nothing is saved and the form
        ' just closes.
        If radYes.Checked Then
            App.Startup.AppState.settings.FeatureUsageTrackingEnabled = True
            App.Startup.AppState.settings.Save()

            ' Start and the event run only when tracking is off, so choosing Yes again logs no
            ' duplicate event.
            If Not App.Base.UtilityRegistry.UtilUsageTracking.Enabled Then
                App.Base.UtilityRegistry.UtilUsageTracking.Start()
                App.Base.UtilityRegistry.UtilUsageTracking.TrackEvent("Usage Tracking enabled", Nothing, Nothing)
            End If

        ElseIf radNo.Checked Then
            App.Startup.AppState.settings.FeatureUsageTrackingEnabled = False
            App.Startup.AppState.settings.Save()

            App.Base.UtilityRegistry.UtilUsageTracking.Enabled = False

        End If

        Me.Close()
    End Sub

    Private Sub frmUsageTrackingPrompt_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Public Sub ClearSelections()
        radYes.Checked = False
        radNo.Checked = False
    End Sub

End Class
End Namespace
