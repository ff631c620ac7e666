' Adds menu and toolbar handlers to the main frmTRANSYT window. They import networks from external
' simulators and older file formats, accept dropped files, open data-entry and diagram windows,
' run evaluations and optimisations, and regenerate template images. Most handlers act on
' CurrentFileManager.CurrentFile, often cast to DataFileTransyt, and open child windows through
' frmTemplateMDIChild.LoadForm or OpenOrActivate. Import paths follow one sequence: pass a licence
' or open-file gate, build a DataFile, register it with UtilDataFile.AddExistingFile, report the
' outcome, then reset the status bar. UpdateTemplateImage makes the file it draws current, so a
' loop such as UpdateFilesInFolder changes the current file as it goes.
Imports AppGlobals
Imports Animation
Imports App.Base
Imports App.Common
Imports App.FileLoading
Imports App.Managers
Imports App.VissimIntegration
Imports AuditTrail
Imports Core
Imports Framework.DataFileNS
Imports Framework.GenericClasses.Geometry
Imports FrameworkGui.Forms
Imports ItemEditors
Imports TRANSYT_GUI.Forms.DataEntry
Imports Aimsun
Imports ScootImport
Imports TRANSYT.DataFileNS
Imports TRANSYT.ModelRunning
Imports TRANSYT_GUI.Forms.ODMatrixData
Imports TRANSYT_GUI.Forms.StageSequenceDiagram
Imports TransytImport
Imports Utilities

Namespace TRANSYT_GUI.Forms
Partial Public Class frmTRANSYT
    Inherits FrameworkGui.Forms.frmMain

    ''' <summary>
    ''' Passes the current file to the best-route chooser; the cast throws InvalidCastException if
    ''' the current file is not a DataFileTransyt.
    ''' </summary>
    Private Sub OnRouteFindingClick(sender As Object, e As EventArgs) Handles mnuRoutesFindBest.Click
        TRANSYT_GUI.Utilities.PathFinding.RouteFindingTransyt.ChooseBestRoutesForEachCombination(CType(CurrentFileManager.CurrentFile, DataFileTransyt))
    End Sub

