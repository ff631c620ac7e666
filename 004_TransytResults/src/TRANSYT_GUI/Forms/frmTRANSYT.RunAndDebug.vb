' Menu handlers on the main TRANSYT window for navigation and debugging, mostly acting on the file
' held by the current file manager. They can jump the outline to a pedestrian crossing, refresh
' the file when autorun changes, open extra tool windows, detach an MDI child, run a batch over a
' folder, and show the regression control. Each handler stands alone, with no shared state or
' required call order beyond the current file.
Imports FrameworkGui_Debug = FrameworkGui.Debug
Imports System.IO.Path
Imports AddinModules
Imports AddinModules.AddinNS
Imports AddinModules.AddinNS.Addins
Imports DatasetManagerNS
Imports EduTrafGUI
Imports FrameworkGui
Imports FrameworkGui.Controls.RichEditViewer.Publishing.ReportSubNodes
Imports GeneralExporters
Imports Microsoft.ApplicationInsights
Imports ProgSettingsNS
Imports TdaNS
Imports TdaNS.CommonTransyt
Imports TdaNS.CSVLocalisation
Imports TdaNS.DataTranslation
Imports TdaNS.TransytShared
Imports TransytModule
Imports Localisation
Imports TRANSYT
Imports TRANSYT.DataFileNS
Imports TRANSYT.Netcon
Imports TRANSYT_GUI.Forms.CorridorOptimisation
Imports TRANSYT_GUI.Forms.Libraries
Imports TRANSYT_GUI.Forms.OptimisationPlotDataSet
Imports TRANSYT_GUI.Forms.Publishing
Imports TRANSYT_GUI.Forms.RunTransyt
Imports TRANSYT_GUI.Forms.TimeDistance
Imports TRANSYT_Library
Imports TRANSYT_Library.NetconTranslator
Imports TRANSYT_Library.TransytEngine
Imports TRANSYT_Library.TransytEngine.Extensions
Imports TRANSYTAddinModule
Imports TRANSYTDataModel.NetworkMapping
Imports UserDefaultsNS
Imports System.Deployment.Application
Imports FrameworkGui.Saving
Imports FrameworkGui.Node
Imports Microsoft.ApplicationInsights.DataContracts
Imports TRANSYT_Library.ConflictDisplayColour
Imports TRANSYT_Library.ConflictInterface
Imports TRANSYT_Library.ConflictInterface.Conflict
Imports TRANSYT_Library.Extensions
Imports TRANSYT_Library.NetworkSpecificColours
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.TRANSYTData.ExtensionMethods
Imports App.TransytHelpers
Imports App.RouteCreation

Namespace TRANSYT_GUI.Forms
    Partial Public Class frmTRANSYT
        Inherits FrameworkGui.Forms.frmMain

#Region "View Events"
        Private Sub OnGoToCrossingClicked(sender As Object, e As EventArgs) _
            Handles mnuGotoCrossing.Click
            ' InputBox returns an empty string both for a blank entry and for Cancel, so either
            ' case exits before any lookup.
            Dim crossingName = InputBox(Translator.Translate("Enter pedestrian crossing ID:"), Translator.Translate("Go to crossing"), "")
            If crossingName = "" Then Return

            ' The cast throws InvalidCastException if the current file is not a DataFileTransyt.
            ' The typed text is wrapped in a PedestrianSideId and looked up in the network, and a
            ' Nothing result means no match.
            Dim crossing = CType(CurrentFileManager.CurrentFile, DataFileTransyt).
                TransytData.Network.FindPedestrianCrossing(New PedestrianSideId(crossingName))
            If crossing Is Nothing Then
                MsgBox(Translator.Translate("Pedestrian crossing does not exist."), MsgBoxStyle.Exclamation)
                Return
            End If

            ShowDataNodeInOutline(crossing, DisplayChoice.ThirdChoice)
        End Sub

#Region "Autorun Changed"

        Protected Overrides Sub OnAutorunChanged(loadedCurrentFile As Boolean)
            ' The refresh is raised only for files using entry lane simulation, and the current
            ' file is passed the form itself as the source.
            If CType(CurrentFile, DataFileTransyt).UseEntryLaneSimulation() Then
                CurrentFile.RaiseRefresh(False, Me)
            End If
        End Sub

#End Region


#End Region

#Region "Exceptions"

        Private Sub OnCrashTestClicked(sender As Object, e As EventArgs) _
            Handles mnuThrowError.Click
            ' Throws a plain exception on purpose, so it reaches whatever unhandled-exception
            ' handling the application has.
            Throw New Exception("Crash Test !")
        End Sub

#End Region

        Private Sub OnNetconClicked(sender As Object, e As EventArgs) _
            Handles mnuDebugLoadNetcon.Click
            ' Opened modeless with Show, so the main window stays usable, and each click creates a
            ' new window on the current file.
            Dim netcon = New TRANSYTNetcon.Netcon.frmNetcon(CurrentFileManager.CurrentFile)
            netcon.Show()
        End Sub

        Private Sub OnTimeDistanceClicked(sender As Object, e As EventArgs) _
            Handles mnuDebugLoadTdd.Click
            Dim tdd = New frmTimeDistance(CurrentFileManager.CurrentFile)
            tdd.Show()
        End Sub

        Private Sub OnMakeChildTransparentClicked(sender As Object, e As EventArgs) _
            Handles mnuAlterForm.Click
            Dim frm = ActiveMdiChild
            If frm Is Nothing Then Return
            ' Opacity is set before MdiParent is cleared. Once the form leaves the MDI container
            ' it becomes top-level, and WinForms applies opacity only to top-level forms.
            frm.Opacity = 0.5
            frm.MdiParent = Nothing
        End Sub

#Region "Run Summary"

        Private Enum SummaryLevel
            Zero = 0
            One = 1
            Two = 2
            Three = 3
            Four = 4
        End Enum

#End Region

#Region "Batch Run"

        Private Sub OnBatchRunClicked(sender As Object, e As EventArgs) _
            Handles mnuBatchRunDebug.Click
            Dim dlg As New FolderBrowserDialog
            Dim result = dlg.ShowDialog()
            ' SelectedPath is read before Dispose, and the dialog is disposed before the cancel
            ' check so it is released on both paths.
            Dim path = dlg.SelectedPath
            dlg.Dispose()
            If result = Windows.Forms.DialogResult.Cancel Then Exit Sub


            ' Runs synchronously on the UI thread, so the completion message appears only after
            ' RunBatch returns, and not at all if it throws.
            BatchRunner.RunBatch(path)

            MsgBox("Batch run complete")
        End Sub

#End Region

        Private Sub OnDefaultActionClicked(sender As Object, e As EventArgs) _
            Handles mnuAddRegressionTests.Click
            ' Although the handler is named for a default action, it only shows the regression
            ' control.
            ShowRegressionControl()
        End Sub

    End Class
End Namespace
