' Runs the user-facing open, save and close commands for data files, pairing Windows file dialogs
' with DataFileUtilities and the file manager. SaveFile is also the save step inside
' ConfirmAndCloseFile. CloseAllFiles calls ConfirmAndCloseFile for each open file until one is
' cancelled. Dialog results are read and the dialog disposed before anything is done with the
' chosen name.
Imports App.Common
Imports App.FileLoading
Imports App.Managers
Imports Framework.DataFileNS
Imports Localisation
Imports FrameworkGui.Controls

Namespace App.Base
Friend Class FileCommands
    Shared Sub OpenFile()

        ' Stops before any dialog appears when no more files can be opened.
        If DataFileUtilities.UtilDataFile.CanOpenMoreFiles(False) = False Then
            Exit Sub
        End If

        Dim dlg = New OpenFileDialog() With {.InitialDirectory = AppState.FileManager.LastFileFolder, .Filter = AppHost.ElvitroApplication.FileNameExtensionOpen}

        Dim resp As DialogResult = dlg.ShowDialog(AppManagers.MainForm)

        Dim filename As String = dlg.FileName

        dlg.Dispose()

        If (resp <> Windows.Forms.DialogResult.OK) Then
            Exit Sub
        End If

        ' A failed open is reported both in a message box and on the status bar, and is not
        ' propagated.
        Try
            DataFileUtilities.UtilDataFile.OpenFileByName(filename, False, False)
        Catch ex As Exception
            MsgBox(String.Format(Translator.Translate("Unable to open file - {0}"), ex.Message), MsgBoxStyle.Critical, String.Format("{0} File Load", My.Application.Info.Title))
            AppState.StatusManager.ShowStatus(Translator.Translate("Unable to open file."), False)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a save dialog when the file has no name or forceNameChange is set; otherwise it saves
    ''' in place. exemplarFileName, or failing that the current file name, seeds the dialog's folder
    ''' and file name. Demo builds refuse to save.
    ''' </summary>
    Shared Sub SaveFile(ByVal dataFile As DataFile, ByVal forceNameChange As Boolean, Optional ByVal bQuiet As Boolean = False, Optional ByVal exemplarFileName As String = Nothing, Optional saveAsLibraryFile As Boolean = False)

        If AppHost.ElvitroApplication.Demo = True Then
            DemoMode.ShowDemoMessage()
            Exit Sub
        End If

        If exemplarFileName Is Nothing And dataFile.FileName IsNot Nothing Then
            exemplarFileName = dataFile.FileName.FileName
        End If

        ' In Visual Basic a string compared with Nothing is equal when empty, so an empty name
        ' also counts as unnamed and opens the dialog.
        If dataFile.FileName.FileName = Nothing Or forceNameChange Then

            ' Open dialog
            Dim dlg As New SaveFileDialogHelper()
            dlg.AddExtension = True
            dlg.Filter = AppHost.ElvitroApplication.FileNameExtensionSave

            If exemplarFileName <> Nothing Then

                dlg.Filename = IO.Path.GetFileName(exemplarFileName)

                dlg.InitialDirectory = IO.Path.GetDirectoryName(exemplarFileName)

                ' if saving a library file, check if the user file path is valid and prompt the user if no valid path is entered. If it is valid, use as the initial directory
                If saveAsLibraryFile Then

                    ' For a library save, the exemplar's folder must already exist; otherwise the
                    ' save is abandoned with a message pointing to the preferences.
                    Dim directoryInfo As IO.DirectoryInfo = New IO.FileInfo(exemplarFileName).Directory

                    ' return error if the path is not valid to a directory
                    If directoryInfo.Exists() = False Then
                        MsgBox(String.Format(Translator.Translate("User library file path not found: {0}{1}{0}{0}Please go to File>Preferences and check the path to library files."), vbNewLine, directoryInfo.ToString()), MsgBoxStyle.Critical)
                        Exit Sub
                    Else
                        ' If a valid directory, set as the initial directory
                        dlg.InitialDirectory = directoryInfo.ToString
                        dlg.Filename = New IO.FileInfo(exemplarFileName).Name.ToString
                        dlg.Title = Translator.Translate("Save as Library File")
                    End If
                End If
            End If

            'Show the Save File dialog
            Dim resp = dlg.ShowDialogOwned(AppManagers.MainForm)
            ' Read before Dispose so the chosen name survives the dialog's disposal.
            Dim dlg_Filename = dlg.Filename

            dlg.Dispose()
            dlg = Nothing

            If resp <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            dataFile.SaveAs(dlg_Filename, bQuiet)

        Else

            dataFile.Save(bQuiet)

        End If

    End Sub

    ''' <remarks>Returns true if pressed cancel.</remarks>
    Shared Function ConfirmAndCloseFile(ByVal dataFile As DataFile, ByVal bQuiet As Boolean, ByVal bCheckSave As Boolean) As Boolean

        ' Returns True when the close should stop. When not quiet, a file that cannot be edited
        ' returns False without being closed.
        If bQuiet = False Then
            If dataFile.CanEdit() = False Then
                Return False
            End If
        End If


        If dataFile.Dirty = True Then

            ' Open dialog
            Dim shortFilename = dataFile.FileName.GetAbbreviatedFileName(60)
            Dim msgRes = MsgBox(String.Format(Translator.Translate("The data in file {0} has changed.{1}Do you want to save the changes?"), shortFilename, vbNewLine & vbNewLine), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, My.Application.Info.Title) ' Buttons = Yes/No/Cancel and message type = Exclamation mark

            If msgRes = MsgBoxResult.Yes Then
                ' Yes saves, prompting for a name if the file has none, and then continues to
                ' close once saved; No closes without saving.
                SaveFile(dataFile, False)
                ' A file still dirty after the save, for example because the save dialog was
                ' cancelled, stops the close instead of discarding the changes.
                If dataFile.Dirty = True Then
                    Return True
                End If
            End If
            If msgRes = MsgBoxResult.Cancel Then
                Return True
            End If
        End If

        DataFileUtilities.UtilDataFile.CloseFile(dataFile, bQuiet, bCheckSave)

        Return False

    End Function

    Shared Function CloseAllFiles(ByVal bQuiet As Boolean) As Boolean
        ' Iterates a copy so that closing files cannot change the collection being enumerated. The
        ' first cancel stops the loop and returns True, and files already closed stay closed.
        For Each _DataFile In New List(Of DataFile)(AppState.FileManager.CurrentOpenFiles)
            If ConfirmAndCloseFile(_DataFile, bQuiet, False) Then
                Return True
            End If
        Next

        Return False
    End Function

End Class
End Namespace