#Region "VISSIM Connector"
    Private Sub OnVissimImportClick(sender As Object, e As EventArgs) Handles mnuVissimImport.Click
        ImportVissimFile()
    End Sub

    ''' <summary>
    ''' Both the connector licence check and CanOpenMoreFiles must pass, otherwise nothing happens
    ''' and no message is shown. VissimImporter builds the new file and it is added as an open file;
    ''' any exception from either step is caught and shown with its message, so nothing is thrown to
    ''' the caller. The status bar is reset after success or failure, but not when a gate refuses.
    ''' </summary>
    Public Sub ImportVissimFile()
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-VISSIM 2") = True Then
            If DataFileUtilities.UtilDataFile.CanOpenMoreFiles(False) Then
                Try
                    Dim newTransytFile As DataFile = VissimImporter.CreateDataFileFromVissim()
                    ' Registration sits inside the Try, so a failure while adding the file is
                    ' reported as an import failure rather than escaping the handler.
                    DataFileUtilities.UtilDataFile.AddExistingFile(newTransytFile, True)
                    MsgBox(Localisation.Translator.Translate("VISSIM Import Successful."), vbInformation, "TRANSYT-VISSIM")
                Catch ex As Exception
                    MsgBox(String.Format(Localisation.Translator.Translate("VISSIM Import failed:{0}{1}"), Environment.NewLine, ex.Message), vbExclamation, "TRANSYT-VISSIM")
                End Try
                AppState.StatusManager.ResetStatus()
            End If
        End If
    End Sub

    Private Sub OnVissimReconnectClick(sender As Object, e As EventArgs) Handles mnuVissimReconnect.Click
        ReconnectVissim()
    End Sub

    ''' <summary>
    ''' Reconnects the existing current file through VissimImporter rather than creating one, so
    ''' only the licence is checked, not the open-file limit. With no current file it returns
    ''' silently. A failure is shown without a caption, and the status bar is reset after every
    ''' attempt.
    ''' </summary>
    Public Sub ReconnectVissim()
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-VISSIM 2") Then
            If CurrentFileManager.CurrentFile Is Nothing Then
                Return
            End If

            Try
                VissimImporter.ReconnectToVissim(CType(CurrentFileManager.CurrentFile, DataFileTransyt))
            Catch ex As Exception
                MsgBox(String.Format(Localisation.Translator.Translate("VISSIM Reconnect failed:{0}{1}"), Environment.NewLine, ex.Message), vbExclamation)
            End Try
            AppState.StatusManager.ResetStatus()
        End If
    End Sub

    Private Sub OnVissimSettingsClick(sender As Object, e As EventArgs) Handles mnuVissimDialog.Click
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-VISSIM 2") = True Then
            frmTemplateMDIChild.OpenOrActivate(CurrentFileManager.CurrentFile, GetType(VissimSettings))
        End If
    End Sub

    Private Sub OnVissimUserGuideClick(sender As Object, e As EventArgs) Handles mnuVissimHelp.Click
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-VISSIM 2") = True Then
            HelpLauncher.OpenHelpFile("TRANSYT-VISSIM User Guide.pdf", Localisation.Translator.Translate("help file"), "", 0)
        End If
    End Sub

    Private Sub OnVissimOnlineHelpClick(sender As Object, e As EventArgs) Handles mnuVissimOnlineHelp.Click
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-VISSIM 2") = True Then
            Try
                ' Starts the online help address through the shell, so the system's default
                ' handler opens it; if the start throws, the error text is shown in a message box
                ' and the method returns normally.
                System.Diagnostics.Process.Start("http://www.software-vendor.example/TRANSYT/TRANSYT-VISSIM/More")
            Catch ex As Exception
                MessageBox.Show(String.Format(Localisation.Translator.Translate("Unable to load Online Help:{0}{1}"), vbNewLine, ex.Message), Localisation.Translator.Translate("Online Help"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub OnVissimRefreshClick(sender As Object, e As EventArgs) Handles mnuVissimLicence.Click
        ' Each connector's licence item opens the shared licence manager rather than a
        ' connector-specific dialog.
        ShowLicenceManager()
    End Sub

#End Region

#Region "Aimsun Connector"

    ''' <summary>
    ''' Returns True only when AimsunImporter.Connect produced a file and it was added as an open
    ''' file; any exception is shown and turned into False. It makes no licence or open-file check
    ''' and does not reset the status bar itself; OnAimsunImportClick does those around the call.
    ''' </summary>
    Public Function ImportAimsunFile() As Boolean
        Try
            Dim newDataFile As DataFile = AimsunImporter.Connect()
            Call DataFileUtilities.UtilDataFile.AddExistingFile(newDataFile, True)

            MsgBox(Localisation.Translator.Translate("Aimsun Import Successful."), vbInformation, "TRANSYT-Aimsun")
            Return True
        Catch ex As Exception
            MsgBox(String.Format(Localisation.Translator.Translate("Aimsun Import failed:{0}{1}"), Environment.NewLine, ex.Message), vbExclamation, "TRANSYT-Aimsun")
            Return False
        End Try
    End Function

    Private Sub OnAimsunImportClick(sender As Object, e As EventArgs) Handles mnuAimsunImport.Click
        ' AndAlso short-circuits, so the open-file limit is only checked once the licence check
        ' has passed.
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-AIMSUN 2") AndAlso DataFileUtilities.UtilDataFile.CanOpenMoreFiles(False) Then
            ImportAimsunFile()
            AppState.StatusManager.ResetStatus()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors ReconnectVissim: a licence gate, a silent return when no file is current, a caught
    ''' and reported failure, and a status reset after the attempt.
    ''' </summary>
    Private Sub OnAimsunReconnectClick(sender As Object, e As EventArgs) Handles mnuAimsunReconnect.Click
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-AIMSUN 2") Then
            If CurrentFileManager.CurrentFile Is Nothing Then
                Return
            End If

            Try
                AimsunImporter.ReconnectAimsun(CType(CurrentFileManager.CurrentFile, DataFileTransyt))
            Catch ex As Exception
                MsgBox(String.Format(Localisation.Translator.Translate("Aimsun Reconnect failed:{0}{1}"), Environment.NewLine, ex.Message), vbExclamation)
            End Try
            AppState.StatusManager.ResetStatus()
        End If
    End Sub

    Private Sub OnAimsunSettingsClick(sender As Object, e As EventArgs) Handles mnuAimsunDialog.Click
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-AIMSUN 2") Then
            frmTemplateMDIChild.OpenOrActivate(CurrentFileManager.CurrentFile, GetType(AIMSUN_settings))
        End If
    End Sub

    Private Sub OnAimsunUserGuideClick(sender As Object, e As EventArgs) Handles mnuAimsunHelp.Click
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-AIMSUN 2") = True Then
            HelpLauncher.OpenHelpFile("TRANSYT-Aimsun User Guide.pdf", Localisation.Translator.Translate("help file"), "", 0)
        End If
    End Sub

    Private Sub OnAimsunOnlineHelpClick(sender As Object, e As EventArgs) Handles mnuAimsunOnlineHelp.Click
        If AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-AIMSUN 2") = True Then
            Try
                System.Diagnostics.Process.Start("http://www.software-vendor.example/TRANSYT/TRANSYT-Aimsun/More")
            Catch ex As Exception
                MessageBox.Show(String.Format(Localisation.Translator.Translate("Unable to load Online Help:{0}{1}"), vbNewLine, ex.Message), Localisation.Translator.Translate("Online Help"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub OnAimsunRefreshClick(sender As Object, e As EventArgs) Handles mnuAimsunLicence.Click
        ShowLicenceManager()
    End Sub
#End Region

#Region "Drag and Drop Files"

    ''' <summary>
    ''' The open-file limit is checked once before any dropped path is opened, not per file. Every
    ''' dropped path goes to OpenFileByName with no extension filter here; DragOver has already
    ''' decided whether the drop is accepted. One Catch wraps the whole loop, so an exception on one
    ''' path skips the paths after it and shows a single generic message.
    ''' </summary>
    Private Sub frmTRANSYT_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        If DataFileUtilities.UtilDataFile.CanOpenMoreFiles(False) Then
            Try
                'e.Data contains the dropped Object
                If e.Data.GetDataPresent("FileDrop") Then
                    'Retrieve an Array containing one path for every 
                    'dropped file or folder
                    Dim pathArray = CType(e.Data.GetData("FileDrop"), String())
                    For Each p As String In pathArray
                        DataFileUtilities.UtilDataFile.OpenFileByName(p, True, False)
                    Next
                End If
            Catch
                MsgBox(Localisation.Translator.Translate("Unable to open/import files."), MsgBoxStyle.Critical)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accepts the drop as a copy when at least one dropped path ends with a listed extension,
    ''' compared after upper-casing. For example, dropping a.txt together with b.t15 shows the copy
    ''' cursor, and the drop handler then tries to open both paths. The effect starts as None, so
    ''' drags without file paths, or with no matching path, are refused.
    ''' </summary>
    Private Sub frmTRANSYT_DragOver(sender As Object, e As DragEventArgs) Handles Me.DragOver
        e.Effect = DragDropEffects.None

        If e.Data.GetDataPresent("FileDrop") Then
            Dim pathArray = CType(e.Data.GetData("FileDrop"), String())

            For Each p As String In pathArray
                If UCase(p).EndsWith(".T16") _
                        Or UCase(p).EndsWith(".T15") _
                        Or UCase(p).EndsWith(".T14") _
                        Or UCase(p).EndsWith(".T13") _
                        Or UCase(p).EndsWith(".DAT") _
                        Or UCase(p).EndsWith(".TND") Then

                    e.Effect = DragDropEffects.Copy
                    ' One match is enough to accept the whole drop, so the scan stops here.
                    Exit Sub
                End If
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Demo mode blocks merging entirely. The prompt goes through a suppressable dialog keyed
    ''' "merge_file", and only a Yes result opens the merge form.
    ''' </summary>
    Private Sub OnMergeFileClick(sender As Object, e As EventArgs) Handles mnuMergeNetwork.Click
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If

        ' {0} is filled with the application title and {1} with a line break, doubled to make
        ' blank lines between paragraphs.
        Dim msg As String = String.Format(Localisation.Translator.Translate("This option allows you to select a {0} file and copy all of its nodes, links, routes and node optimisation order into the current file.  This includes link flows and all modelling data but does NOT include analysis sets or demand sets.  Global items such as the network cycle time will remain unchanged.{1}{1}Would you like to continue?{1}{1}"), My.Application.Info.Title, vbCrLf)
        Dim S As New frmSuppressableDialogueBox("merge_file", msg, "", False, System.Windows.Forms.DialogResult.None, False, False)
        Dim diagResult As DialogResult = S.ShowOrRecallResult()
        If diagResult = System.Windows.Forms.DialogResult.Yes Then
            ' The merge form is shown modally, owned by this form and centred over it, with
            ' MdiParent cleared so it is not an MDI child. It is disposed explicitly because a
            ' form shown with ShowDialog is not disposed when it closes.
            Dim merge = New frmFileMerge(CurrentFileManager.CurrentFile())
            merge.MdiParent = Nothing
            merge.Owner = Me
            merge.StartPosition = FormStartPosition.CenterParent
            merge.ShowDialog()
            merge.Dispose()
        End If
    End Sub

    Private Sub OnMainDataClick(sender As Object, e As EventArgs) Handles cmdCommonData.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmMainData), False, True, True)
    End Sub

    Private Sub OnControllerStreamDataClick(sender As Object, e As EventArgs) Handles cmdSignalsData.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmControllerStreamData), False, True, True)
    End Sub

    Private Sub OnLinkDataClick(sender As Object, e As EventArgs) Handles cmdLinksData.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmLinkData), False, True, True)
    End Sub

    Private Sub OnPedestrianDataClick(sender As Object, e As EventArgs) Handles cmdPedcrossingData.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmPedestrianData), False, True, True)
    End Sub

    Private Sub OnTrafficStreamDataClick(sender As Object, e As EventArgs) Handles cmdTrafficstreamsData.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmTrafficStreamData), False, True, True)
    End Sub

    Private Sub OnOdMatrixDataClick(sender As Object, e As EventArgs) Handles cmdOdmatrixData.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmODMatrixData), False, True, True)
    End Sub

    Private Sub OnIntergreenMatrixClick(sender As Object, e As EventArgs) Handles cmdIntergreenMatrix.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmIntergreenMatrix), True, True, True)
    End Sub

    Private Sub OnPhaseTimingsDiagramClick(sender As Object, e As EventArgs) Handles cmdPhaseTimings.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmPhaseTimingsDiagram), True, True, True)
    End Sub

    Private Sub OnStageSequenceDiagramClick(sender As Object, e As EventArgs) Handles cmdStageSequence.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmStageSequenceDiagram), True, True, True)
    End Sub

    ''' <summary>
    ''' Counts the frmNetcon windows held by the current file's window manager and refuses to open a
    ''' fourth. For example, with two open, num is 2 and a third opens; with three open, the message
    ''' appears and nothing opens. Only the current file's windows are counted, so the limit applies
    ''' per file. A new window is then configured through ConfigureNetconActions.
    ''' </summary>
    Private Sub OnNetconOpenClick(sender As Object, e As EventArgs) Handles cmdNetcon.Click
        Dim num As Integer = 0
        For Each CW As frmTemplateMDIChild In AppManagers.WindowManagerManager.GetWindowManager(CurrentFile).windows
            If TypeOf CW Is TRANSYTNetcon.Netcon.frmNetcon Then
                num = num + 1
            End If
        Next
        If num >= 3 Then
            MsgBox(Localisation.Translator.Translate("Only three instances of Netcon are allowed."), MsgBoxStyle.Information, My.Application.Info.Title)
            Return
        End If
        Dim netconWindow As TRANSYTNetcon.Netcon.frmNetcon = CType(frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYTNetcon.Netcon.frmNetcon), True, True, True), TRANSYTNetcon.Netcon.frmNetcon)
        ConfigureNetconActions(netconWindow)
    End Sub

    ''' <summary>
    ''' Opens the merge form for a given source file and two 3D positions. ShowDialog(Me) makes this
    ''' form the owner, and the form is disposed after it closes. Unlike OnMergeFileClick, there is
    ''' no demo check and no confirmation prompt.
    ''' </summary>
    Private Sub MergeFileWithVectors(sourceFile As DataFile, viewCentre As Vector3D, mousePos As Vector3D)
        Dim merge = New frmFileMerge(sourceFile, viewCentre, mousePos)
        merge.MdiParent = Nothing
        merge.StartPosition = FormStartPosition.CenterParent
        merge.ShowDialog(Me)
        merge.Dispose()
    End Sub

    ''' <summary>
    ''' These helpers pass the current file cast to DataFileTransyt, whereas the click handlers
    ''' above pass it uncast; the cast throws if a file of another type is current.
    ''' </summary>
    Private Sub OpenIntergreenMatrix()
        frmTemplateMDIChild.LoadForm(CType(CurrentFileManager.CurrentFile, DataFileTransyt), GetType(frmIntergreenMatrix), True, True, True)
    End Sub

    Private Sub OpenPhaseTimingsDiagram()
        frmTemplateMDIChild.LoadForm(CType(CurrentFileManager.CurrentFile, DataFileTransyt), GetType(frmPhaseTimingsDiagram), True, True, True)
    End Sub

    Private Sub OpenStageSequenceDiagram()
        frmTemplateMDIChild.LoadForm(CType(CurrentFileManager.CurrentFile, DataFileTransyt), GetType(frmStageSequenceDiagram), True, True, True)
    End Sub

    Private Sub OpenFlowGraph()
        Dim gradFlow = CType(frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.Graphs.frmGraphFlow), True, True, True), TRANSYT_GUI.Forms.Graphs.frmGraphFlow)
    End Sub

    Private Sub OpenFlowGraphFromMenu()
        Dim gradFlow = CType(frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.Graphs.frmGraphFlow), True, True, True), TRANSYT_GUI.Forms.Graphs.frmGraphFlow)
    End Sub

    Private Sub OnSummaryResultsClick(sender As Object, e As EventArgs) Handles cmdSummaryResults.Click
        frmTemplateMDIChild.OpenOrActivate(CurrentFileManager.CurrentFile, GetType(frmSummaryResultsAPP))
    End Sub

    ''' <summary>
    ''' The legacy-format imports share one shape: a translated dialog filter, an importer object,
    ''' and OpenDataFile, which also receives the translated failure format. Only a non-Nothing
    ''' result is added as an open file.
    ''' </summary>
    Private Sub OnTransyt12ImportClick(sender As Object, e As EventArgs) Handles mnuImportT12.Click
        ' A file-dialog filter is made of description|pattern pairs, so this one offers two
        ' choices.
        Dim fileFilter = Localisation.Translator.Translate("TRANSYT 12 (*.dat)|*.dat|TRANSYT 7-SET (*.in)|*.in")
        Dim importProvider As ModelImporterBase = New Transyt12CardImporter()
        Dim importedFile As DataFile = OpenDataFile(fileFilter, importProvider, Localisation.Translator.Translate("T12 Import failed:{0}{1}"))
        If importedFile IsNot Nothing Then
            DataFileUtilities.UtilDataFile.AddExistingFile(importedFile, True)
        End If
    End Sub

    Private Sub OnTransyt13ImportClick(sender As Object, e As EventArgs) Handles mnuImportT13.Click
        Dim fileFilter = Localisation.Translator.Translate("TRANSYT 13 Files (*.t13)|*.t13")
        Dim importProvider As ModelImporterBase = New TableDataImporter()
        Dim importedFile As DataFile = OpenDataFile(fileFilter, importProvider, Localisation.Translator.Translate("T13 Import failed:{0}{1}"))
        If importedFile IsNot Nothing Then
            DataFileUtilities.UtilDataFile.AddExistingFile(importedFile, True)
        End If
    End Sub

    Private Sub OnTransyt14ImportClick(sender As Object, e As EventArgs) Handles mnuImportT14.Click
        Dim fileFilter = Localisation.Translator.Translate("TRANSYT 14 Files (*.t14)|*.t14")
        Dim importProvider As ModelImporterBase = New TransytTableImporter()
        Dim importedFile As DataFile = OpenDataFile(fileFilter, importProvider, Localisation.Translator.Translate("T14 Import failed:{0}{1}"))
        If importedFile IsNot Nothing Then
            DataFileUtilities.UtilDataFile.AddExistingFile(importedFile, True)
        End If
    End Sub

    Private Sub OnTranedImportClick(sender As Object, e As EventArgs) Handles mnuImportTND.Click
        Dim fileFilter = Localisation.Translator.Translate("TRANED(*.tnd)|*.tnd")
        Dim importProvider As ModelImporterBase = New TranedImporter()
        Dim importedFile As DataFile = OpenDataFile(fileFilter, importProvider, Localisation.Translator.Translate("TRANED Import failed:{0}{1}"))
        If importedFile IsNot Nothing Then
            DataFileUtilities.UtilDataFile.AddExistingFile(importedFile, True)
        End If
    End Sub

    Private Sub OnTransyt7FImportClick(sender As Object, e As EventArgs) Handles mnuImportTIN.Click
        Dim fileFilter = Localisation.Translator.Translate("TRANSYT 7F(*.tin)|*.tin|TRANSYT 7F Pun File(*.pun)|*.pun")
        Dim importProvider As ModelImporterBase = New TransytImporter()
        Dim importedFile As DataFile = OpenDataFile(fileFilter, importProvider, Localisation.Translator.Translate("TRANSYT 7F Import failed:{0}{1}"))
        If importedFile IsNot Nothing Then
            DataFileUtilities.UtilDataFile.AddExistingFile(importedFile, True)
        End If
    End Sub

    Private Sub OnSynchroImportClick(sender As Object, e As EventArgs) Handles mnuImportSynchro.Click
        ' This filter is not passed through the translator, and the importer is typed as
        ' IDataFileLoader rather than ModelImporterBase, yet OpenDataFile is called with it the
        ' same way.
        Dim fileFilter = "Synchro 7 CSV (*.csv)|*.csv"
        Dim importProvider As IDataFileLoader = New TRANSYT.ImportExport.SyncroImport()
        Dim importedFile As DataFile = OpenDataFile(fileFilter, importProvider, Localisation.Translator.Translate("Synchro Import failed:{0}{1}"))
        If importedFile IsNot Nothing Then
            DataFileUtilities.UtilDataFile.AddExistingFile(importedFile, True)
        End If
    End Sub

    Private Sub OnTransyt12ExportClick(sender As Object, e As EventArgs) Handles mnuExportT12.Click
        Throw New NotImplementedException("T12 Export Disabled")
    End Sub

    Private Sub OnSaveClick(sender As Object, e As EventArgs) Handles mnuSaveFullData.Click
        ExportCurrentFile(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Selection syncing is refused while the current file's lane analysis runner is running.
    ''' </summary>
    Protected Overrides Function CanSyncSelection() As Boolean
        Return Not CType(CurrentFile, DataFileTransyt).LaneAnalysisRunner.Running
    End Function

    ''' <summary>
    ''' Finds the collection whose Name equals the clicked item's text, so the menu text must match
    ''' a set name exactly. If two collections share a name the first is used, and if none matches
    ''' nothing happens. The collection must hold at least one results entry, because First throws
    ''' on an empty sequence.
    ''' </summary>
    Private Sub OnAnalysisSetMenuClick(sender As Object, e As EventArgs)
        Dim setname = CType(sender, ToolStripDropDownItem).Text

        Dim collection = CType(CurrentFileManager.CurrentFile, DataFileTransyt).TransytData.Network.Collections.Collections.Where(Function(c) c.Name.Value = setname).FirstOrDefault()
        If collection IsNot Nothing Then
            ShowDataNodeInOutline(collection.Resultss.First().VehicleSummary, DisplayChoice.SecondChoice)
        End If
    End Sub

    Protected Overrides Sub OnSelectionChanged()
        RefreshExtraPanels()
    End Sub

    ''' <summary>
    ''' After a settings change, the main data window is loaded again for the current file; this is
    ''' skipped when no file is open.
    ''' </summary>
    Protected Overrides Sub OnSettingsChanged()
        If Not CurrentFileManager.CurrentFile() Is Nothing Then
            frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmMainData), False, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Each item on toolsTRANSYT gets OnToolItemMouseDown after the base hooks are attached.
    ''' AddHandler does not remove duplicates, so calling this twice would fire the handler twice
    ''' per press.
    ''' </summary>
    Protected Overrides Sub HookMouseDownHandlers()
        MyBase.HookMouseDownHandlers()
        For Each item In toolsTRANSYT.Items
            AddHandler CType(item, System.Windows.Forms.ToolStripItem).MouseDown, AddressOf OnToolItemMouseDown
        Next
    End Sub

    Private Sub OnNoOpClick(sender As Object, e As EventArgs) Handles mnuStreamsToLinks.Click

    End Sub

    Private Sub OnGenerateTemplateImageClick(sender As Object, e As EventArgs) Handles mnuSaveTemplate.Click
        ' The status message is reset before the save below, so it is not shown during saving.
        AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Generating Template Image..."), True)
        Dim tFile As DataFileTransyt = CType(CurrentFileManager.CurrentFile, DataFileTransyt)
        ' The event logs are cleared, silently and unlogged, before the image is generated and
        ' the file is saved.
        DataModelUtilities.UtilDataModelModification.DeleteAllOfType(tFile, "EventLogs", tFile.TransytData.Network.AuditTrail.EventLogss, tFile.TransytData.Network.AuditTrail.EventLogss.EventLogss.Schema, True, False)
        ' The save target is the library folder plus a backslash plus the file name without its
        ' path. For example, a file named Junction.t16 is saved as <library folder>\Junction.t16,
        ' and an unnamed file is saved as NewFile.
        Dim currentDataFile As DataFile = CurrentFileManager.CurrentFile
        UpdateTemplateImage(currentDataFile)
        AppState.StatusManager.ResetStatus()
        Dim templatePath As String = GlobalSettings.settings.LibraryFileFolderPath
        If Not CurrentFileManager.CurrentFile.FileName.FileName Is Nothing Then
            templatePath &= "\" & CurrentFileManager.CurrentFile.FileName.FileNameNoPath
        Else
            templatePath &= "\" & "NewFile"
        End If
        FileCommands.SaveFile(CurrentFileManager.CurrentFile, True, False, templatePath, True)
    End Sub

    ''' <summary>
    ''' Lets the user choose a folder and updates the matching files in it; cancelling the dialog
    ''' does nothing.
    ''' </summary>
    Private Sub OnBatchUpdateFolderClick(sender As Object, e As EventArgs)
        Dim appDlg As New FolderBrowserDialog
        If appDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim folderPath = appDlg.SelectedPath
            UpdateFilesInFolder(folderPath)
        End If
    End Sub

    ''' <summary>
    ''' Directory.GetFiles lists only the top level of the folder, and files are matched by the
    ''' application's file extension in lower case. For example, with an extension of .abc, both
    ''' a.ABC and b.abc match. Each matching file is loaded, has its fuel and economics options
    ''' reset to defaults, has its template image redrawn, and is then saved and closed. No
    ''' exception is caught, so a failure on one file ends the batch and leaves the remaining files
    ''' untouched.
    ''' </summary>
    Private Sub UpdateFilesInFolder(folderPath As String)
        Dim filePaths = System.IO.Directory.GetFiles(folderPath)
        For Each fileName In filePaths
            If fileName.ToLower.EndsWith(AppHost.ElvitroApplication.FileExtension.ToLower) Then
                Console.WriteLine("Updating: " & fileName)
                AppState.StatusManager.ShowStatus(String.Format(Localisation.Translator.Translate("Updating File {0}..."), fileName), True)
                Dim loadedFile As DataFile = DataFileUtilities.UtilDataFile.LoadFile(fileName, True)
                ' Clearing the fuel parameter list first means ApplyDefaultValues only visits the
                ' items that remain under FuelConsumption.
                CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkOptions.FuelConsumption.FuelParameterss.Clear()
                ApplyDefaultValues(loadedFile, CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkOptions.FuelConsumption)
                ApplyDefaultValues(loadedFile, CType(loadedFile, DataFileTransyt).TransytData.Network.NetworkOptions.Economics)

                ' UpdateTemplateImage makes loadedFile the current file, so the current file
                ' changes with each file in the loop.
                UpdateTemplateImage(loadedFile)

                loadedFile.Save(False)
                DataFileUtilities.UtilDataFile.CloseFile(loadedFile, False, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks every IDataItem found under baseObject and skips items whose schema marks them as a
    ''' UniqueId. Each remaining item is reset by parsing its editor's DisplayDefaultValue back
    ''' through ParseAndSet, using the Automatic change-log mode. Items for which the factory
    ''' returns no editor are left unchanged.
    ''' </summary>
    Private Sub ApplyDefaultValues(targetFile As DataFile, baseObject As IModelObject)
        For Each ar As IDataItem In DataModelUtilities.UtilDataModelExploring.FindAllOfType(Of IDataItem)(baseObject)
            If ar.Schema.UniqueId = False Then
                Dim result As DataItemEditor = DataItemEditorFactory.Create(targetFile, ar)
                If result IsNot Nothing Then
                    result.ParseAndSet(result.DisplayDefaultValue, True, True, False, DataItemEditor.ChangeLogMode.Automatic, False)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes templateFile current and clears its selection before drawing. A temporary frmNetcon,
    ''' created only to render and never shown, draws the network on a fixed 700 by 600 canvas. The
    ''' bitmap is converted by FileIo.BitmapTo64String and stored in TemplateImage, and the window
    ''' and bitmap are disposed once the string exists.
    ''' </summary>
    Private Sub UpdateTemplateImage(ByRef templateFile As DataFile)
        'Add/Update the template Image
        CurrentFileManager.SetCurrentFile(templateFile, True, False)
        templateFile.SelectedItems.ClearItems(Me)
        Dim canvasSize = New System.Drawing.Size(700, 600)
        Dim netconWindow As New TRANSYTNetcon.Netcon.frmNetcon(templateFile)
        Dim bMap As System.Drawing.Bitmap = netconWindow.GetImageForCanvas(canvasSize)
        netconWindow.Dispose()
        templateFile.Data.FileDescription.TemplateImage.Value = FileIo.BitmapTo64String(bMap)
        bMap.Dispose()
    End Sub

    ''' <summary>
    ''' A view refresh takes the same path as the validate button, so refreshing evaluates the
    ''' current file when RunEvaluationIfValid allows it.
    ''' </summary>
    Public Overrides Sub RefreshView()
        OnValidateModelClick(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Nothing happens without a current file. When IsSaveSupported returns True, the demo-limit
    ''' message is shown and nothing runs. Otherwise OnRunCompleted(True) is called only if
    ''' RunEvaluationIfValid returns True, and the status bar is reset either way.
    ''' </summary>
    Private Sub OnValidateModelClick(sender As Object, e As EventArgs) Handles cmdRunModelEvaluationTRANSYT.ButtonClick
        If Not CurrentFileManager.CurrentFile Is Nothing Then
            Dim tFile = CType(CurrentFileManager.CurrentFile, DataFileTransyt)
            If tFile.IsSaveSupported() Then
                MsgBox(tFile.GetDemoLimitMessage(), MsgBoxStyle.Information)
                Return
            End If
            If tFile.RunEvaluationIfValid() Then
                OnRunCompleted(True)
            End If
            AppState.StatusManager.ResetStatus()
        End If
    End Sub

    ''' <summary>
    ''' SummaryResultsShowAllSets is set before all sets run in Background mode, so it stays True
    ''' even if the run returns False. A True result leads to OnRunCompleted(False); as in
    ''' OnValidateModelClick, IsSaveSupported returning True shows the demo-limit message instead.
    ''' </summary>
    Private Sub OnSummaryRunClick(sender As Object, e As EventArgs) Handles cmdRunAllSetsEvalTRANSYT.Click
        Dim file As DataFile = CurrentFileManager.CurrentFile()
        If file IsNot Nothing Then
            If (CType(file, DataFileTransyt).IsSaveSupported()) Then
                MsgBox((CType(file, DataFileTransyt).GetDemoLimitMessage()), MsgBoxStyle.Information)
                Return
            Else
                CType(file, DataFileTransyt).TransytData.Options.SummaryResults.SummaryResultsShowAllSets.Value = True
                If RunAllSetsTransyt.RunAllSets(CType(file, DataFileTransyt), False, ModelRunner.RunMode.Background) Then
                    OnRunCompleted(False)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Matches OnSummaryRunClick, except that demo mode blocks it in place of the IsSaveSupported
    ''' test, and the sets run in Interactive mode.
    ''' </summary>
    Private Sub OnRunAllSetsClick(sender As Object, e As EventArgs) Handles cmdRunAllSetsFullTRANSYT.Click
        Dim file As DataFile = CurrentFileManager.CurrentFile()
        If file IsNot Nothing Then
            If AppHost.ElvitroApplication.Demo Then
                DemoMode.ShowDemoMessage()
                Return
            End If
            CType(file, DataFileTransyt).TransytData.Options.SummaryResults.SummaryResultsShowAllSets.Value = True

            If RunAllSetsTransyt.RunAllSets(CType(file, DataFileTransyt), False, ModelRunner.RunMode.Interactive) Then
                OnRunCompleted(False)
            End If
        End If
    End Sub

    Private Sub OnRunOptimisationClick(sender As Object, e As EventArgs) Handles cmdRunModelFullTRANSYT.ButtonClick
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If
        RunCurrentFile()
    End Sub

    Private Sub OnTransytToScatsClick(sender As Object, e As EventArgs) Handles mnuImportSCATS.Click
        TRANSYT_GUI.Links.SCATS.TransytToScats.Import(CType(CurrentFileManager.CurrentFile, DataFileTransyt))
    End Sub

    Private Sub OnScatsExportClick(sender As Object, e As EventArgs) Handles mnuSCOOTFlows.Click
        ScootFlowImport.ImportScootFlows(CType(CurrentFileManager.CurrentFile, DataFileTransyt))
    End Sub

    Private Sub OnMirrorFileClick(sender As Object, e As EventArgs) Handles mnuMirrorFile.Click
        If CurrentFileManager.CurrentFile IsNot Nothing Then
            ' The event is logged before MirrorLayoutAndSwapDrivingSide runs, so the entry is
            ' written even if mirroring throws. RaiseRefresh is then called with this form as
            ' sender.
            EventLogHelper.LogEvent(CurrentFileManager.CurrentFile, Localisation.Translator.Translate("Mirror File (Swap Driving Side)"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            frmFileMerge.MirrorLayoutAndSwapDrivingSide(CType(CurrentFileManager.CurrentFile, DataFileTransyt))
            CurrentFileManager.CurrentFile.RaiseRefresh(True, Me)
        End If
    End Sub

    ''' <summary>
    ''' Without the connector licence checked here, every open DataFileTransyt has its
    ''' AimsunConnector set to Nothing. After that, the current file, if any, is refreshed and the
    ''' extra panels are redrawn.
    ''' </summary>
    Protected Overrides Sub OnShown()
        If Not AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-AIMSUN 2") Then
            For Each openFile As DataFile In CurrentFileManager.CurrentOpenFiles
                If TypeOf openFile Is DataFileTransyt Then
                    Dim transytFile = CType(openFile, DataFileTransyt)
                    If Not transytFile.AimsunConnector Is Nothing Then
                        transytFile.AimsunConnector = Nothing
                    End If
                End If
            Next

        End If

        If Not CurrentFileManager.CurrentFile Is Nothing Then
            CurrentFileManager.CurrentFile.RaiseRefresh(True, Me)
        End If

        Call RefreshExtraPanels()
    End Sub

    Private Sub OnAssignmentToolClick(sender As Object, e As EventArgs) Handles mnuAssignmentTool.Click
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.AssignmentTool.frmAssignmentTool), False, True, True)
    End Sub

    Private Sub OnOdMatrixShortcutClick(sender As Object, e As EventArgs) Handles mnuAllocation.Click
        ' Reuses the OD matrix handler, so this menu item opens the same window as
        ' cmdOdmatrixData.
        OnOdMatrixDataClick(Me, Nothing)
    End Sub
End Class
End Namespace
