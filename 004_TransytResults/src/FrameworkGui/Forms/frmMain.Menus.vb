' Connects the main form's menus, toolbar buttons and context menus to actions on the current data
' file. Most handlers open or find child forms through frmTemplateMDIChild, passing the current
' file so each form is tied to it. Two window-layout menus are rebuilt whenever the layout manager
' raises LayoutsChanged, and the string or WindowLayout tags set there are what the click handlers
' later match on. The IsRunning and IsUpdateInProgress properties double as right-button flags,
' carried from MouseDown to MouseUp on the set buttons to choose between opening an editor and
' showing a context menu. Several empty Overridable hooks let a derived form add behaviour.
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports FrameworkGui.DataFileNS
Imports FrameworkGui.Forms.DataGrid
Imports Localisation
Imports Core
Imports Utilities
Imports ItemEditors
Imports SchemaModel
Imports App.FileManagement
Imports App.Managers
Imports App.Serialization
Imports App.RunSets
Imports App.Base
Imports App.Common
Imports FrameworkGui.Controls
Imports OptimiserAnalysis
Imports DataEditorFields
Imports DataFileRules
Imports DataTypes

Namespace FrameworkGui.Forms
  Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " Windows Form Designer generated code "

#End Region

#Region " Menus and Toolstrips Support Methods "

    ''' <summary>
    ''' Both the menu entry and the toolbar button open the glossary form for the current file.
    ''' </summary>
    Private Sub OpenGlossaryClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGlossary.Click, cmdGlossary.Click
      frmTemplateMDIChild.LoadForm(Me._currentFile, GetType(frmGlossary), False, True, True)
    End Sub

    ''' <summary>
    ''' Moves the file's item selection back one step, as the call below shows.
    ''' </summary>
    Private Sub SelectAllItemsClick(sender As Object, e As System.EventArgs) Handles cmdPrev.Click
      Me._currentFile.SelectedItems.GoToPrevious()
    End Sub
    ''' <summary>
    ''' Moves the file's item selection forward one step.
    ''' </summary>
    Private Sub ClearSelectedItemsClick(sender As Object, e As System.EventArgs) Handles cmdNext.Click
      Me._currentFile.SelectedItems.GoToNext()
    End Sub
    ''' <summary>
    ''' Acts only when a file is open and its data outline form is already open; otherwise the click
    ''' does nothing.
    ''' </summary>
    Private Sub ExpandDataOutlineClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDown.Click
      If Me._currentFile IsNot Nothing Then
        ' FindOpenForm only looks for an existing outline for this file and does not create one,
        ' so Nothing is possible and is checked below.
        Dim currentDataOutline As frmDataOutline = CType(frmTemplateMDIChild.FindOpenForm(Me._currentFile, GetType(frmDataOutline)), frmDataOutline)
        If currentDataOutline IsNot Nothing Then
          currentDataOutline.SelectMoveDown()
        End If
      End If
    End Sub
    ''' <summary>
    ''' Mirror of the handler above, moving the outline selection up instead of down.
    ''' </summary>
    Private Sub CollapseDataOutlineClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUp.Click
      If Me._currentFile IsNot Nothing Then
        Dim currentDataOutline As frmDataOutline = CType(frmTemplateMDIChild.FindOpenForm(Me._currentFile, GetType(frmDataOutline)), frmDataOutline)
        If currentDataOutline IsNot Nothing Then
          currentDataOutline.SelectMoveUp()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Returns the analyser form for the current file; the flag picks between the two ways of
    ''' getting it.
    ''' </summary>
    Public Overridable Function OpenAnalyser(ByVal bActivateIfOpen As Boolean) As frmAnalyser
      ' True goes through LoadForm; False uses OpenOrActivate, which reuses an analyser already
      ' open for the file.
      If bActivateIfOpen Then
        Return CType(frmTemplateMDIChild.LoadForm(Me.CurrentFile, GetType(frmAnalyser), True, True, True), frmAnalyser)
      Else
        Return CType(frmTemplateMDIChild.OpenOrActivate(Me.CurrentFile, GetType(frmAnalyser)), frmAnalyser)
      End If
    End Function

