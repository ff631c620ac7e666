' Merges a second network file into the open one. OnLoad asks the user to pick a file and loads it
' into _transytDataFile. If the driving sides differ, the loaded file is mirrored first. OnLoad
' then rejects files it cannot accept and asks the user to confirm any Advanced Mode conversion.
' When OK is clicked and validation passes, PerformMerge works through three stages. It renames
' the loaded file's IDs using per-type prefixes and suffixes, and rewrites every list and path
' that refers to those IDs so the references still match. It then copies the ticked item types
' into the current file and refreshes it. PerformMerge depends on the _transytDataFile that OnLoad
' sets, so a merge can only follow a successful load.
Imports Framework.DataFileNS
Imports Framework.DataModel.Types
Imports Framework.GenericClasses.Geometry
Imports FrameworkGui.Forms
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT_GUI.Forms
Partial Public Class frmFileMerge
    Inherits frmTemplateMDIChild

    ''' <summary>
    ''' The target of the merge is the inherited dataFile, typed here as the TRANSYT file. Every
    ''' write in PerformMerge that lands in the current network goes through this property.
    ''' </summary>
    Public ReadOnly Property dataFileTransyt() As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return dataFile
        End Get
    End Property

#Region "Fields"
    ''' <summary>
    ''' Whether the same prefix and suffix are used for all item types
    ''' </summary>
    ''' <remarks></remarks>
    Private bSameForAllTypes As Boolean = False

    ''' <summary>
    ''' The data file that is merged into the current file
    ''' </summary>
    ''' <remarks></remarks>
    Private _transytDataFile As TRANSYT.DataFileNS.DataFileTransyt

    Private _intervalX As Integer = 1
    Private _intervalY As Integer = 0

    ''' <summary>
    ''' The location at which the file should be merged
    ''' </summary>
    Private mergeLocation As Vector3D
#End Region

    ''' <summary>
    ''' Opens the form for a merge that uses the relative-position grid. The height is reduced by
    ''' the prefix group's height, so the form opens without room for that group.
    ''' </summary>
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)
        InitializeDesignerComponents()

        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)

        UpdatePrefixSuffixState()
        Me.Height -= grpPrefix.Height
    End Sub
    ''' <summary>
    ''' Opens the form for a merge at an explicit position. The label and button grid that pick a
    ''' location relative to the existing network are hidden, and the given position is kept in
    ''' mergeLocation instead.
    ''' </summary>
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal position As Vector3D, ByVal centre As Vector3D)
        MyBase.New(dataFileIn)
        InitializeDesignerComponents()
        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)
        UpdatePrefixSuffixState()
        Me.lblLocationRelativeToExistingNetwork.Visible = False
        Me.MergePositionButtonGrid1.Visible = False

        Me.mergeLocation = position

        Me.Height -= grpPrefix.Height
    End Sub

    ''' <summary>
    ''' Runs the file-selection and compatibility checks before the user sees the merge options.
    ''' Each rejection path closes the form and returns, so no later step runs on a partly loaded
    ''' file.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Dim fileTemplateForm As New FrameworkGui.Forms.frmFileTemplate()

        ' If the template dialog is cancelled or closed, the form closes. The merge form never
        ' stays open without the user having confirmed a choice.
        If fileTemplateForm.ShowDialog <> DialogResult.OK Then
            fileTemplateForm.Dispose()
            Me.Close()
            Return
        End If
        ' The form is only prepared for merging when a template was selected. The dialog is
        ' disposed here, once the file name has been taken from it.
        If fileTemplateForm.SelectedTemplate IsNot Nothing Then
            Dim filenameTemplate As String = fileTemplateForm.SelectedTemplate.FileName
            fileTemplateForm.Dispose()
            fileTemplateForm = Nothing

            ' Any exception from reading the file or from mirroring it is reported with the same
            ' message: the file is not one of this application's files.
            Try
                'Read in a new file 
                Me._transytDataFile = New TRANSYT.DataFileNS.DataFileTransyt(filenameTemplate, True)

                ' Driving sides are compared before anything else uses the loaded file. Mirroring
                ' it and swapping its side here means every later rename and copy works on a
                ' layout that matches the current network. RaiseRefresh then lets views of the
                ' loaded file pick up the change.
                If Me._transytDataFile.TransytData.FileDescription.DrivingSide.Value <> Me.dataFileTransyt.TransytData.FileDescription.DrivingSide.Value Then
                    MirrorLayoutAndSwapDrivingSide(Me._transytDataFile)
                    Me._transytDataFile.RaiseRefresh(True, Me)
                End If
            Catch ex As Exception
                MsgBox(String.Format(Localisation.Translator.Translate("File is not a {0} file"), My.Application.Info.Title), MsgBoxStyle.Critical)
                Me.Close()
                Return
            End Try

            ' Student Edition files are only refused when the running application is not itself
            ' the student build. The student build accepts any file at this step.
            If Not App.Common.AppHost.ElvitroApplication.Student Then
                If Me._transytDataFile.TransytData.Mode.StudentVersion.Value Then
                    MsgBox(String.Format(Localisation.Translator.Translate("Unable to load Student Edition files in this version of {0}"), My.Application.Info.Title), MsgBoxStyle.Critical, String.Format(Localisation.Translator.Translate("{0} File Load"), My.Application.Info.Title))
                    Me.Close()
                    Return
                End If
            End If

            'If this not advanced, but the file being merged in to it is, convert this
            If Not dataFileTransyt.Data.Mode.AdvancedMode.Value Then
                ' Only the case of a non-advanced current file receiving an advanced file needs
                ' confirmation. Cancel closes the form. OK changes nothing yet, because the switch
                ' to Advanced Mode is made at the start of PerformMerge.
                If Me._transytDataFile.Data.Mode.AdvancedMode.Value Then
                    If MsgBox(Localisation.Translator.Translate("The file you are merging is in Advanced Mode. The current file will be converted to Advanced Mode before merging."), MsgBoxStyle.Information Or vbOKCancel, Localisation.Translator.Translate("Advanced Mode")) = MsgBoxResult.Cancel Then
                        Me.Close()
                        Exit Sub
                    End If
                End If
            End If

            ' Sets how much one step on the position grid moves the merge location. Left is -1 and
            ' right is +1, and up is +1 while down is -1, so upward counts as positive on this
            ' axis.
            Me.MergePositionButtonGrid1.LeftDisplacement = -1
            Me.MergePositionButtonGrid1.RightDisplacement = 1
            MergePositionButtonGrid1.UpDisplacement = 1
            MergePositionButtonGrid1.DownDisplacement = -1
        Else
            ' The dialog returned OK but no template was selected. The dialog is disposed and the
            ' merge form stays open without a loaded file.
            fileTemplateForm.Dispose()
        End If
    End Sub

