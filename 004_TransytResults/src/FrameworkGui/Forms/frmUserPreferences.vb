' Edits the application's settings object in a property grid, and the buttons decide whether those
' edits are kept: OK saves them, Cancel reloads the stored values, and the defaults button saves
' at once. The grid is bound directly to App.Common.AppHost.SettingsFramework, so every grid
' change lands on that shared object immediately, and the buttons control only persistence. The
' link labels open the log, temp and per-user config folders in Explorer, show a graphics
' diagnostics dialog, or restore suppressed message boxes.
Imports System.Windows.Forms

Namespace FrameworkGui.Forms
Class frmUserPreferences
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, components)

    End Sub

    Private Sub frmUserPreferences_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' The settings object is told which settings to expose before it is bound, so the grid
        ' reads that chosen set when it builds its items.
        App.Common.AppHost.SettingsFramework.ChooseWhichSettingsUserShouldSee()
        PropertyGrid1.SelectedObject = App.Common.AppHost.SettingsFramework

        PropertyGrid1.PropertySort = System.Windows.Forms.PropertySort.CategorizedAlphabetical

        Try
            ' Climbs from the initially selected item to the grid's root and selects that root's
            ' first child. Any exception, such as a missing parent, is swallowed so the form still
            ' opens.
            PropertyGrid1.SelectedGridItem = PropertyGrid1.SelectedGridItem.Parent.Parent.GridItems(0) 'there must be some easier way of doing this???
        Catch
        End Try

    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' The grid has already written into the settings object, so reloading is what discards
            ' the user's edits. A failure here is ignored and the form closes regardless.
            App.Common.AppHost.SettingsFramework.Reload()
        Catch
        End Try
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        Try
            ' A failed save is reported to the user. The dialog still closes, because the OK
            ' button's DialogResult closes it.
            App.Common.AppHost.SettingsFramework.Save()
        Catch ex As Exception
            MsgBox(Localisation.Translator.Translate("The settings could not be saved.") & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End Try
        Me.Close()
    End Sub

    Private Sub OpenLogFolderLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles OpenLogFolderLink.LinkClicked
        System.Diagnostics.Process.Start("explorer.exe", My.Computer.FileSystem.GetParentPath(My.Application.Log.DefaultFileLogWriter.FullLogFileName))
    End Sub

    Private Sub OpenTempFolderLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles OpenTempFolderLink.LinkClicked
        System.Diagnostics.Process.Start("explorer.exe", My.Computer.FileSystem.SpecialDirectories.Temp)
    End Sub

    Private Sub ShowOpenGlDiagLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ShowOpenGlDiagLink.LinkClicked
        Dim frmDiag As New frmGraphicsProperties()
        frmDiag.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly here.
        frmDiag.Dispose()
    End Sub
    Private Sub ResetSettings_Click(sender As System.Object, e As System.EventArgs) Handles cmdDefaults.Click
        If MsgBox(Localisation.Translator.Translate("Reset all settings to built-in defaults? (Note this is not cancellable)"), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Application.Info.Title) = MsgBoxResult.Yes Then
            'don't wipe out sticky stuff like splitter positions...
            Dim DialogBoxStates As String = App.Common.AppHost.SettingsFramework.DialogBoxStates
            Dim Window_Layouts As String = App.Common.AppHost.SettingsFramework.Window_Layouts
            Dim Grid_Layouts As String = App.Common.AppHost.SettingsFramework.Grid_Layouts
            Dim Registration As String = App.Common.AppHost.SettingsFramework.Registration_Settings

            ' Reset clears these four values along with everything else, so they are read first
            ' and written back afterwards.
            App.Common.AppHost.SettingsFramework.Reset()

            App.Common.AppHost.SettingsFramework.DialogBoxStates = DialogBoxStates
            App.Common.AppHost.SettingsFramework.Window_Layouts = Window_Layouts
            App.Common.AppHost.SettingsFramework.Grid_Layouts = Grid_Layouts
            App.Common.AppHost.SettingsFramework.Registration_Settings = Registration

            ' Saving immediately makes the reset persist even if the user then presses Cancel,
            ' because Cancel only reloads what has been saved.
            App.Common.AppHost.SettingsFramework.Save()
            PropertyGrid1.Refresh()
        End If
    End Sub

    Private Sub ResetSuppressedMessages_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ResetSuppressedMessagesLink.LinkClicked
        MsgBox(Localisation.Translator.Translate("Suppressed messages and dialogue boxes have been restored."), MsgBoxStyle.Information, My.Application.Info.Title)
        ' No Save follows here, so the restored default is stored only when OK saves; pressing
        ' Cancel reloads over it.
        App.Common.AppHost.SettingsFramework.DialogBoxStates = CStr(App.Common.AppHost.SettingsFramework.Properties("DialogBoxStates").DefaultValue)
    End Sub

    Private Sub OpenConfigFolderLink_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles OpenConfigFolderLink.LinkClicked
        ' The per-user roaming-and-local configuration points at the local user.config file, and
        ' the folder opened is that file's parent.
        Dim configA = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)
        System.Diagnostics.Process.Start("explorer.exe", My.Computer.FileSystem.GetParentPath(configA.FilePath))
    End Sub

End Class
End Namespace