#Region " Window layouts "

    ''' <summary>
    ''' Prompts for a name and stores the current window arrangement as a layout; also called from
    ''' WindowManagerItemClicked with a Nothing event argument.
    ''' </summary>
    Private Sub NewWindowLayoutClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddLayout.Click

      If Me._currentFile IsNot Nothing Then

        ' InputBox returns an empty string when the user cancels, so cancel and a blank name are
        ' handled alike below.
        Dim strLayoutName As String = InputBox(Translator.Translate("Enter new window layout name:"), Translator.Translate("Window Layout Name"), "")

        ' An empty name ends the command before anything is added.
        If strLayoutName.Length = 0 Then Return

        ' Any error from AddLayout, such as one about the chosen name, is shown to the user
        ' instead of propagating.
        Try
          AppManagers.WindowLayoutsManager.AddLayout(Me.CurrentFile, strLayoutName)
        Catch ex As Exception
          MsgBox(ex.Message)
        End Try

      End If

    End Sub

    Private Sub OpenWindowLayoutManagerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModifyLayouts.Click
      If Me.CurrentFile IsNot Nothing Then
        frmTemplateMDIChild.LoadForm(Me.CurrentFile, GetType(frmWindowLayoutManager), True, True, True)
      End If
    End Sub

    ''' <summary>
    ''' This has no Handles clause; RebuildWindowLayoutMenu attaches it to each layout entry it
    ''' creates under the Layouts menu.
    ''' </summary>
    Private Sub ApplyWindowLayoutClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

      If Me.CurrentFile IsNot Nothing Then

        ' The sender is assumed to be a menu item, which holds for every item
        ' RebuildWindowLayoutMenu wires to this handler.
        Dim targetMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        ' Only items whose Tag holds a WindowLayout can be applied; anything else is ignored.
        If TypeOf targetMenuItem.Tag Is WindowLayout = False Then Return

        Dim targetLayoutName As String = CType(targetMenuItem.Tag, WindowLayout).Name

        ' Errors while applying a layout are swallowed, so a failed apply leaves the windows as
        ' they were with no message.
        Try
          AppManagers.WindowLayoutsManager.ApplyLayout(Me.CurrentFile, targetLayoutName)
        Catch
        End Try

      End If

    End Sub

    ''' <summary>
    ''' Runs on each LayoutsChanged and rebuilds both places layouts appear: the Layouts menu and
    ''' the window-manager split button's drop-down.
    ''' </summary>
    Private Sub RebuildWindowLayoutMenu() Handles _layoutManager.LayoutsChanged

      Dim layoutsMenu As ToolStripMenuItem = Me.mnuLayouts
      Dim oldItems As New List(Of ToolStripItem)
      Dim mnuStore, mnuManager As ToolStripMenuItem

      ' Tagged items are gathered first because removing from DropDownItems inside this For Each
      ' would change the collection being enumerated.
      For Each item As ToolStripItem In layoutsMenu.DropDownItems
        If TypeOf item.Tag Is WindowLayout Then
          oldItems.Add(item)
        End If
      Next

      ' Only the WindowLayout-tagged entries are removed, so fixed entries in the menu, such as
      ' add and modify, stay in place.
      For Each oldItem As ToolStripMenuItem In oldItems
        layoutsMenu.DropDownItems.Remove(oldItem)
        ' Detaching the handler stops a removed item from still pointing at this form, and stops
        ' entries building up across rebuilds.
        RemoveHandler oldItem.Click, AddressOf ApplyWindowLayoutClick
      Next

      ' One entry per layout, tagged with the layout object that ApplyWindowLayoutClick reads
      ' back.
      For Each layout As WindowLayout In AppManagers.WindowLayoutsManager.Layouts
        Dim layoutItem As New ToolStripMenuItem()
        layoutItem.Text = layout.ToString
        layoutItem.Tag = layout
        AddHandler layoutItem.Click, AddressOf ApplyWindowLayoutClick
        layoutsMenu.DropDownItems.Add(layoutItem)
      Next

      ' The split-button drop-down is cleared completely, so its fixed entries are recreated on
      ' every rebuild.
      Me.cmdWindowManager.DropDown.Items.Clear()

      ' The tag strings "StoreCurrentWindowLayout" and "Manager" must match the comparisons in
      ' WindowManagerItemClicked, which handles clicks on this drop-down.
      mnuStore = New ToolStripMenuItem(Translator.Translate("Store current window layout..."))
      mnuStore.Tag = "StoreCurrentWindowLayout"
      mnuStore.Font = New Font("Tahoma", 8.0!)
      Me.cmdWindowManager.DropDown.Items.Add(mnuStore)

      mnuManager = New ToolStripMenuItem(Translator.Translate("Window layout manager..."))
      mnuManager.Tag = "Manager"
      mnuManager.Font = New Font("Tahoma", 8.0!)
      Me.cmdWindowManager.DropDown.Items.Add(mnuManager)

      ' The separator has no tag, so WindowManagerItemClicked exits early when it is clicked.
      Me.cmdWindowManager.DropDown.Items.Add(New ToolStripSeparator)

      ' These entries get no Click handler; WindowManagerItemClicked applies them through their
      ' WindowLayout tag.
      For Each windowLayout As WindowLayout In AppManagers.WindowLayoutsManager.Layouts

        Dim mnu As New ToolStripMenuItem(windowLayout.ToString)
        mnu.Tag = windowLayout
        mnu.Font = New Font("Tahoma", 8.0!)
        Me.cmdWindowManager.DropDown.Items.Add(mnu)

      Next

    End Sub

    ''' <summary>
    ''' The menu item's click only forwards to RefreshView, which a derived form may override.
    ''' </summary>
    Private Sub RefreshViewClick(sender As Object, e As EventArgs) Handles mnuRunHIDDEN.Click
      RefreshView()
    End Sub

    ''' <summary>
    ''' By default refreshing the view means running the current file again.
    ''' </summary>
    Public Overridable Sub RefreshView()
      RunCurrentFile()
    End Sub

#End Region

#End Region