#Region "Event handlers"
    ''' <summary>
    ''' Nothing is renamed or copied unless ValidateMergeInputs succeeds. The merge therefore only
    ''' starts from inputs that pass the same check the uniqueness link runs.
    ''' </summary>
    Private Sub OnMergeButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Not Me.ValidateMergeInputs() Then Return
        Me.PerformMerge()
    End Sub

    Private Sub OnCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the same validation as the merge button but only reports success. The user can check ID
    ''' clashes before committing.
    ''' </summary>
    Private Sub OnValidationLinkClicked(ByVal sender As System.Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkCheckUniqueness.LinkClicked
        If Not Me.ValidateMergeInputs() Then Return
        MsgBox(Localisation.Translator.Translate("All network item IDs will be unique and valid. You can proceed with the merge."), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' The flag is flipped rather than read from the checkbox. It stays in step with the checkbox
    ''' only while the two start equal and each change raises exactly one CheckedChanged.
    ''' </summary>
    Private Sub OnToggleOptionsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSameForAllTypes.CheckedChanged
        bSameForAllTypes = Not bSameForAllTypes
        Me.UpdatePrefixVisibility()

        Me.UpdatePrefixSuffixState()
    End Sub

    Private Sub OnPrefixChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrefixAll.TextChanged
        Me.UpdatePrefixSuffixState()
    End Sub
    Private Sub OnSuffixChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSuffixAll.TextChanged
        Me.UpdatePrefixSuffixState()
    End Sub

    ''' <summary>
    ''' When every type is to be copied, the per-type copy table is hidden. The prefix and suffix
    ''' state is then recomputed.
    ''' </summary>
    Private Sub OnCopyAllTypesChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCopyAllTypes.CheckedChanged
        Me.tlpCopy.Visible = Not chkCopyAllTypes.Checked
        Me.UpdatePrefixSuffixState()
    End Sub
#End Region

#Region "Utility functions"
    ''' <summary>
    ''' Applies one operation to a single member of every item in a collection. The selector picks
    ''' the member, such as an ID, a CSV list or a reference string, and the action edits it in
    ''' place. An empty collection does nothing.
    ''' </summary>
    Private Sub ProcessEachItem(Of T, U)(ByVal items As ICollection(Of T), ByVal selector As Func(Of T, U), ByVal action As Action(Of U))
        For Each item As T In items
            MapAndApply(Of T, U)(item, selector, action)
        Next
    End Sub

    ''' <summary>
    ''' Passes the selected member, not the item itself, to the action. One action can therefore
    ''' serve any item type that exposes a member of type U.
    ''' </summary>
    Private Sub MapAndApply(Of T, U)(ByVal item As T, ByVal selector As Func(Of T, U), ByVal action As Action(Of U))
        action(selector(item))
    End Sub
#End Region

    ''' <summary>
    ''' Merges the loaded file into the current one, in a fixed order. First the loaded file is
    ''' changed in place: its IDs get their affixes, then every reference to those IDs gets the same
    ''' affixes, then offsets are applied. Only after that are the ticked types copied across, so
    ''' copies arrive already renamed and consistent with each other.
    ''' </summary>
    Private Sub PerformMerge()
        ' The context carries every group's prefix and suffix and performs the renames. It is
        ' created empty and has this form assigned as its owner.
        Dim context As AffixRenameContext = New AffixRenameContext(Nothing)
        context.Owner = Me
        AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Merge networks"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        ' The current file is only ever switched into Advanced Mode here, never out of it. This is
        ' the conversion the user agreed to in OnLoad.
        If _transytDataFile.Data.Mode.AdvancedMode.Value Then
            dataFileTransyt.Data.Mode.AdvancedMode.Value = True
        End If
        ' Maps the form's text boxes to the context's numbered groups. 1 is controller streams, 2
        ' traffic nodes, 3 links, 4 arms, 5 routes (stored as collections), 6 T-junctions, 7
        ' roundabouts, 8 crossroads, 9 OD matrices, 10 assignment matrices, 11 pedestrian
        ' crossings.
        context.Group1Prefix = txtControllerPrefix.Text
        context.Group1Suffix = txtControllerSuffix.Text
        context.Group2Prefix = txtTrafficnodePrefix.Text
        context.Group2Suffix = txtTrafficnodeSuffix.Text
        context.Group3Prefix = txtLinkPrefix.Text
        context.Group3Suffix = txtLinkSuffix.Text
        context.Group5Prefix = txtRoutePrefix.Text
        context.Group5Suffix = txtRouteSuffix.Text
        context.Group4Prefix = txtArmPrefix.Text
        context.Group4Suffix = txtArmSuffix.Text
        context.Group6Prefix = txtTjunctionPrefix.Text
        context.Group6Suffix = txtTjunctionSuffix.Text
        context.Group7Prefix = txtRoundaboutPrefix.Text
        context.Group7Suffix = txtRoundaboutSuffix.Text
        context.Group9Prefix = txtOdmatrixPrefix.Text
        context.Group9Suffix = txtOdmatrixSuffix.Text
        context.Group10Prefix = txtWamatrixPrefix.Text
        context.Group10Suffix = txtWamatrixSuffix.Text
        context.Group11Prefix = txtCrossingPrefix.Text
        context.Group11Suffix = txtCrossingSuffix.Text
        context.Group8Prefix = txtCrossroadPrefix.Text
        context.Group8Suffix = txtCrossroadSuffix.Text

        ' Gives each item in the loaded file the affixes of its own group. Every later step that
        ' rewrites a reference must use the same group's affixes, or the reference would no longer
        ' match the renamed ID.
        Me.ProcessEachItem(Of ControllerStream, MetaUniqueID)(_transytDataFile.TransytData.Network.ControllerStreams.ControllerStreams, AddressOf DelegateCache.Instance.GetControllerStreamUniqueId, AddressOf context.ApplyGroup1UniqueId)
        Me.ProcessEachItem(Of TrafficNode, MetaUniqueID)(_transytDataFile.TransytData.Network.TrafficNodes.TrafficNodes, AddressOf DelegateCache.Instance.GetTrafficNodeUniqueId, AddressOf context.ApplyGroup2UniqueId)
        Me.ProcessEachItem(Of Link, MetaUniqueID)(_transytDataFile.TransytData.Network.Links.Links, AddressOf DelegateCache.Instance.GetLinkUniqueId, AddressOf context.ApplyGroup3UniqueId)
        Me.ProcessEachItem(Of Arm, MetaUniqueID)(_transytDataFile.TransytData.Network.Arms.Arms, AddressOf DelegateCache.Instance.GetArmUniqueId, AddressOf context.ApplyGroup4UniqueId)
        Me.ProcessEachItem(Of TRANSYTDataModel.TRANSYTData.Collection, MetaUniqueID)(_transytDataFile.TransytData.Network.Collections.Collections, AddressOf DelegateCache.Instance.GetCollectionUniqueId, AddressOf context.ApplyGroup5UniqueId)
        Me.ProcessEachItem(Of TJunction, MetaUniqueID)(_transytDataFile.TransytData.Network.Priority.TJunctions.TJunctions, AddressOf DelegateCache.Instance.GetTJunctionUniqueId, AddressOf context.ApplyGroup6UniqueId)
        Me.ProcessEachItem(Of Roundabout, MetaUniqueID)(_transytDataFile.TransytData.Network.Priority.Roundabouts.Roundabouts, AddressOf DelegateCache.Instance.GetRoundaboutUniqueId, AddressOf context.ApplyGroup7UniqueId)
        Me.ProcessEachItem(Of CrossRoad, MetaUniqueID)(_transytDataFile.TransytData.Network.Priority.CrossRoads.CrossRoads, AddressOf DelegateCache.Instance.GetCrossRoadUniqueId, AddressOf context.ApplyGroup8UniqueId)
        Me.ProcessEachItem(Of ODMatrix, MetaUniqueID)(_transytDataFile.TransytData.Network.ODMatrices.ODMatrixs, AddressOf DelegateCache.Instance.GetODMatrixUniqueId, AddressOf context.ApplyGroup9UniqueId)
        Me.ProcessEachItem(Of AssignmentMatrix, MetaUniqueID)(_transytDataFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs, AddressOf DelegateCache.Instance.GetAssignmentMatrixUniqueId, AddressOf context.ApplyGroup10UniqueId)
        Me.ProcessEachItem(Of PedestrianCrossing, MetaUniqueID)(_transytDataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings, AddressOf DelegateCache.Instance.GetPedestrianCrossingUniqueId, AddressOf context.ApplyGroup11UniqueId)
        ' A crossing connector holds two crossing references as plain strings. Both get the group
        ' 11 affixes, so they keep matching the renamed crossings.
        Me.ProcessEachItem(Of PedestrianCrossingConnector, MetaString)(_transytDataFile.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors, AddressOf DelegateCache.Instance.GetPedestrianCrossing1, AddressOf context.ApplyGroup11StringAffix)
        Me.ProcessEachItem(Of PedestrianCrossingConnector, MetaString)(_transytDataFile.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors, AddressOf DelegateCache.Instance.GetPedestrianCrossing2, AddressOf context.ApplyGroup11StringAffix)

        ' Further references are rewritten by these helpers. Each helper receives one group's
        ' affixes: controller streams, links, arms, traffic nodes and OD matrices in turn.
        WriteNetworkDetails(context.Group1Prefix, context.Group1Suffix)
        WriteConflictDetails(context.Group3Prefix, context.Group3Suffix)
        BuildMergeReport(context.Group4Prefix, context.Group4Suffix)
        WriteNetworkMetaStrings(context.Group2Prefix, context.Group2Suffix)
        WriteAssignmentLocationStrings(context.Group9Prefix, context.Group9Suffix)

        ' An OD path lists its items as CSV and can mix links, arms and crossings. The expansion
        ' is therefore given the link, arm and crossing affixes together.
        For Each odMatrix As ODMatrix In _transytDataFile.TransytData.Network.ODMatrices.ODMatrixs
            For Each odPath As ODMatrixPathsPath In odMatrix.Paths.Paths
                odPath.PathItems.ValueCsv = ExpandListEntries(odPath.PathItems.ValueCsv, context.Group3Prefix, context.Group3Suffix, context.Group4Prefix, context.Group4Suffix, context.Group11Prefix, context.Group11Suffix)
            Next
        Next

        ' Assignment matrix paths hold the same mix of links, arms and crossings as OD paths. They
        ' are rewritten with the same three pairs of affixes.
        For Each assignmentMatrix As AssignmentMatrix In _transytDataFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
            For Each assignmentPath As AssignmentMatrixPathsPath In assignmentMatrix.Paths.Paths
                assignmentPath.PathItems.ValueCsv = ExpandListEntries(assignmentPath.PathItems.ValueCsv, context.Group3Prefix, context.Group3Suffix, context.Group4Prefix, context.Group4Suffix, context.Group11Prefix, context.Group11Suffix)
            Next
        Next

        ' Collections refer to other items through several CSV lists, and each list is handed to
        ' the action that matches its contents. Link lists and item lists go through
        ' ApplyGroup4To7CsvAffixes. Traffic node lists use group 2, and controller stream lists
        ' use group 1.
        Me.ProcessEachItem(Of TRANSYTDataModel.TRANSYTData.Collection, MetaCSV)(_transytDataFile.TransytData.Network.Collections.Collections, AddressOf DelegateCache.Instance.GetCollectionLinks, AddressOf context.ApplyGroup4To7CsvAffixes)
        Me.ProcessEachItem(Of TRANSYTDataModel.TRANSYTData.Collection, MetaCSV)(_transytDataFile.TransytData.Network.Collections.Collections, AddressOf DelegateCache.Instance.GetCollectionTrafficNodes, AddressOf context.PrefixGroup2CsvItems)
        Me.ProcessEachItem(Of TRANSYTDataModel.TRANSYTData.Collection, MetaCSV)(_transytDataFile.TransytData.Network.Collections.Collections, AddressOf DelegateCache.Instance.GetCollectionControllerStreams, AddressOf context.PrefixGroup1CsvItems)
        Me.ProcessEachItem(Of TRANSYTDataModel.TRANSYTData.Collection, MetaCSV)(_transytDataFile.TransytData.Network.Collections.Collections, AddressOf DelegateCache.Instance.GetCollectionItems, AddressOf context.ApplyGroup4To7CsvAffixes)
        ' OD matrix locations hold both entry and exit lists. Both go through
        ' ApplyGroup4To7CsvAffixes, so entries and exits keep matching the renamed items.
        Me.ProcessEachItem(Of ODMatrixLocationsLocation, MetaCSV)(TRANSYTDataModel.ReportPartialHelpers.GetODMatrixLocations(_transytDataFile.TransytData.Network), AddressOf DelegateCache.Instance.GetODMatrixLocationsEntries, AddressOf context.ApplyGroup4To7CsvAffixes)
        Me.ProcessEachItem(Of ODMatrixLocationsLocation, MetaCSV)(TRANSYTDataModel.ReportPartialHelpers.GetODMatrixLocations(_transytDataFile.TransytData.Network), AddressOf DelegateCache.Instance.ODMatrixLocationExits, AddressOf context.ApplyGroup4To7CsvAffixes)

        ' Runs after renaming and before copying. Whatever offsets it applies are made to the
        ' loaded file's items while they are still in that file.
        ApplyVectorOffsets()

        ' Each type is copied only when its own checkbox is ticked. Controller streams are
        ' governed by chkCopyNodes.
        If chkCopyNodes.Checked Then
            Me.CopyGenericItems(Of TransytResults.ControllerStreamContainer, ControllerStream)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.ControllerStreams, _transytDataFile.TransytData.Network.ControllerStreams.ControllerStreams)
        End If
        If chkCopyTrafficnodes.Checked Then
            Me.CopyGenericItems(Of TransytResults.TrafficNodeCopier, TrafficNode)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.TrafficNodes, _transytDataFile.TransytData.Network.TrafficNodes.TrafficNodes)
        End If
        If chkCopyLinks.Checked Then
            Me.CopyGenericItems(Of TransytResults.LinkCollection, Link)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.Links, _transytDataFile.TransytData.Network.Links.Links)
        End If
        If chkCopyRoutes.Checked Then
            Me.CopyGenericItems(Of TransytResults.NetworkCollections, TRANSYTDataModel.TRANSYTData.Collection)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.Collections, _transytDataFile.TransytData.Network.Collections.Collections)
        End If
        If chkCopyArms.Checked Then
            Me.CopyGenericItems(Of TransytResults.Approach, Arm)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.Arms, _transytDataFile.TransytData.Network.Arms.Arms)
        End If
        If chkCopyTjunctions.Checked Then
            Me.CopyGenericItems(Of TransytResults.JunctionCollection, TJunction)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.Priority.TJunctions, _transytDataFile.TransytData.Network.Priority.TJunctions.TJunctions)
        End If
        If chkCopyRoundabouts.Checked Then
            Me.CopyGenericItems(Of TransytResults.RoundaboutCopier, Roundabout)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.Priority.Roundabouts, _transytDataFile.TransytData.Network.Priority.Roundabouts.Roundabouts)
        End If
        If chkCopyCrossroads.Checked Then
            Me.CopyGenericItems(Of TransytResults.CrossRoadCopier, CrossRoad)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.Priority.CrossRoads, _transytDataFile.TransytData.Network.Priority.CrossRoads.CrossRoads)
        End If
        If chkCopyOdmatrices.Checked Then
            Me.CopyGenericItems(Of TransytResults.NetworkOdMatrices, ODMatrix)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.ODMatrices, _transytDataFile.TransytData.Network.ODMatrices.ODMatrixs)
        End If
        If chkCopyWamatrices.Checked Then
            Me.CopyGenericItems(Of TransytResults.NetworkAssignmentMatrices, AssignmentMatrix)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.AssignmentMatrices, _transytDataFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs)
        End If
        ' Crossings and their connectors share one checkbox. Connectors are copied only alongside
        ' the crossings they reference.
        If chkCopyCrossings.Checked Then
            Me.CopyGenericItems(Of TransytResults.NetworkPedestrianCrossings, PedestrianCrossing)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.PedestrianCrossings, _transytDataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings)
        End If
        If chkCopyCrossings.Checked Then
            Me.CopyGenericItems(Of TransytResults.CrossingContainer, PedestrianCrossingConnector)(dataFileTransyt, _transytDataFile, dataFileTransyt.TransytData.Network.PedestrianCrossingConnectors, _transytDataFile.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors)
        End If

        ' Runs once all selected types have been copied into the current file. After that, the
        ' file is refreshed, the user is told, and the form closes.
        MergeOptimisationOrder()
        dataFile.RaiseRefresh(True, Me)
        MsgBox(Localisation.Translator.Translate("Networks merged successfully."), MsgBoxStyle.Information)
        Me.Close()
    End Sub

End Class
End Namespace
