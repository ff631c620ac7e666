' Keeps the main window's toolbar in step with the current file: it fills the analysis set, demand
' set and time segment drop-downs from the file's data, and applies the user's choice back to the
' file's managers before raising a refresh. The Refresh methods build (label, tag, colour) tuples
' and pass them to PopulateDropDown, which rebuilds the items only when they differ and then
' selects the entry whose tag equals the manager's current value. The selection handlers read that
' tag back and call the matching manager, using a form-level flag so that changes made during the
' refresh do not re-enter them. Other handlers open or swap the MDI child windows and dialogs, and
' ButtonGroupRenderer paints chosen toolbar buttons with their own back colour.
Imports FrameworkGui.Forms.DataGrid
Imports Framework.DataFileNS
Imports Localisation
Imports App.Base
Imports DataEditorFields
Imports App.Common
Imports DataTypes
Imports Utilities
Imports App.Managers
Imports App.FileManagement
Imports FrameworkGui.Controls
Imports Framework.FrameworkData
Imports PadlockControls
Imports ActiveDataNavigation

Namespace FrameworkGui.Forms
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every command is disabled first, so with no active MDI child they all stay off. Each one is
    ''' re-enabled only when a file is open and the active child reports the matching capability.
    ''' </summary>
    Private Sub UpdateCommandStates()
        cmdPrint.Enabled = False
        mnuPrint.Enabled = False
        mnuCopyPasteall.Enabled = False
        cmdPrintPreview.Enabled = False
        mnuPrintPreview.Enabled = False
        cmdCopy.Enabled = False
        mnuCopy.Enabled = False
        cmdPaste.Enabled = False
        mnuPaste.Enabled = False

        If Me.ActiveMdiChild IsNot Nothing Then
            ' Implicit conversion: the active MDI child must derive from frmTemplateMDIChild, or
            ' this line throws.
            Dim frmChild As frmTemplateMDIChild = Me.ActiveMdiChild
            Dim CanHandleContent As Boolean = (Me.CurrentFile IsNot Nothing)

            cmdPrint.Enabled = (CanHandleContent And frmChild.CanPrint)
            mnuPrint.Enabled = (CanHandleContent And frmChild.CanPrint)
            cmdPrintPreview.Enabled = (CanHandleContent And frmChild.CanPrintPreview)
            mnuPrintPreview.Enabled = (CanHandleContent And frmChild.CanPrintPreview)
            cmdCopy.Enabled = (CanHandleContent And frmChild.CanCopy)
            mnuCopy.Enabled = (CanHandleContent And frmChild.CanCopy)
            cmdPaste.Enabled = (CanHandleContent And frmChild.CanPaste)
            mnuPaste.Enabled = (CanHandleContent And frmChild.CanPaste)
            mnuCopyPasteall.Enabled = (CanHandleContent And frmChild.CanCopyAllDemandSets)
        End If
    End Sub

    Private Sub OnAnalysisSetSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlAnalysisSets.SelectedIndexChanged
        ' The flag doubles as a re-entry guard. It is set below while the new set is applied, so
        ' any SelectedIndexChanged raised during that refresh returns here.
        If Me.IsInitialized Then
            Exit Sub
        End If

        If (Me._currentFile Is Nothing) Then
            Exit Sub
        End If

        ' Focus is read before the selection is applied and used only after it, to decide whether
        ' the selected items should follow the drop-down.
        Dim wasFocused As Boolean = ctlAnalysisSets.Focused

        Me.IsInitialized = True
        Dim tsi As ToolStripMenuItem = CType(Me.ctlAnalysisSets.SelectedItem, ToolStripMenuItem)
        If tsi IsNot Nothing AndAlso tsi.Tag IsNot Nothing Then
            Dim ds As IFrameworkAnalysisSet = CType(tsi.Tag, IFrameworkAnalysisSet)
            ' Sets are compared by Index value, so picking the set that is already current does no
            ' work and raises no refresh.
            If Not ds.Index.Value = Me._currentFile.AnalysisSetManager.CurrentDataSet.Index.Value Then
                Me._currentFile.AnalysisSetManager.SelectAnalysisSet(ds, False, False)
                Me._currentFile.RaiseRefresh(True, Me)
            End If
        End If
        Me.IsInitialized = False

        ' This only runs when the user was working in the drop-down and the file's first selected
        ' item is an AnalysisSet node. That node is then replaced by the new current set.
        If wasFocused AndAlso (Me._currentFile.SelectedItems.FirstElement IsNot Nothing) AndAlso Me._currentFile.SelectedItems.FirstElement.DataNode.Schema.Name = "AnalysisSet" Then
            'This is very inefficient, but we don';t have a better way to force the selected items to be reset
            Me._currentFile.SelectedItems.SetActiveDataNode(Me, Me._currentFile.AnalysisSetManager.CurrentDataSet)
        End If
    End Sub

    ''' <summary>
    ''' With no file open the list is empty, so PopulateDropDown clears and disables the control.
    ''' </summary>
    Public Sub RefreshAnalysisSetList()
        ' Skipped while the form is being disposed or the combo is already gone, since the control
        ' cannot be filled.
        If (Me.Disposing Or ctlAnalysisSets.IsDisposed) Then
            Exit Sub
        End If

        Dim entries As New List(Of Tuple(Of String, Object, ColourDataItem))
        Dim current As Object = Nothing
        If Me._currentFile IsNot Nothing Then

            ' Each entry's label is the heading from the presentation rules, its tag is the set
            ' itself and its colour is the set's colour. The tag is later matched against
            ' CurrentDataSet to choose the selected row.
            Dim analysissets = DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkAnalysisSet)(Me._currentFile.Data.AnalysisSets.AnalysisSet, Nothing)
            For Each ds As IFrameworkAnalysisSet In analysissets
                Dim description As String = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me._currentFile, ds).Heading
                entries.Add(New Tuple(Of String, Object, ColourDataItem)(description, ds, ds.Colour))
            Next

            current = Me._currentFile.AnalysisSetManager.CurrentDataSet
        End If

        ' Coloured entries are shown only for files that allow saving, which matches the colour
        ' test inside PopulateDropDown.
        ctlAnalysisSets.UseColourForDropDown = Me._currentFile IsNot Nothing AndAlso Me._currentFile.AllowsSaving()
        PopulateDropDown(entries, ctlAnalysisSets, current)
    End Sub

    ''' <summary>
    ''' Same as RefreshAnalysisSetList, but it reads the demand sets and DemandSetManager.
    ''' </summary>
    Public Sub RefreshDemandSetList()
        If (Me.Disposing Or ctlDemandSets.IsDisposed) Then
            Exit Sub
        End If

        Dim entries As New List(Of Tuple(Of String, Object, ColourDataItem))
        Dim current As Object = Nothing
        If Me._currentFile IsNot Nothing Then

            Dim demandSets = DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkDemandSet)(Me._currentFile.Data.DemandSets.DemandSet, Nothing)
            For Each ds As IFrameworkDemandSet In demandSets
                Dim description As String = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me._currentFile, ds).Heading
                entries.Add(New Tuple(Of String, Object, ColourDataItem)(description, ds, ds.Colour))
            Next

            current = Me._currentFile.DemandSetManager.CurrentDataSet
        End If

        ctlDemandSets.UseColourForDropDown = Me._currentFile IsNot Nothing AndAlso Me._currentFile.AllowsSaving()
        PopulateDropDown(entries, ctlDemandSets, current)
    End Sub

    Private Sub OnDemandSetSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlDemandSets.SelectedIndexChanged
        ' Same re-entry pattern as OnAnalysisSetSelected, except that the guard here is
        ' IsAutorunEnabled.
        If Me.IsAutorunEnabled Then
            Exit Sub
        End If

        If (Me._currentFile Is Nothing) Then
            Exit Sub
        End If

        Dim wasFocused As Boolean = ctlDemandSets.Focused

        Me.IsAutorunEnabled = True
        Dim tsi As ToolStripMenuItem = CType(Me.ctlDemandSets.SelectedItem, ToolStripMenuItem)
        If tsi IsNot Nothing AndAlso tsi.Tag IsNot Nothing Then
            Dim ds As IFrameworkDemandSet = CType(tsi.Tag, IFrameworkDemandSet)
            If Not ds.Index.Value = Me._currentFile.DemandSetManager.CurrentDataSet.Index.Value Then
                Me._currentFile.DemandSetManager.SelectDemandSet(ds, False, False)
                Me._currentFile.RaiseRefresh(True, Me)
            End If
        End If
        Me.IsAutorunEnabled = False

        If wasFocused AndAlso (Me._currentFile.SelectedItems.FirstElement IsNot Nothing) AndAlso Me._currentFile.SelectedItems.FirstElement.DataNode.Schema.Name = "DemandSet" Then
            'This is very inefficient, but we don';t have a better way to force the selected items to be reset
            Me._currentFile.SelectedItems.SetActiveDataNode(Me, Me._currentFile.DemandSetManager.CurrentDataSet)
        End If
    End Sub

    ''' <summary>
    ''' The existing items are kept when the count, text, tag and colour all still match, so
    ''' repeated refreshes leave the drop-down untouched. The selection is the last item whose tag
    ''' equals selectedValue, and it falls back to index 0.
    ''' </summary>
    Public Sub PopulateDropDown(ByVal list As List(Of Tuple(Of String, Object, ColourDataItem)), ByVal ctl As ColourComboBox, ByVal selectedValue As Object)
        'Given a list of object tags and string names, populate the toolbar control (overwriting its contents) with the
        'toolstrip entries

        'Check for special values, null list and/or single nothing entry, in which case we disable the control
        If list.Count = 0 Then
            ' An empty list clears the control and disables it, and nothing is measured or
            ' selected.
            ctl.Items.Clear()
            ctl.Enabled = False
            Exit Sub
        End If

        ' BeginUpdate here is paired with EndUpdate further down, so the clear, add and select
        ' steps are painted only once.
        ctl.BeginUpdate()

        Dim mustRegenerateItems As Boolean = False
        ' A change in count forces a rebuild. Otherwise entries are compared by position, and any
        ' difference in text or tag sets the flag.
        If list.Count <> ctl.Items.Count Then
            mustRegenerateItems = True
        Else
            Dim i As Integer = 0
            For Each item In list
                Dim tsi As ToolStripMenuItem = CType(ctl.Items.Item(i), ToolStripMenuItem)
                If Not item.Item1.Equals(tsi.Text) Then mustRegenerateItems = True
                If Not item.Item2.Equals(tsi.Tag) Then mustRegenerateItems = True
                ' An entry without a colour is never compared, so a missing colour on its own does
                ' not force a rebuild.
                If item.Item3 IsNot Nothing AndAlso Not item.Item3.Equals(tsi.ForeColor) Then mustRegenerateItems = True
                i += 1
            Next
        End If

        If mustRegenerateItems Then
            ' Old items are disposed before the collection is cleared, because the clear only
            ' removes them.
            For Each tsi As ToolStripMenuItem In ctl.Items
                tsi.Dispose()
            Next
            ctl.Items.Clear()

            For Each item In list
                Dim tsi As New ToolStripMenuItem(item.Item1)
                ' A colour is applied only when the entry has one and the current file allows
                ' saving. Every other entry takes the combo's own ForeColor.
                If item.Item3 IsNot Nothing AndAlso Me._currentFile.AllowsSaving() Then
                    tsi.ForeColor = item.Item3.Value.GetColor
                Else
                    tsi.ForeColor = ctl.ForeColor
                End If
                ctl.Items.Add(tsi)
                ' The tag carries the underlying object; the selection loop below and the
                ' selection handlers read it back.
                tsi.Tag = item.Item2
            Next
        End If

        If list.Count > 0 Then
            ctl.Enabled = True
            ' For example, with three entries whose tags are A, B and C and a selectedValue of B,
            ' index becomes 1. If no tag matches, index stays 0, so the first entry is selected.
            Dim index As Integer = 0 ' Not -1, since we can;t not have a selection
            Dim check As Integer = 0
            For Each entry In list
                Dim tsi As ToolStripMenuItem = CType(ctl.Items.Item(check), ToolStripMenuItem)

                If tsi.Tag.Equals(selectedValue) Then
                    index = check
                End If

                check += 1
            Next

            ' SelectedIndex is assigned only when it differs, so an unchanged selection is not set
            ' again.
            If Not ctl.SelectedIndex = index Then
                ctl.SelectedIndex = index
            End If
        Else
            ctl.Enabled = False
        End If

        ctl.EndUpdate()

        ' The combo's text is copied from the selected item so that the box shows the same label
        ' as the list.
        If ctl.SelectedItem IsNot Nothing Then
            ctl.Text = CType(ctl.SelectedItem, ToolStripMenuItem).Text
        End If

        ' The drop-down width is the widest measured item text, at least 10 pixels, plus 10
        ' percent. For example, a widest label of 150 pixels gives 165.
        Dim max As Integer = 10 '10 => default "-" magnitude
        For Each item In ctl.Items
            Dim textSpace As Integer = TextRenderer.MeasureText(item.ToString(), ctl.Font).Width
            If textSpace > max Then max = textSpace
        Next
        ctl.DropDownWidth = max * 1.1
    End Sub

    ''' <summary>
    ''' Like PopulateDropDown, but for split-button menu items. The marker text
    ''' {TOOLSTRIP-SEPARATOR} produces a separator, and nothing is selected or disabled here.
    ''' </summary>
    Public Sub PopulateSplitButtonItems(ByVal list As List(Of Tuple(Of String, Object)), ByVal ctl As System.Windows.Forms.ToolStripSplitButton, ByVal selectedValue As Object)
        'Given a list of object tags and string names, populate the toolbar control
        '(overwriting its contents) with the
        'toolstrip entries

        Dim mustRegenerateItems As Boolean = False
        If list.Count <> ctl.DropDownItems.Count Then
            mustRegenerateItems = True
        Else
            Dim i As Integer = 0
            For Each item In list
                ' A separator entry matches only an existing ToolStripSeparator at the same
                ' position. Any other entry needs a ToolStripMenuItem with the same text and tag.
                If item.Item1 = "{TOOLSTRIP-SEPARATOR}" Then
                    If Not TypeOf ctl.DropDownItems(i) Is System.Windows.Forms.ToolStripSeparator Then mustRegenerateItems = True
                Else
                    If Not TypeOf ctl.DropDownItems(i) Is ToolStripMenuItem Then
                        mustRegenerateItems = True
                    Else
                        Dim tsi As ToolStripMenuItem = CType(ctl.DropDownItems(i), ToolStripMenuItem)
                        If Not item.Item1.Equals(tsi.Text) Then mustRegenerateItems = True
                        If Not item.Item2.Equals(tsi.Tag) Then mustRegenerateItems = True
                    End If
                End If
                i += 1
            Next
        End If

        If mustRegenerateItems Then
            ' In this method old items are removed without being disposed.
            ctl.DropDownItems.Clear()

            For Each item In list
                If item.Item1 = "{TOOLSTRIP-SEPARATOR}" Then
                    ctl.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
                Else
                    Dim tsi As New ToolStripMenuItem(item.Item1)
                    ' Every rebuilt menu item gets Tahoma 8 regardless of the button's own font.
                    tsi.Font = New Font("Tahoma", 8)
                    ctl.DropDownItems.Add(tsi)
                    tsi.Tag = item.Item2
                End If
            Next
        End If
    End Sub

    Public Sub RefreshTimeSegmentList()
        If (Me.Disposing Or ctlTimeSegments.IsDisposed) Then
            Exit Sub
        End If

        Dim entries As New List(Of Tuple(Of String, Object, ColourDataItem))
        Dim current As Object = Nothing
        If Me._currentFile IsNot Nothing Then
            ' The current segment is an Integer, and the tags below are the Integer indexes. This
            ' lets PopulateDropDown match them by value.
            current = Me._currentFile.TimeSegmentManager.CurrentTimeSegment
            ' The loop includes NumberOfTimeSegments itself. Only indexes for which ShouldShowSegment
            ' returns True are listed.
            For i As Integer = 0 To Me._currentFile.TimeSegmentManager.NumberOfTimeSegments
                If Me._currentFile.TimeSegmentManager.ShouldShowSegment(i) Then
                    ' The label is the translated "Time Segment ({0})" pattern, filled with the
                    ' manager's formatting of that index.
                    Dim name As String = String.Format(Translator.Translate("Time Segment ({0})"), Me._currentFile.TimeSegmentManager.FormatTimeSegment(i, False))
                    entries.Add(New Tuple(Of String, Object, ColourDataItem)(name, i, Nothing))
                End If
            Next
        End If

        ' Time segment entries carry no colour, so every item takes the combo's ForeColor.
        ctlTimeSegments.UseColourForDropDown = False
        PopulateDropDown(entries, ctlTimeSegments, current)
    End Sub

    ''' <summary>
    ''' Unlike the set handlers, this one has no re-entry flag. It depends only on the index
    ''' comparison to skip redundant changes.
    ''' </summary>
    Private Sub OnTimeSegmentSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlTimeSegments.SelectedIndexChanged
        If Me._currentFile Is Nothing Then
            Exit Sub
        End If
        Dim tsi As ToolStripMenuItem = CType(Me.ctlTimeSegments.SelectedItem, ToolStripMenuItem)
        If tsi IsNot Nothing AndAlso tsi.Tag IsNot Nothing Then
            ' The tag is the boxed segment index stored by RefreshTimeSegmentList and is converted
            ' back to Integer here.
            Dim aaa As Integer = tsi.Tag
            If Not aaa = Me._currentFile.TimeSegmentManager.CurrentTimeSegment Then
                Me._currentFile.TimeSegmentManager.SetCurrentTimeSegment(aaa)
                Me._currentFile.RaiseRefresh(True, Me)
            End If
        End If
    End Sub

    Private Sub ShowAboutBox(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        ' The dialog is modal and is disposed once it closes.
        Dim frmAbout As frmAboutBox = UtilityRegistry.UtilFormDisplayer.CreateAboutBox()
        frmAbout.ShowDialog()
        frmAbout.Dispose()
    End Sub

    Private Sub OpenWindowManager(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCloseAll.Click
        ' This handler requires an open file and throws if there is none. Otherwise it calls
        ' CloseWindowsOfType on that file's window manager, passing Nothing.
        If Me.CurrentFile Is Nothing Then Throw New Exception("No current file")
        AppManagers.WindowManagerManager.GetWindowManager(CurrentFile).CloseWindowsOfType(Nothing)
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UpdateFileState()
    End Sub

    Private Sub OpenTaskList(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTaskList.Click
        frmTemplateMDIChild.OpenOrActivate(Me.CurrentFile, GetType(frmTaskList))
    End Sub

    ''' <summary>
    ''' A left click opens the data editor. A right click replaces an open data grid with an editor
    ''' placed at the grid's location, then closes the grid.
    ''' </summary>
    Private Sub OnDataGridButtonMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdDataEditor.MouseUp
        'Left mouse button - push button
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            frmTemplateMDIChild.LoadForm(Me.CurrentFile, GetType(frmDataEditor), True, True, True)
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim frmDataGrid As frmDataGrid = TryCast(Me.ActiveMdiChild, frmDataGrid)
            ' The active child is tried first, then any data grid open for the current file. If
            ' there is neither, the right click does nothing.
            If frmDataGrid Is Nothing Then frmDataGrid = CType(frmTemplateMDIChild.FindOpenForm(Me.CurrentFile, GetType(frmDataGrid)), frmDataGrid)
            If frmDataGrid Is Nothing Then
                Exit Sub
            End If
            Dim frmEditor As frmDataEditor = CType(frmTemplateMDIChild.LoadForm(Me.CurrentFile, GetType(frmDataEditor), True, True, True), frmDataEditor)
            frmEditor.Location = frmDataGrid.Location
            ' The padlock state is carried over unless the grid is Frozen, in which case the
            ' editor keeps its own state.
            If Not frmDataGrid.Padlock.State = PadlockMultiStateControl.LockState.Frozen Then
                frmEditor.Padlock.State = frmDataGrid.Padlock.State
            End If

            'Attempt to match actual currently selected items
            Dim ds As ActiveElement = frmDataGrid._dataGrid.CurrentItemSet.ActiveDataItems.FirstOrDefault
            If Not ds Is Nothing Then
                Dim firstSelected As ActiveElement = Me.CurrentFile.SelectedItems.ActiveDataItems.FirstOrDefault
                ' The file's first selected item is preferred over the grid's first active item,
                ' but only when both nodes are of the same runtime type.
                If firstSelected IsNot Nothing AndAlso firstSelected.DataNode.GetType Is ds.DataNode.GetType Then
                    ds = firstSelected
                End If
                frmEditor.SetCurrentItem(ds)
            End If

            frmDataGrid.Close()
        End If
    End Sub

    Private Sub OnDataGridDropDownMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdDataGrid.MouseUp
        ' Clicks on the drop-down arrow are ignored here, so they only open the menu.
        If cmdDataGrid.DropDownButtonBounds.Contains(e.Location) Then
            Exit Sub
        End If

        'Left mouse button - push button
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            frmTemplateMDIChild.LoadForm(Me.CurrentFile, GetType(frmDataGrid), True, True, True)
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim frmDataEditor As frmDataEditor = TryCast(Me.ActiveMdiChild, frmDataEditor)
            If frmDataEditor Is Nothing Then frmDataEditor = CType(frmTemplateMDIChild.FindOpenForm(Me.CurrentFile, GetType(frmDataEditor)), frmDataEditor)
            If frmDataEditor Is Nothing Then
                Exit Sub
            End If
            Dim frmDataGrid As frmDataGrid = CType(frmTemplateMDIChild.LoadForm(Me.CurrentFile, GetType(frmDataGrid), True, True, True), frmDataGrid)
            frmDataGrid.Location = frmDataEditor.Location

            'Attempt to match actual currently selected items
            If Not frmDataEditor.Padlock.State = PadlockMultiStateControl.LockState.Unlocked Then
                frmDataGrid.ShowItemsOfType(frmDataEditor.CurrentSelectedItem.DataNode.Schema.Lookup, PadlockMultiStateControl.LockState.OnType)
            End If

            frmDataEditor.Close()
        End If
    End Sub

    Private Sub OpenDataOutline(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDataOutline.Click
        frmTemplateMDIChild.OpenOrActivate(Me.CurrentFile, GetType(frmDataOutline))
    End Sub

    Private Sub OpenUserPreferences(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPreferences.Click
        ' The preferences dialog is modal. When it closes, the file refresh and RefreshAllState
        ' run whether or not anything was changed.
        Dim frm As New frmUserPreferences
        frm.ShowDialog()
        frm.Dispose()

        If Me._currentFile IsNot Nothing Then
            Me._currentFile.RaiseRefresh(True, Me)
        End If

        Me.RefreshAllState()
    End Sub

    Private Sub OpenDataFieldFinder(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelpDataFieldFinder.Click
        ' An existing finder window held by the current file's window manager is reused; a new one
        ' is created only when none is found. Either way it is shown modelessly.
        Dim frmDFF As frmDataFieldFinder = CType(AppManagers.WindowManagerManager.GetWindowManager(Me._currentFile).FindWindow(GetType(frmDataFieldFinder)), frmDataFieldFinder)
        If frmDFF Is Nothing Then
            frmDFF = New frmDataFieldFinder(Me._currentFile)
        End If
        frmDFF.Show()
    End Sub

    Private Sub OpenTranslator(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTranslator.Click
        ' The file comes from the file manager's CurrentFile, cast to DataFile, rather than from
        ' _currentFile.
        frmTemplateMDIChild.LoadForm(CType(Me._currentFileManager.CurrentFile, DataFile), GetType(FrameworkGui.Forms.frmTranslator), True, True, True)

    End Sub

    ''' <summary>
    ''' Raised whenever the docking host activates an MDI child. Toolbar state is refreshed first,
    ''' and then the status is reset.
    ''' </summary>
    Private Sub ResetStatus(ByVal sender As Object, ByVal e As EventArgs) Handles _dockingHost.MdiChildActivate
        Me.RefreshAllState()
        AppState.StatusManager.ResetStatus()
    End Sub

    Private Sub RunPendingUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAuditTrail.Click
        Me.HandleMenuRefresh()
    End Sub

    ''' <summary>
    ''' Paints the background of the listed buttons with each button's BackColor, then lets the
    ''' professional renderer draw on top. Buttons not in the list are rendered as usual.
    ''' </summary>
    Protected Class ButtonGroupRenderer
        Inherits ToolStripProfessionalRenderer
        Private _targetButtons As List(Of ToolStripButton)

        Public Sub New(ByVal targetButtonsIn As List(Of ToolStripButton))
            ' The list passed in is held by reference, so buttons added to it later are painted
            ' too.
            Me._targetButtons = targetButtonsIn
        End Sub

        Protected Overrides Sub OnRenderButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
            If TypeOf e.Item Is ToolStripButton AndAlso _targetButtons.Contains(CType(e.Item, ToolStripButton)) Then
                ' The rectangle covers the whole item from its own origin, because the Graphics
                ' here is in the item's coordinates.
                Dim rc As New Rectangle(Point.Empty, e.Item.Size)
                Using brush As New SolidBrush(CType(e.Item, ToolStripButton).BackColor)
                    e.Graphics.FillRectangle(brush, rc)
                End Using
            End If
            MyBase.OnRenderButtonBackground(e)
        End Sub
    End Class

#Region "Enums"
    ''' <summary>
    ''' The explicit values keep each member's number fixed even if the members are reordered.
    ''' </summary>
    Public Enum DisplayChoice
        FirstChoice = 0
        SecondChoice = 1
        ThirdChoice = 2
    End Enum
    ''' <summary>
    ''' Numbered 0 to 3 explicitly, for the same reason as DisplayChoice.
    ''' </summary>
    Protected Enum DisplayState
        FirstOption = 0
        SecondOption = 1
        ThirdOption = 2
        FourthOption = 3
    End Enum
#End Region
End Class
End Namespace