#Region " Display Methods "

    ''' <summary>
    ''' IsRunning is true here only while a right-click is in progress (see AnalysisSetMouseDown),
    ''' so a right-click skips the editor and shows the context menu instead.
    ''' </summary>
    Private Sub EditAnalysisSetClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnalysisSet.Click
      If Not Me.IsRunning Then
        UtilityRegistry.UtilFormDisplayer.OpenItem(Me.CurrentFile, AppHost.SettingsFramework.DefaultEditor, Me.CurrentFile.AnalysisSetManager.CurrentDataSet, Nothing)
      End If
    End Sub

    ''' <summary>
    ''' Same pattern as the analysis set button, with IsUpdateInProgress as the right-click flag.
    ''' </summary>
    Private Sub EditDemandSetClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDemandSet.Click
      If Not Me.IsUpdateInProgress Then
        UtilityRegistry.UtilFormDisplayer.OpenItem(Me.CurrentFile, AppHost.SettingsFramework.DefaultEditor, Me.CurrentFile.DemandSetManager.CurrentDataSet, Nothing)
      End If
    End Sub

    ''' <summary>
    ''' Records whether the press was the right button; any other button sets the flag to False.
    ''' </summary>
    Private Sub DemandSetMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdDemandSet.MouseDown
      Me.IsUpdateInProgress = e.Button = MouseButtons.Right
    End Sub
    ''' <summary>
    ''' WinForms raises Click before MouseUp, so a right-click finds the flag still set in the Click
    ''' handler; here the menu is shown and the flag is cleared so the next left-click opens the
    ''' editor.
    ''' </summary>
    Private Sub DemandSetMouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDemandSet.MouseUp
      If Me.IsUpdateInProgress Then Me.ShowDemandSetMenu()
      Me.IsUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Same right-button flag as the demand set button, stored in IsRunning.
    ''' </summary>
    Private Sub AnalysisSetMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdAnalysisSet.MouseDown
      Me.IsRunning = e.Button = MouseButtons.Right
    End Sub
    ''' <summary>
    ''' Shows the analysis set menu after a right-click, then clears the flag for the next click.
    ''' </summary>
    Private Sub AnalysisSetMouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnalysisSet.MouseUp
      If Me.IsRunning Then Me.ShowAnalysisSetMenu()
      Me.IsRunning = False
    End Sub

    ''' <summary>
    ''' The time-segment button forwards to OnViewReset, which is empty here.
    ''' </summary>
    Private Sub ViewResetClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimeSegment.Click
      Me.OnViewReset()
    End Sub

    ''' <summary>
    ''' Empty hook for derived forms to react to the time-segment button.
    ''' </summary>
    Protected Overridable Sub OnViewReset()

    End Sub

#Region " ctlDataSet Event Handlers "

    ''' <summary>
    ''' Wired without Handles; the sender's Tag must hold an XPath string into the current file's
    ''' data.
    ''' </summary>
    Private Sub OpenNodeFromTagClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim xPath As String = CType(sender, ToolStripMenuItem).Tag.ToString()
      ' The node found by the XPath is passed on as is; ShowDataNodeInOutline returns quietly if
      ' it is Nothing.
      Dim ddmi As IModelObject = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(Me.CurrentFile.Data, xPath)
      ShowDataNode(ddmi)
    End Sub

    ''' <summary>
    ''' Public entry point that always uses SecondChoice, so the node is shown in the outline and
    ''' opened in the default editor.
    ''' </summary>
    Public Sub ShowDataNode(ddmi As IModelObject)
      ShowDataNodeInOutline(ddmi, DisplayChoice.SecondChoice)
    End Sub
    ''' <summary>
    ''' ThirdChoice only marks the node as the active data node and stops; any other choice makes
    ''' sure an outline exists and then opens the node in the default editor.
    ''' </summary>
    Protected Sub ShowDataNodeInOutline(ddmi As IModelObject, selectionType As DisplayChoice)
      ' The ThirdChoice branch runs before the Nothing check, so a Nothing node is still passed to
      ' SetActiveDataNode.
      If (selectionType = DisplayChoice.ThirdChoice) Then
        _currentFile.SelectedItems.SetActiveDataNode(Me, ddmi)
        Return
      End If
      ' No node means nothing to open, so the outline is left alone.
      If (ddmi Is Nothing) Then
        Return
      End If
      ' If no outline is open for this file, one is loaded; otherwise the existing one is reused.
      Dim outlineForm As frmTemplateMDIChild = frmTemplateMDIChild.FindOpenForm(_currentFile, GetType(frmDataOutline))
      If (outlineForm Is Nothing) Then
        frmTemplateMDIChild.LoadForm(_currentFile, GetType(frmDataOutline), False, True, True)
      Else
        ' The outline tree is collapsed only when the new node's schema lookup differs from that
        ' of the first selected item, so moving between items of the same kind keeps the tree
        ' expanded.
        If (Not _currentFile.SelectedItems.FirstElement Is Nothing) Then
          If (ddmi.Schema.Lookup <> _currentFile.SelectedItems.FirstElement.DataNode.Schema.Lookup) Then
            CType(outlineForm, frmDataOutline).tvMain.CollapseAll()
          End If
        End If
      End If
      ' The node is opened in the default editor whether or not the outline was just created.
      UtilityRegistry.UtilFormDisplayer.OpenItem(Me.CurrentFile, AppHost.SettingsFramework.DefaultEditor, ddmi, Nothing)
    End Sub

#End Region

#End Region

#Region " Main Form Events "

    ''' <summary>
    ''' Splits the width left beside the time-segment control between the two set controls, changing
    ''' only their width.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

      ' For example a 1000-pixel form with a 180-pixel time-segment control gives (1000 - 180 -
      ' 20) / 2.5 = 320 pixels for each set control.
      Dim newDSWidth As Int32 = CInt((Me.Width - ctlTimeSegments.Width - 20) / 2.5)

      ctlAnalysisSets.Size = New System.Drawing.Size(newDSWidth, ctlAnalysisSets.Height)
      ctlDemandSets.Size = New System.Drawing.Size(newDSWidth, ctlDemandSets.Height)

    End Sub

