' Navigation handlers for the traffic stream form. Link clicks and buttons take the stream held in
' _primaryStreamData and pick a related node: a section of its result for the current time
' segment, its owning arm, or an OD matrix whose paths name it. Each handler makes that node the
' active selection in dataFile.SelectedItems, then opens an editor for it. SelectTabForObject
' works the other way round, mapping a model object's type to the tab that shows it. Every handler
' returns quietly when no stream node is loaded.
Namespace TRANSYT_GUI.Forms.DataEntry
Partial Friend Class frmTrafficStreamData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

#Region "Links"
    'Journey Times
    Private Sub OnJourneyTimesLinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkJourneyTimes.LinkClicked
        If Not _primaryStreamData Is Nothing Then
            If Not _primaryStreamData.DataNode Is Nothing Then
                Dim stream As TRANSYTDataModel.TRANSYTData.TrafficStream = CType(_primaryStreamData.DataNode, TRANSYTDataModel.TRANSYTData.TrafficStream)
                ' The result is looked up for the time segment current at click time, so the user
                ' sees that segment's journey times. The selection must be set first, because
                ' OpenItem is passed SelectedItems.FirstElement rather than the node itself.
                dataFile.SelectedItems.SetActiveDataNode(Me, stream.GetResultAt(Me.dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).JourneyTimes)
                App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, App.Common.AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End If
    End Sub

    'Flare
    Private Sub OnFlareLinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFlare.LinkClicked
        If Not _primaryStreamData Is Nothing Then
            If Not _primaryStreamData.DataNode Is Nothing Then
                Dim stream As TRANSYTDataModel.TRANSYTData.TrafficStream = CType(_primaryStreamData.DataNode, TRANSYTDataModel.TRANSYTData.TrafficStream)
                ' Same two steps as the journey-times link, targeting the Flare section of the
                ' current segment's result.
                dataFile.SelectedItems.SetActiveDataNode(Me, stream.GetResultAt(Me.dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Flare)
                App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, App.Common.AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End If
    End Sub
    'Advanced
    Private Sub OnAdvancedLinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAdvanced.LinkClicked
        If Not _primaryStreamData Is Nothing Then
            If Not _primaryStreamData.DataNode Is Nothing Then
                Dim stream As TRANSYTDataModel.TRANSYTData.TrafficStream = CType(_primaryStreamData.DataNode, TRANSYTDataModel.TRANSYTData.TrafficStream)
                ' Same two steps, targeting the Advanced section of the current segment's result.
                dataFile.SelectedItems.SetActiveDataNode(Me, stream.GetResultAt(Me.dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Advanced)
                App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, App.Common.AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End If
    End Sub

#End Region

    Public Sub SelectTabForObject(ByVal item As Core.IModelObject, ByVal node As Core.IXmlTextSerializable)
        ' Branches are tested top to bottom and the first match wins. For some types an inner tab
        ' control is also switched. Any type not listed falls back to the traffic stream tab. The
        ' checks use Or, so every TypeOf in a branch is evaluated.
        If TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamSources _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesEntry _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource Then
            tabControlMain.SelectedTab = tabFlows
            tabControlFlows.SelectedTab = Me.tabFlowsUpstream
        ElseIf TypeOf item Is TransytResults.LaneCollection _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane Then
            tabControlMain.SelectedTab = tabTrafficstream
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamSignals Then
            tabControlMain.SelectedTab = tabSignals
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamModelling _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamModellingAdvanced Then
            tabControlMain.SelectedTab = tabModelling
            tabControlModelling.SelectedTab = tabNormalbusesnormal
        ElseIf TypeOf item Is TransytResults.FlowSummary Then
            ' Unlike the source types above, a flow summary leaves whichever flows sub-tab was
            ' already showing.
            tabControlMain.SelectedTab = tabFlows
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.Normal _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.NormalPerPath _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.NormalAdvanced Then
            tabControlMain.SelectedTab = tabNormal
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.Buses _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.BusesPerPath Then
            tabControlMain.SelectedTab = tabBus
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.Trams _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.TramsPerPath Then
            tabControlMain.SelectedTab = tabTram
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData Then
            tabControlMain.SelectedTab = tabGiveway
            tabControlGivewayData.SelectedTab = tabGivewaySomething
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.AllMovementsConflict _
            Or TypeOf item Is TRANSYTDataModel.TRANSYTData.MovementConflict Then
            tabControlMain.SelectedTab = tabGiveway
            tabControlGivewayData.SelectedTab = tabGivewayConflicts
        ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.TrafficStreamResults _
            Or TypeOf item Is TransytResults.TrafficStreamVehicleSummary Then
            tabControlMain.SelectedTab = Me.tabResults
        Else
            Me.tabControlMain.SelectedTab = Me.tabTrafficstream
        End If
    End Sub

    ''' <summary>
    ''' Does nothing, so a selection reset leaves the form's tabs as they were.
    ''' </summary>
    Public Sub OnSelectionReset(ByVal item As Core.IXmlTextSerializable)
    End Sub

    'Flow allocations Tool
    Private Sub OpenOdMatrixEditor(sender As System.Object, e As System.EventArgs) Handles cmdFlowAllocationTool.Click
        If Not _primaryStreamData Is Nothing Then
            If Not _primaryStreamData.DataNode Is Nothing Then
                Dim stream As TRANSYTDataModel.TRANSYTData.TrafficStream = CType(_primaryStreamData.DataNode, TRANSYTDataModel.TRANSYTData.TrafficStream)

                ' Nothing comes back when no OD matrix path names this stream. The selection is
                ' then left unchanged, but the OD matrix form below is still opened.
                Dim odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix = FindOdMatrixForStream(stream)

                If Not odmatrix Is Nothing Then
                    dataFile.SelectedItems.SetActiveDataNode(Me, odmatrix)
                End If

                ' Loaded through the framework's MDI child loader against this form's data file.
                Dim _trafficStreamFlows As TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData = _
                    CType(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(Me.dataFile, GetType(TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData), False, True, True), TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)
            End If
        End If
    End Sub

    Private Function FindOdMatrixForStream(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As TRANSYTDataModel.TRANSYTData.ODMatrix
        ' Matching is by the stream's DisplayID text, trimmed and lower-cased on both sides. For
        ' example, a path entry " TS3" matches a stream shown as "ts3".
        Dim trafficStreamName As String = trafficStream.DisplayID.ToString()

        ' Matrices, then their paths, then each path's CSV items are scanned in collection order.
        ' The first matrix with any matching item is returned, even if later matrices also contain
        ' the stream.
        For Each odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix In Me.dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
            For Each path As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath In odmatrix.Paths.Paths
                For Each trafficStreamNameInodMatrix As String In path.PathItems.ValueCsv
                    If trafficStreamNameInodMatrix.Trim().ToLower() = trafficStreamName.Trim().ToLower() Then
                        Return odmatrix
                    End If
                Next
            Next
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Always True, so the data outline can follow this form's selection.
    ''' </summary>
    Public Overrides ReadOnly Property CanSyncDataOutline() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property PadLocked() As Boolean
        Get
            ' Reflects the live state of the form's padlock control, so the lock can change while
            ' the form is open.
            Return padlockTrafficStream.Locked
        End Get
    End Property

    Private Sub OpenArmEditor(sender As System.Object, e As System.EventArgs) Handles btnArm.Click
        If _primaryStreamData Is Nothing OrElse _primaryStreamData.DataNode Is Nothing Then
            Return
        End If
        ' The arm is reached two Parent steps above the stream and assigned to an Arm variable.
        Dim arm As TRANSYTDataModel.TRANSYTData.Arm = CType(_primaryStreamData.DataNode, TRANSYTDataModel.TRANSYTData.TrafficStream).Parent.Parent
        Me.dataFile.SelectedItems.SetActiveDataNode(Me, arm)
        ' Unlike the link handlers, which use the default editor setting, this always asks for the
        ' data editor rather than a grid.
        App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

End Class
End Namespace
