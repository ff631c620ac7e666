' Opens, creates, selects and closes data files through the shared AppState.FileManager, and
' leaves the actual loading and creating to derived classes. OpenFileByName first looks for an
' open file with the same name, ignoring case, and only selects it if found. Otherwise each open
' path checks the file limit with CanOpenMoreFiles, gets a file from LoadFile or CreateNewFile,
' and passes it to OpenFile. OpenFile registers the file, makes it current and then calls the
' OnFileOpened hook. LoadFileFromPath and CreateNewFile throw here, so a derived opener must
' override them before any file can be loaded or created.
Namespace App.FileLoading

    Friend Class FileOpenerBase

        Public Sub OpenFileByName(ByVal fileName As String, ByVal throwExceptionIfTooManyFiles As Boolean, ByVal automatedTest As Boolean)

            'if file is already opened just set it as selected

            For Each df As Framework.DataFileNS.DataFile In App.Common.AppState.FileManager.CurrentOpenFiles
                ' Files with no name yet are skipped, so a new unsaved file never matches a path.
                If Not df.FileName.FileName Is Nothing Then
                    ' The comparison ignores case, so "C:\Net.t15" matches an open "c:\net.T15".
                    ' On a match the file is selected and the method returns before the file limit
                    ' is checked.
                    If df.FileName.FileName.ToLower = fileName.ToLower Then
                        App.Common.AppState.FileManager.SetCurrentFile(df, True, False)
                        Return
                    End If
                End If
            Next
            If CanOpenMoreFiles(throwExceptionIfTooManyFiles) Then
                Dim newFile As Framework.DataFileNS.DataFile = LoadFile(fileName, automatedTest)
                OpenFile(newFile, automatedTest)
            End If

        End Sub

        Public Sub AddExistingFile(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal throwExceptionIfTooManyFiles As Boolean)

            If CanOpenMoreFiles(throwExceptionIfTooManyFiles) Then
                OpenFile(dataFile, False)
            End If

        End Sub

        ''' <summary>
        ''' Returns True while under the limit. At the limit it either throws or shows a message box
        ''' and returns False, and every caller then does nothing.
        ''' </summary>
        Public Function CanOpenMoreFiles(ByVal throwExceptionIfTooManyFiles As Boolean) As Boolean
            If Not App.Common.AppState.FileManager.MaxNumberOfFilesReached Then
                Return True
            End If

            Dim errorMessage As String = Localisation.Translator.Translate("You cannot open more any more files. Please close one or more files before trying to open a new file.")
            If throwExceptionIfTooManyFiles Then
                Throw New Exception(errorMessage)
            End If
            MsgBox(errorMessage, MsgBoxStyle.Exclamation)
            Return False
        End Function

        ''' <summary>
        ''' If CreateNewFile returns Nothing, no file is opened and no error is raised.
        ''' </summary>
        Public Sub OpenNewFile(ByVal throwExceptionIfTooManyFiles As Boolean, ByVal showWelcomeScreen As Boolean, ByVal automatedTest As Boolean)
            If CanOpenMoreFiles(throwExceptionIfTooManyFiles) Then
                Dim newFile As Framework.DataFileNS.DataFile = CreateNewFile(showWelcomeScreen, automatedTest)
                ' If New File is nothing then the Welcome screen has been cancelled
                If Not newFile Is Nothing Then
                    OpenFile(newFile, False)
                End If
            End If
        End Sub

        Public Function LoadFile(ByVal fileName As String, ByVal automatedTest As Boolean) As Framework.DataFileNS.DataFile
            Dim newFile As Framework.DataFileNS.DataFile = LoadFileFromPath(fileName, automatedTest)
            If Not newFile Is Nothing Then
                ' The folder is recorded and the counter reset only for a file that loaded; a
                ' Nothing result is returned unchanged.
                App.Common.AppState.FileManager.LastFileFolder = newFile.FileName.Path
                newFile.Data.Mode.FileChangedForDemoRunsCount.Value = 0
            End If

            Return newFile
        End Function

        Protected Overridable Function LoadFileFromPath(ByVal filePath As String, ByVal automatedTest As Boolean) As Framework.DataFileNS.DataFile
            Throw New Exception("Add File Load Code Here to load a file !")
        End Function

        Public Overridable Function CreateNewFile(ByVal showWelcomeScreen As Boolean, ByVal automatedTest As Boolean) As Framework.DataFileNS.DataFile
            Throw New Exception("Add File Load Code Here to create a new file !")
        End Function

        Private Sub OpenFile(ByVal dataFile As Framework.DataFileNS.DataFile, automatedTest As Boolean)
            ' The file is passed to ProcessNewFile and then SetCurrentFile. OnFileOpened runs only after both
            ' calls.
            App.Common.AppState.FileManager.ProcessNewFile(dataFile, False)
            App.Common.AppState.FileManager.SetCurrentFile(dataFile, False, automatedTest)
            InitialiseFile(dataFile)
        End Sub

        Private Sub InitialiseFile(ByVal dataFile As Framework.DataFileNS.DataFile)
            OnFileOpened(dataFile)
        End Sub
        ''' <summary>
        ''' Hook that runs after the file has been registered and made current; it is empty in the
        ''' base.
        ''' </summary>
        Protected Overridable Sub OnFileOpened(dataFile As Framework.DataFileNS.DataFile)
        End Sub

#Region "Mark file for deletion"
        Public Sub CloseFile(ByVal dataFile As Framework.DataFileNS.DataFile, doRemove As Boolean, refreshData As Boolean)

            ' Without doRemove, a file that cannot be edited is left open and untouched.
            If doRemove OrElse dataFile.CanEdit() Then

                ' This is checked before RemoveFile and Dispose so that it reflects the state before
                ' removal.
                Dim fileRemoveChanged As Boolean = dataFile.Equals(App.Common.AppState.FileManager.CurrentFile)

                App.Common.AppState.FileManager.RemoveFile(dataFile)
                dataFile.Dispose()

                ' When the closed file was current and other files remain, the last open file
                ' becomes current. For example, closing the current file B out of A, B, C selects
                ' C.
                If refreshData And fileRemoveChanged And App.Common.AppState.FileManager.CurrentOpenFiles.Count > 0 Then
                    Dim lastFile As Framework.DataFileNS.DataFile = App.Common.AppState.FileManager.CurrentOpenFiles.Last
                    App.Common.AppState.FileManager.SetCurrentFile(lastFile, True, False)
                End If

            End If

        End Sub

#End Region

    End Class
End Namespace