#End Region

    ''' <summary>
    ''' Asks which files to compare and, if the selection passes validation, shows a comparison
    ''' report in a report viewer tied to the master file.
    ''' </summary>
    Private Sub CompareFilesClick(sender As Object, e As EventArgs) Handles mnuCompareFiles.Click

      Dim compareFilesForm = New frmCompareFiles(Me.CurrentFileManager)
      ' A cancelled dialog or an empty selection disposes the dialog and ends the command without
      ' a report.
      If compareFilesForm.ShowDialog(Me) <> DialogResult.OK OrElse compareFilesForm.ChosenFiles.AllFiles.Count <= 0 Then
        compareFilesForm.Dispose()
        Exit Sub
      End If

      Dim filesPackage As ComparisonGroup = compareFilesForm.ChosenFiles
      Dim runFilesIfNotUptoDate = compareFilesForm.RunFilesIfNotUptoDate

      ' ValidateSelection decides whether the report is built at all; on failure the dialog is
      ' only disposed.
      If UtilityRegistry.UtilReport.ValidateSelection(filesPackage) Then

        ' The report's current shown file is reset to the master file before the viewer is loaded
        ' for that same file.
        UtilityRegistry.UtilReport.CurrentShownFileReset(filesPackage.MasterFile.DataFile)
        Dim frmReportViewer As frmReportViewer = CType(frmTemplateMDIChild.LoadForm(filesPackage.MasterFile.DataFile, GetType(frmReportViewer), False, True, True), frmReportViewer)
        frmReportViewer.ShowCompareReport(filesPackage, compareFilesForm.chkOnlyShowDifferences.Checked, runFilesIfNotUptoDate)
      End If

      compareFilesForm.Dispose()
    End Sub

    ''' <summary>
    ''' Clicking the status label only forwards to OnSettingsChanged, which is empty here.
    ''' </summary>
    Private Sub SettingsChangedClick(sender As Object, e As EventArgs) Handles statusLabelRightB.Click
      OnSettingsChanged()
    End Sub
    Protected Overridable Sub OnSettingsChanged()
    End Sub

    ''' <summary>
    ''' Both the menu entry and the toolbar button forward to OnNewsRefreshed, which is empty here.
    ''' </summary>
    Private Sub NewsRefreshClick(sender As Object, e As EventArgs) Handles mnuXYGraph.Click, cmdXyGraph.Click
      OnNewsRefreshed()
    End Sub
    Protected Overridable Sub OnNewsRefreshed()
    End Sub

#Region "News"

    ''' <summary>
    ''' The news label's Tag holds the link to open; a Nothing tag means there is no link.
    ''' </summary>
    Private Sub OpenNewsLinkClick(ByVal sender As Object,
                                  ByVal e As System.EventArgs) _
               Handles statusLabelNews.Click

      Dim strLink As String = CType(Me.statusLabelNews.Tag, String)
      ' Process.Start passes the string to the shell; any failure to launch is ignored.
      If Not strLink Is Nothing Then
        Try
          Process.Start(strLink)
        Catch
        End Try
      End If
    End Sub
#End Region

    ''' <summary>
    ''' Writes the menu item's checked state into the file's AdvancedMode setting through a data
    ''' item editor rather than setting the value directly.
    ''' </summary>
    Private Sub AdvancedModeClick(sender As Object, e As EventArgs) Handles mnuAdvancedMode.Click
      Dim am As BoolDataItem = Me.CurrentFile.Data.Mode.AdvancedMode

      ' The boolean is first written as text by WriteBoolean and then parsed back by ParseAndSet,
      ' with change logging set to Automatic.
      DataItemEditorFactory.Create(Me.CurrentFile, am).ParseAndSet(XmlHelpers.UtilXmlIO.WriteBoolean(Me.mnuAdvancedMode.Checked), True, False, False, DataItemEditor.ChangeLogMode.Automatic, False)
    End Sub

    ''' <summary>
    ''' Clicking the main part of the split button opens the layout manager or brings an open one to
    ''' the front.
    ''' </summary>
    Private Sub ShowLayoutManagerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdWindowManager.ButtonClick
      frmTemplateMDIChild.OpenOrActivate(_currentFile, GetType(frmWindowLayoutManager))
    End Sub

    ''' <summary>
    ''' Handles the licence manager menu item and shows the licence dialog.
    ''' </summary>
    Private Sub GridLayoutMenuOpeningClick(sender As Object, e As EventArgs) Handles mnuLicenceManager.Click
      ShowLicenceManager()
    End Sub
    ''' <summary>
    ''' Shows each product's licence state and registration mode.
    ''' </summary>
    Protected Sub ShowLicenceManager()
      Using registrationManager As New FrameworkGui.Forms.frmRegistrationManager(_licenceManager)
        registrationManager.ShowDialog(Me)
      End Using
    End Sub
    ''' <summary>
    ''' Empty hook, also run when the licence manager raises RegistrationTimeout.
    ''' </summary>
    Protected Overridable Overloads Sub OnShown() Handles _licenceManager.RegistrationTimeout
    End Sub
    Protected Overridable Sub OnHidden()
    End Sub

#Region " Datagrid commands "
    ''' <summary>
    ''' Fills the data-grid split button from a list of (text, tag) pairs; the "Manager" and "Auto"
    ''' tags are what GridLayoutItemClicked checks.
    ''' </summary>
    Protected Sub BuildGridLayoutMenu()

      ' Each tuple holds the display text and the tag for one drop-down entry.
      Dim ts As New List(Of Tuple(Of String, Object))

      ts.Add(New Tuple(Of String, Object)(Translator.Translate("Custom Grid Manager..."), "Manager"))
      ' Entries whose text is the separator marker carry an empty tag.
      ts.Add(New Tuple(Of String, Object)("{TOOLSTRIP-SEPARATOR}", ""))
      ts.Add(New Tuple(Of String, Object)(Translator.Translate("(current Data Outline location)"), "Auto"))

      ' Each stored layout uses its name as both text and tag.
      For Each Layout As String In AppManagers.GridLayoutManager.AllLayouts
        ts.Add(New Tuple(Of String, Object)(Layout, Layout))
      Next

      ts.Add(New Tuple(Of String, Object)("{TOOLSTRIP-SEPARATOR}", ""))

      ' The list order is kept: manager, separator, the automatic entry, the stored layouts, then
      ' a final separator.
      PopulateSplitButtonItems(ts, Me.cmdDataGrid, Nothing)

    End Sub
    ''' <summary>
    ''' Chooses what to open from the clicked entry's tag: the grid layout manager, a grid for the
    ''' outline location, or a named layout.
    ''' </summary>
    Private Sub GridLayoutItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles cmdDataGrid.DropDownItemClicked

      Dim dataFile As DataFile = Me.CurrentFile

      Dim layoutId As String = ""
      ' An item with no tag leaves layoutId empty and so falls through to the named-layout branch.
      If Not e.ClickedItem.Tag Is Nothing Then layoutId = e.ClickedItem.Tag.ToString

      If layoutId = "Manager" Then
        frmTemplateMDIChild.LoadForm(dataFile, GetType(frmGridLayoutManager), True, True, True)

      ElseIf layoutId = "Auto" Then
        ' The "Auto" entry only loads the grid form and leaves the grid to decide what to show.
        Dim frm As frmDataGrid = CType(frmTemplateMDIChild.LoadForm(dataFile, GetType(frmDataGrid), True, True, True), frmDataGrid)

      Else 'Existing item or new manually typed input.
        ' Here the text is the layout name, as set by BuildGridLayoutMenu, or whatever the user
        ' typed.
        Dim layoutText As String = e.ClickedItem.Text
        ' An empty text ends the command before any grid is opened.
        If layoutText = "" Then Exit Sub

        Dim frm As frmDataGrid = CType(frmTemplateMDIChild.LoadForm(dataFile, GetType(frmDataGrid), True, True, True), frmDataGrid)
        ' The layout name is turned into an XPath, which is passed to ShowGrid along with the
        ' name.
        Dim layout As String = AppManagers.GridLayoutManager.GetXPath(layoutText)
        frm.ShowGrid(layout, layoutText)
      End If

    End Sub

    ''' <summary>
    ''' Copies an image of the active child window to the clipboard.
    ''' </summary>
    Private Sub CopyWindowImageClick(sender As Object, e As EventArgs) Handles ScreenCaptureToolStripMenuItem.Click

      Dim mdichild As Form = Me.ActiveMdiChild

      ' With no active child, mdichild is Nothing and the resulting exception is swallowed by the
      ' empty Catch, so nothing is copied.
      Try
        Dim bitmap As New Bitmap(mdichild.Width, mdichild.Height)
        mdichild.DrawToBitmap(bitmap, New Rectangle(0, 0, mdichild.Width, mdichild.Height))
        Clipboard.SetImage(bitmap)
        bitmap.Dispose()
      Catch
      End Try

    End Sub
    ''' <summary>
    ''' Empty hook that derived forms can override to react when a child window is activated.
    ''' </summary>
    Public Overridable Sub OnChildActivated(parentWindow As frmTemplateMDIChild)

    End Sub

    ''' <summary>
    ''' Handles every entry of the window-manager drop-down built in RebuildWindowLayoutMenu,
    ''' matching on its tag.
    ''' </summary>
    Private Sub WindowManagerItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles cmdWindowManager.DropDownItemClicked

      Dim dataFile As DataFile = Me.CurrentFile

      ' The separator carries no tag, so clicking it does nothing.
      If e.ClickedItem.Tag Is Nothing Then Exit Sub

      ' Layout entries are checked first by type; the fixed entries are then matched on their tag
      ' strings.
      If TypeOf (e.ClickedItem.Tag) Is WindowLayout Then
        AppManagers.WindowLayoutsManager.ApplyLayout(dataFile, CType(e.ClickedItem.Tag, WindowLayout).Name)
      ElseIf e.ClickedItem.Tag.ToString = "Manager" Then
        frmTemplateMDIChild.LoadForm(dataFile, GetType(frmWindowLayoutManager), True, True, True)
      ElseIf e.ClickedItem.Tag.ToString = "StoreCurrentWindowLayout" Then
        NewWindowLayoutClick(Me, Nothing)
      End If

    End Sub

    ''' <summary>
    ''' Despite its name this runs when the file manager removes a file, and refreshes all dependent
    ''' state.
    ''' </summary>
    Private Sub OnActiveFileChanged(obj As DataFile) Handles _currentFileManager.FileRemoved
      RefreshAllState()
    End Sub

#End Region

    ''' <summary>
    ''' Display form to copy paste 
    ''' </summary>
    Private Sub CopyPasteAllClick(sender As Object, e As EventArgs) Handles mnuCopyPasteall.Click
      ' The active child is cast to frmTemplateMDIChild; a child of any other form type would fail
      ' this cast.
      Using CopyPasteAllForm As New frmCopyPasteAll(Me.CurrentFile, DirectCast(Me.ActiveMdiChild, frmTemplateMDIChild))
        CopyPasteAllForm.ShowDialog(Me)
      End Using
    End Sub

    ''' <summary>
    ''' All three set buttons must be PictureBoxes, since the sender is cast to PictureBox to change
    ''' its background.
    ''' </summary>
    Private Sub HighlightPictureEnter(sender As Object, e As EventArgs) Handles cmdAnalysisSet.MouseEnter, cmdDemandSet.MouseEnter, cmdTimeSegment.MouseEnter
      CType(sender, PictureBox).BackColor = Color.FromArgb(194, 224, 255)
    End Sub

    Private Sub HighlightPictureLeave(sender As Object, e As EventArgs) Handles cmdAnalysisSet.MouseLeave, cmdDemandSet.MouseLeave, cmdTimeSegment.MouseLeave
      CType(sender, PictureBox).BackColor = Color.Transparent
    End Sub

    Private Sub ShowDataFileChangedDebugClick(sender As Object, e As EventArgs) Handles mnuShowChangedItems.Click

      frmTemplateMDIChild.LoadForm(_currentFile, GetType(frmDataFileChangedDebug), True, True, True)

    End Sub

    ''' <summary>
    ''' Fills in the demand set context menu captions and enabled states for the current demand set,
    ''' then shows the menu at the mouse.
    ''' </summary>
    Protected Sub ShowDemandSetMenu()
      Me.mnuCopyDemandSet.Text = String.Format(Translator.Translate("Add a copy of ""{0}"""), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.CurrentFile, Me.CurrentFile.DemandSetManager.CurrentDataSet).Heading)
      Me.mnuDeleteDemandSet.Text = String.Format(Translator.Translate("Delete ""{0}"""), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.CurrentFile, Me.CurrentFile.DemandSetManager.CurrentDataSet).Heading)

      ' Add and remove rules are checked against the current set's own schema within the file's
      ' DemandSets node.
      Dim requiredSchema As SchemaElement = Me.CurrentFile.DemandSetManager.CurrentDataSet.Schema
      Dim addPermitted As Boolean = RuleRegistry.AddRemoveRules.CanAddToNode(Me.CurrentFile, Me.CurrentFile.Data.DemandSets, requiredSchema)
      Dim removePermitted As Boolean = RuleRegistry.AddRemoveRules.CanRemoveFromNode(Me.CurrentFile, Me.CurrentFile.Data.DemandSets, requiredSchema)
      Me.mnuAddDemandSet.Enabled = addPermitted
      ' Copying adds a node, so the copy entry shares the add permission.
      Me.mnuCopyDemandSet.Enabled = addPermitted
      Me.mnuDeleteDemandSet.Enabled = removePermitted

      ' MousePosition is in screen coordinates, which is what ContextMenuStrip.Show(Point)
      ' expects.
      Me.ctxDemandSet.Show(System.Windows.Forms.Control.MousePosition)
    End Sub
    ''' <summary>
    ''' Same as ShowDemandSetMenu, applied to the current analysis set and the AnalysisSets node.
    ''' </summary>
    Protected Sub ShowAnalysisSetMenu()
      Me.mnuCopyAnalysisSet.Text = String.Format(Translator.Translate("Add a copy of ""{0}"""), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.CurrentFile, Me.CurrentFile.AnalysisSetManager.CurrentDataSet).Heading)
      Me.mnuDeleteAnalysisSet.Text = String.Format(Translator.Translate("Delete ""{0}"""), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.CurrentFile, Me.CurrentFile.AnalysisSetManager.CurrentDataSet).Heading)

      Dim requiredSchema As SchemaElement = Me.CurrentFile.AnalysisSetManager.CurrentDataSet.Schema
      Dim addPermitted As Boolean = RuleRegistry.AddRemoveRules.CanAddToNode(Me.CurrentFile, Me.CurrentFile.Data.AnalysisSets, requiredSchema)
      Dim removePermitted As Boolean = RuleRegistry.AddRemoveRules.CanRemoveFromNode(Me.CurrentFile, Me.CurrentFile.Data.AnalysisSets, requiredSchema)
      Me.mnuAddAnalysisSet.Enabled = addPermitted
      Me.mnuCopyAnalysisSet.Enabled = addPermitted
      Me.mnuDeleteAnalysisSet.Enabled = removePermitted

      Me.ctxAnalysisSet.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    ''' <summary>
    ''' Creates a new demand set with the same schema as the current one and shows it in the outline
    ''' and editor.
    ''' </summary>
    Private Sub AddDemandSetClick(sender As Object, e As EventArgs) Handles mnuAddDemandSet.Click

      Dim requiredSchema As SchemaElement = Me.CurrentFile.DemandSetManager.CurrentDataSet.Schema
      ' The new node goes under the file's DemandSets node.
      Dim newDataSetDDMI As IModelObject = DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(Me.CurrentFile,
                                                                                                                           Me.CurrentFile.Data.DemandSets,
                                                                                                                           requiredSchema,
                                                                                                                           False, True)
      ShowDataNode(newDataSetDDMI)

    End Sub

    Private Sub AddAnalysisSetClick(sender As Object, e As EventArgs) Handles mnuAddAnalysisSet.Click
      Dim requiredSchema As SchemaElement = Me.CurrentFile.AnalysisSetManager.CurrentDataSet.Schema
      Dim newDataSetDDMI As IModelObject = DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(Me.CurrentFile,
                                                                                                                           Me.CurrentFile.Data.AnalysisSets,
                                                                                                                           requiredSchema,
                                                                                                                           False, True)
      ShowDataNode(newDataSetDDMI)

    End Sub

    ''' <summary>
    ''' Copies the current demand set, adds the copy to the file, copies the set's data across, then
    ''' shows the copy.
    ''' </summary>
    Private Sub CopyDemandSetClick(sender As Object, e As EventArgs) Handles mnuCopyDemandSet.Click

      ' Despite its name, sourceDemandSet holds the new copy, not the original.
      Dim sourceDemandSet As IFrameworkDemandSet = DataModelUtilities.UtilDataModelModification.CopyNode(Of IFrameworkDemandSet)(Me.CurrentFile.DemandSetManager.CurrentDataSet)
      DataModelUtilities.UtilDataModelGenericModification.AddNode(Me.CurrentFile, sourceDemandSet, False, True, False, False, Nothing)
      ' CopySetData is called after the copy has been added, with the current set first and the
      ' copy second.
      Me.CurrentFile.DemandSetManager.CopySetData(Me.CurrentFile.DemandSetManager.CurrentDataSet, sourceDemandSet)

      ShowDataNode(sourceDemandSet)

    End Sub
    Private Sub CopyAnalysisSetClick(sender As Object, e As EventArgs) Handles mnuCopyAnalysisSet.Click

      Dim sourceAnalysisSet As IFrameworkAnalysisSet = DataModelUtilities.UtilDataModelModification.CopyNode(Of IFrameworkAnalysisSet)(Me.CurrentFile.AnalysisSetManager.CurrentDataSet)
      DataModelUtilities.UtilDataModelGenericModification.AddNode(Me.CurrentFile, sourceAnalysisSet, False, True, False, False, Nothing)
      Me.CurrentFile.AnalysisSetManager.CopySetData(Me.CurrentFile.AnalysisSetManager.CurrentDataSet, sourceAnalysisSet)

      ShowDataNode(sourceAnalysisSet)
    End Sub

    ''' <summary>
    ''' Removes the current demand set from the file; no confirmation is asked for here.
    ''' </summary>
    Private Sub DeleteDemandSetClick(sender As Object, e As EventArgs) Handles mnuDeleteDemandSet.Click
      DataModelUtilities.UtilDataModelModification.RemoveNode(Of IFrameworkDemandSet)(Me.CurrentFile, Me.CurrentFile.DemandSetManager.CurrentDataSet, False)
    End Sub
    Private Sub DeleteAnalysisSetClick(sender As Object, e As EventArgs) Handles mnuDeleteAnalysisSet.Click
      DataModelUtilities.UtilDataModelModification.RemoveNode(Of IFrameworkAnalysisSet)(Me.CurrentFile, Me.CurrentFile.AnalysisSetManager.CurrentDataSet, False)
    End Sub

    ''' <summary>
    ''' Opens the current demand set through the same path as any other node.
    ''' </summary>
    Private Sub ShowCurrentDemandSetClick(sender As Object, e As EventArgs) Handles mnuPropertiesDemandSet.Click
      ShowDataNode(Me.CurrentFile.DemandSetManager.CurrentDataSet)
    End Sub
    Private Sub ShowCurrentAnalysisSetClick(sender As Object, e As EventArgs) Handles mnuPropertiesAnalysisSet.Click
      ShowDataNode(Me.CurrentFile.AnalysisSetManager.CurrentDataSet)
    End Sub

    ''' <summary>
    ''' Bound to mnuCopySignals; in demo mode it does nothing, otherwise it applies the current
    ''' file's pending changes.
    ''' </summary>
    Private Sub SaveFileClick(sender As Object, e As EventArgs) Handles mnuCopySignals.Click
      If AppHost.ElvitroApplication.Demo Then
        Exit Sub
      End If
      Me.CurrentFile.ApplyPendingChanges()
    End Sub

    ''' <summary>
    ''' Bound to mnuPasteSignals; in demo mode it does nothing, otherwise it calls the current
    ''' file's OnClosing.
    ''' </summary>
    Private Sub SaveFileAsClick(sender As Object, e As EventArgs) Handles mnuPasteSignals.Click
      If AppHost.ElvitroApplication.Demo Then
        Exit Sub
      End If
      Me.CurrentFile.OnClosing()
    End Sub

    ''' <summary>
    ''' Empty hook that derived forms can override to react after a file is opened.
    ''' </summary>
    Public Overridable Sub OnFileOpened()
    End Sub

    ''' <summary>
    ''' Shows the XPath of the selected outline item and of the data editor's selected field, then
    ''' puts the latter on the clipboard.
    ''' </summary>
    Private Sub CopyCurrentItemInfoClick(sender As Object, e As EventArgs) Handles mnuViewXPath.Click
      ' Any failure, such as a missing selection, goes to the Catch and shows "No items selected";
      ' a message box may already have appeared by then.
      Try
        MsgBox(String.Format("Current Item:{1}{0}", vbNewLine, DataModelUtilities.UtilDataModelXPathHelper.GetXPath(Me._currentFileManager.CurrentFile.SelectedItems.FirstElement.DataNode)))
        MsgBox(String.Format("Current Data Editor Item:{1}{0}", vbNewLine, DataModelUtilities.UtilDataModelXPathHelper.GetXPath(frmDataEditor.CurrentSelectedControlDataLeaf(Me.CurrentFileManager.CurrentFile))))
        Clipboard.Clear()
        ' The clipboard is cleared first so it ends up holding only the XPath text.
        Clipboard.SetText(DataModelUtilities.UtilDataModelXPathHelper.GetXPath(frmDataEditor.CurrentSelectedControlDataLeaf(Me.CurrentFile)))
      Catch
        MsgBox("No items selected")
      End Try

    End Sub

    ''' <summary>
    ''' Builds a tab-separated table of every cached schema node that is a collection or a field and
    ''' puts it on the clipboard.
    ''' </summary>
    Private Sub ExportSchemaToClipboardClick(sender As Object, e As EventArgs) Handles mnuPutAllSchemaOnClipboard.Click

      Dim sn As String
      Dim types As String = "" ' tab delim
      Dim lastFullNameAdded As String = ""

      Dim elvitroApplicationSchema As SchemaLoader = AppHost.ElvitroApplication.Schema

      ' The header row has ten columns; every data row below appends exactly ten values so the
      ' columns line up.
      types = "Is Field" & vbTab & "Section" & vbTab & "Name" & vbTab & "Type" & vbTab & "Units" & vbTab & "Default" & vbTab & "Min" _
      & vbTab & "Max" & vbTab & "SpaceAggregateType" & vbTab & "Desc"
      Dim schemaNodeName As String
      For Each schemaNodeName In elvitroApplicationSchema.SchemaNodeCache.Keys
        Dim schemaDataItem As SchemaElement = elvitroApplicationSchema.SchemaNodeCache.Item(schemaNodeName)
        ' A node with children counts as a collection even if it also has data; nodes with neither
        ' are skipped.
        Dim bIsCollection As Boolean = schemaDataItem.HasChildren
        Dim bIsField As Boolean = schemaDataItem.HasData
        ' Collection wins over field, so a node is never both.
        If bIsCollection Then bIsField = False

        If bIsCollection Or bIsField Then
          sn = schemaNodeName
          Dim fullName As String = sn
          ' A field's section is its key without the last segment, so a field key "a/b/c" gives
          ' section "a/b"; a collection's section is its own key.
          If bIsField Then fullName = sn.Substring(0, sn.LastIndexOf("/"))
          ' A blank line is added whenever the section changes from the previous row, grouping
          ' each section's rows together.
          If lastFullNameAdded <> fullName Then types += vbNewLine
          lastFullNameAdded = fullName

          types += vbNewLine
          types += CStr(bIsField)

          types += vbTab & fullName

          types += vbTab & schemaDataItem.DisplayName

          ' A missing attribute still appends a tab, keeping the empty cell so later columns stay
          ' aligned.
          Dim nodeAttributeType As Xml.XmlNode = schemaDataItem.SchemaNode.Attributes("type")
          If nodeAttributeType Is Nothing Then
            types += vbTab
          Else
            types += vbTab & nodeAttributeType.InnerText
            ' For enumeration types the allowed values are appended after the type name, each
            ' followed by " / ".
            If nodeAttributeType.InnerText Like "b:Enumeration*" Then
              types += ": "
              Dim enumerationSimpleTypeNode As Xml.XmlNode
              ' Mid is 1-based, so Mid(text, 3) drops the first two characters, the "b:" prefix;
              ' for example "b:EnumerationX" looks up the simple type named "EnumerationX".
              enumerationSimpleTypeNode = elvitroApplicationSchema.Doc.SelectSingleNode("//xs:simpleType[@name='" &
                                                                                    Mid(nodeAttributeType.InnerText, 3) &
                                                                                    "']", elvitroApplicationSchema.DocNameSpaceManager)
              Dim enumerationNode As Xml.XmlNode
              ' Each xs:enumeration under that simple type contributes its value attribute.
              For Each enumerationNode In enumerationSimpleTypeNode.SelectNodes(".//xs:enumeration", elvitroApplicationSchema.DocNameSpaceManager)
                types += enumerationNode.Attributes("value").InnerText & " / "
              Next
            End If
          End If

          ' Units come from the schema element itself rather than from a schema attribute.
          types += vbTab & schemaDataItem.Units

          nodeAttributeType = schemaDataItem.SchemaNode.Attributes("b:default")
          ' The default, min, max, aggregate and tooltip columns each follow the same pattern: the
          ' attribute text, or an empty cell.
          If nodeAttributeType Is Nothing Then
            types += vbTab
          Else
            types += vbTab & nodeAttributeType.InnerText
          End If

          nodeAttributeType = schemaDataItem.SchemaNode.Attributes("b:min")
          If nodeAttributeType Is Nothing Then
            types += vbTab
          Else
            types += vbTab & nodeAttributeType.InnerText
          End If

          nodeAttributeType = schemaDataItem.SchemaNode.Attributes("b:max")
          If nodeAttributeType Is Nothing Then
            types += vbTab
          Else
            types += vbTab & nodeAttributeType.InnerText
          End If

          nodeAttributeType = schemaDataItem.SchemaNode.Attributes("b:spaceAggregateType")
          If nodeAttributeType Is Nothing Then
            types += vbTab
          Else
            types += vbTab & nodeAttributeType.InnerText
          End If

          nodeAttributeType = schemaDataItem.SchemaNode.Attributes("b:tooltip")
          If nodeAttributeType Is Nothing Then
            types += vbTab
          Else
            types += vbTab & nodeAttributeType.InnerText
          End If

        End If

      Next

      Clipboard.Clear()
      Clipboard.SetText(types)
      MsgBox("Clipboard set")
    End Sub

    ''' <summary>
    ''' Shows the two-letter language code and display name of the current thread's UI culture.
    ''' </summary>
    Private Sub ShowCultureClick(sender As Object, e As EventArgs) Handles mnuCheckGUICulture.Click
      MsgBox(String.Format("UICulture = {0} ({1})", System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName, System.Threading.Thread.CurrentThread.CurrentUICulture.DisplayName))
    End Sub

    ''' <summary>
    ''' Only the current thread's UI culture changes; the refresh is what redraws the windows with
    ''' it.
    ''' </summary>
    Private Sub UseInvariantCultureClick(sender As Object, e As EventArgs) Handles mnuGUICultureNeutral.Click
      System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.InvariantCulture
      CurrentFile.RaiseRefresh(True, Nothing) 'Using current file as a quick access to refresh all
    End Sub

    ''' <summary>
    ''' Same as the invariant-culture command, switching the UI thread to French.
    ''' </summary>
    Private Sub UseFrenchCultureClick(sender As Object, e As EventArgs) Handles mnuGUICultureFrench.Click
      System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("fr")
      CurrentFile.RaiseRefresh(True, Nothing) 'Using current file as a quick access to refresh all
    End Sub

  End Class
End Namespace
