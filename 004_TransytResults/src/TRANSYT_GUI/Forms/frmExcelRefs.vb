' Edits and uses the Excel cell references attached to each origin-to-destination flow of the
' selected OD matrix. OnRefresh binds the workbook path and the current demand set's Excel options
' to their fields, resolves the selected matrix and has LoadODRefs fill the grid with one
' reference editor per location pair. Opening the workbook through the ExcelWrapper enables the
' connected controls, and its SelectionChanged events can write the clicked cell into the active
' flow. Read, Show All and Copy walk every demand set that uses Excel, selecting each one in turn
' and restoring the original set afterwards. Clear works on the current demand set only.
' bShowAllTimesegments decides whether these loops cover every time segment or segment 1 alone.
Imports FrameworkGui.Forms
Imports Framework.FrameworkData
Imports Framework.DataFileNS.EventLogging
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Localisation
Imports Core
Imports Utilities
Imports ItemEditors
Imports CellFormatting
Imports TransytResults
Imports AuditTrail
Imports App.Base
Imports App.Common
Imports DataEditorFields

Namespace TRANSYT_GUI.Forms
Partial Friend Class frmExcelRefs
    Inherits frmTemplateMDIChild

    ''' <summary>
    ''' A snapshot of one flow's reference, keyed by time segment and by from and to location IDs,
    ''' so that the copy into other demand sets can look it up after the active set has changed.
    ''' </summary>
    Private Class CopiedRefEntry
        Public _timeSegment As Integer
        Public _fromLocation As String
        Public _toLocation As String
        Public _excelRef As String
    End Class

    ''' <summary>
    ''' The base form's dataFile, cast to the TRANSYT file type so that its demand set manager and
    ''' TRANSYT data can be reached. The cast fails if the form was built with any other file type.
    ''' </summary>
    Private ReadOnly Property datafiletransyt As DataFileTransyt
        Get
            Return CType(dataFile, DataFileTransyt)
        End Get
    End Property
    ''' <summary>
    ''' The matrix shown in the grid. It is set only when OnRefresh resolves a selection, and the
    ''' read, highlight, clear and copy handlers all work on it.
    ''' </summary>
    Dim odmatrix As ODMatrix
    ''' <summary>
    ''' Kept between refreshes and passed back into ResolveSelection, so the same matrix stays shown
    ''' while the selection still resolves to it.
    ''' </summary>
    Dim odmatrixSelection As ActiveDataNavigation.ActiveElement
    ''' <summary>
    ''' Location unique IDs in the matrix's own order. They serve as both the row keys and the
    ''' column keys, so every loop over pairs visits the locations squared. For example, 3 locations
    ''' give 9 pairs.
    ''' </summary>
    Dim listLocTo As New List(Of String)
    ''' <summary>
    ''' When False, the range of every segment loop in this form collapses to segment 1 only.
    ''' </summary>
    Dim bShowAllTimesegments As Boolean = True
    ''' <summary>
    ''' Mirrors the state last passed to ConnectToExcel, and FormClosing reads it to decide whether
    ''' the workbook must be closed.
    ''' </summary>
    Dim bConnectedExcel As Boolean
    ''' <summary>
    ''' The last cell reference reported by Excel. The "Use" link applies it to the active flow.
    ''' </summary>
    Dim strcurrentRef As String
    ''' <summary>
    ''' Declared WithEvents so that Quitting and SelectionChanged from the workbook reach the
    ''' handlers below.
    ''' </summary>
    Private WithEvents excel As New ExcelWrapper.ExcelWrapper

    Public Sub New(datafileIn As Framework.DataFileNS.DataFile)
        ' The base constructor must run first, because it supplies the dataFile used by the grid,
        ' the bindings and the refresh.
        MyBase.New(datafileIn)
        InitializeComponent()
        ' Translates the form's and its components' texts before any text is set in code, so the
        ' titles set later are not overwritten.
        Localisation.Translator.TranslateFormAndComponents(Me, components)

        ' The grid needs the file before LoadRecordMatrix can build editors against it.
        dgvExcelOD.SetDataFile(dataFile)
        dgvExcelOD._highlightSelectedHeaders = False
        ' Starts in the disconnected state: Open is enabled, and every control that needs a live
        ' workbook is disabled.
        ConnectToExcel(False)
        ' Performs the first binding and grid fill. Passing True asks the base refresh to activate
        ' the form.
        OnRefresh(True, Nothing)
    End Sub

    Protected Sub ShowNoMatrixSelected()
        ' Translates a fixed title. With no placeholder in the text, String.Format returns it
        ' unchanged.
        Me.Text = String.Format(Localisation.Translator.Translate("Excel References - no selected matrix"))
        ' Disabling the grid stops edits against whatever matrix was loaded before.
        dgvExcelOD.Enabled = False
    End Sub

    ''' <summary>
    ''' Binds the file's Excel workbook and the current demand set's Excel options to their fields,
    ''' and fills the grid with the cell references of the selected OD matrix.
    ''' </summary>
    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        ' The base refresh runs before the bindings, so base state is current when the fields are
        ' rebound.
        MyBase.OnRefresh(shouldActivate, sender)
        ' Reads the demand set that is active right now. When another set is selected, the
        ' bindings below move to that set's Excel options on the next refresh.
        Dim connections As DemandSetExcelConnections = CType(datafiletransyt.DemandSetManager.CurrentDataSet, DemandSet).ExcelConnections
        ' The workbook path belongs to the file description, so it is shared by all demand sets.
        BindField(xmlExcelFile, datafiletransyt.TransytData.FileDescription.ExcelFile)
        BindField(xmlUseExcel, connections.UseExcel)
        BindField(xmlSheetForDemandSet, connections.ExcelSheetForDemandSet)
        BindField(xmlTimeSegments, connections.ExcelTimeSegmentsSource)
        BindField(xmlTimeSegmentOffsetX, connections.ExcelTimeSegmentsOffsetX)
        BindField(xmlTimeSegmentOffsetY, connections.ExcelTimeSegmentsOffsetY)
        BindField(xmlTimeSegmentSheets, connections.ExcelTimeSegmentSheets)

        ' The matrix follows the file's selection, as on the OD matrix screen.
        odmatrixSelection = UtilityRegistry.UtilSelection.ResolveSelection(dataFile, odmatrixSelection, Nothing, New List(Of App.FileLoading.DataItemKind) From {App.FileLoading.DataItemKind.ODMatrix})
        ' With no OD matrix in the selection, the form shows the no-matrix title, disables the
        ' grid and keeps the previous odmatrix and grid contents.
        If odmatrixSelection Is Nothing Then
            ShowNoMatrixSelected()
            Exit Sub
        End If
        odmatrix = CType(odmatrixSelection.DataNode, ODMatrix)
        ' The title names the matrix, so the user can see which matrix the references belong to.
        Me.Text = String.Format(Localisation.Translator.Translate("Excel References - Matrix {0}"), odmatrix.Name.Value)
        dgvExcelOD.Enabled = True
        ' Flow elements name their locations by ID, in the order of the matrix's locations.
        listLocTo = odmatrix.Locations.Locations.Select(Function(location As ODMatrixLocationsLocation) location.UniqueID.Value).ToList()
        ' Rebuilds the whole grid on every refresh, so the editors always point at the current
        ' demand set's data items.
        LoadODRefs(odmatrix)
    End Sub

    ''' <summary>
    ''' A field already showing the item keeps its editor, which refreshes itself with the file.
    ''' </summary>
    Private Sub BindField(ByVal field As FrameworkGui.Controls.XmlFields.XMLControl, ByVal dataItem As Core.IDataItem)
        ' Replaces the editor only when the field has none or is bound to a different item. This
        ' way a refresh with the same demand set keeps the field's editor, and a demand set change
        ' rebinds it.
        If field.Validator Is Nothing OrElse field.Validator.DataItem IsNot dataItem Then
            field.Validator = DataItemEditorFactory.Create(dataFile, dataItem)
        End If
    End Sub

    Public Overrides ReadOnly Property CanCopy As Boolean
        Get
            ' Copy is always offered. CopyData still returns an empty string while the grid is
            ' hidden.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanCopyAllDemandSets As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' bAllDemandSets is accepted for the override and plays no part here. Only the visible grid's
    ''' text is copied.
    ''' </summary>
    Public Overrides Function CopyData(Optional bAllDemandSets As Boolean = False) As String
        If (dgvExcelOD.Visible) Then
            Return dgvExcelOD.Copy(Nothing)
        End If
        Return ""
    End Function

    Public Overrides ReadOnly Property CanPaste As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanPasteAllDemandSets As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanCopyAllTimeSegments As Boolean
        Get
            ' Copying and pasting all time segments are offered only while the form covers all
            ' segments.
            Return bShowAllTimesegments
        End Get
    End Property

    Public Overrides ReadOnly Property CanPasteAllTimeSegments As Boolean
        Get
            Return bShowAllTimesegments
        End Get
    End Property

    ''' <summary>
    ''' Paste writes into the grid only while it is visible, and it logs the event before the grid
    ''' takes in the clipboard text.
    ''' </summary>
    Public Overrides Sub PasteData(Optional bAllDemandSets As Boolean = False)
        If (dgvExcelOD.Visible) Then
            EventLogHelper.LogEvent(dataFile, Translator.Translate("Paste OD data Excel Refs"), "", EnumEventType.None)
            ' Assigning to the grid's Paste property hands it the raw clipboard text to apply to
            ' its cells.
            dgvExcelOD.Paste = Clipboard.GetText
        End If
    End Sub

    Protected Overrides Sub OnActiveItemsChanged(ByVal sender As Object)
        MyBase.OnActiveItemsChanged(sender)
        ' A selection change can pick another OD matrix, so the form refreshes without activating
        ' itself.
        OnRefresh(False, Nothing)
    End Sub

    ''' <summary>
    ''' Runs for each grid cell as its style is set up. Only cells carrying a ValidatedCellFormatter
    ''' tag are changed.
    ''' </summary>
    Private Sub dgvExcelOD_SetupCellStyle(cell As DataGridViewCell) Handles dgvExcelOD.SetupCellStyle
        If (TypeOf (cell.Tag) Is ValidatedCellFormatter) Then

            Dim Cl0 As Color = Color.LightGray
            ' When validator.State.IsEditable is false, the cell is greyed and read-only.
            If Not DirectCast(cell.Tag, ValidatedCellFormatter).validator.State.IsEditable Then
                cell.ReadOnly = True : cell.Style.BackColor = Cl0
            End If

            ' When the current demand set does not use Excel, every cell is greyed, made read-only
            ' and blanked to a space. This hides the stored references without changing them.
            If (CType(datafiletransyt.DemandSetManager.CurrentDataSet, DemandSet).ExcelConnections.UseExcel.Value = False) Then
                cell.ReadOnly = True : cell.Style.BackColor = Cl0 : cell.Value = " "

            ElseIf (TypeOf (cell.Tag) Is ValidatedCellFormatter) AndAlso (
                CType(datafiletransyt.DemandSetManager.CurrentDataSet, DemandSet).ExcelConnections.ExcelTimeSegmentsSource.Value <> TimeSegmentsSourceSetting.TimeSegmentsSource.None) AndAlso (
                dataFile.TimeSegmentManager.CurrentTimeSegment > 1) Then
                cell.ReadOnly = True : cell.Style.BackColor = Cl0

            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one DataItemEditor per location pair, with rows and columns in listLocTo order, and
    ''' loads them into the grid against the matrix locations.
    ''' </summary>
    Private Sub LoadODRefs(odmatrixIn As ODMatrix)
        Dim lstLevel0 As New List(Of List(Of DataItemEditor))
        Dim timesegment As Integer = dataFile.TimeSegmentManager.CurrentTimeSegment

        ' A current segment of 0 is treated like having no matrix: the form shows the no-matrix
        ' state and the grid is not rebuilt.
        If timesegment = 0 Then
            ShowNoMatrixSelected()
            Exit Sub
        End If

        ' All time segments, or the current one?
        If (bShowAllTimesegments = False) Then
            ' With bShowAllTimesegments False, the references shown are those of segment 1,
            ' whatever segment is current.
            timesegment = 1
        End If

        ' Maps from-location ID to to-location ID to the flow's ExcelRef data item. Dictionary.Add
        ' throws on a repeated key, so location IDs must be unique within the matrix.
        Dim dict As New Dictionary(Of String, Dictionary(Of String, IDataItem))
        For Each locFrom As String In listLocTo
            Dim dict0 As New Dictionary(Of String, IDataItem)
            For Each locTo As String In listLocTo
                ' Takes the first flow element whose from and to IDs match the pair, scanning the
                ' whole element list for each of the locations-squared pairs.
                Dim flow = odmatrix.FlowMatrix.Flowelements.Where(Function(flow2 As ODMatrixFlowMatrixFlowelement)
                                                                      Return (flow2.FromLocation.Value = locFrom) AndAlso
                                                                          (flow2.ToLocation.Value = locTo)
                                                                  End Function).FirstOrDefault
                ' FlowsAndResultss is indexed directly by the time segment number, so segment 1
                ' maps to index 1.
                dict0.Add(locTo, flow.FlowsAndResultss(timesegment).ExcelRef)
            Next
            dict.Add(locFrom, dict0)
        Next

        ' A second pass turns the looked-up data items into editors in the same row and column
        ' order as the dictionary, so each row of lstLevel0 lines up with a matrix location.
        For Each locFrom In listLocTo
            Dim lst0 As New List(Of DataItemEditor)
            For Each locTo In listLocTo
                Dim lcdat1 As DataItemEditor = DataItemEditorFactory.Create(dataFile, dict(locFrom)(locTo))
                lst0.Add(lcdat1)
            Next
            lstLevel0.Add(lst0)
        Next

        ' HideTotals is passed for both markers, so the grid shows the references without totals.
        dgvExcelOD.LoadRecordMatrix(odmatrix.Locations.Locations, lstLevel0, 8, "WWWWWWW", MarkerStyle.HideTotals, MarkerStyle.HideTotals, False)
        ' The column width comes from the trackbar and is applied after the load, which is why
        ' scrolling the trackbar calls this method again.
        dgvExcelOD._cellSize.Width = trackbarColWidth.Value
    End Sub

    ''' <summary>
    ''' Sets every control that depends on a live workbook from one flag: Open is enabled only while
    ''' disconnected, and Close and the Excel actions only while connected.
    ''' </summary>
    Private Sub ConnectToExcel(ByVal bConnect As Boolean)
        bConnectedExcel = bConnect
        btnOpen.Enabled = Not (bConnect)
        btnClose.Enabled = bConnect
        lblConnected.Visible = bConnect
        picConnected.Visible = bConnect
        btnShowAll.Enabled = bConnect
        btnClearShowAll.Enabled = bConnect
        btnRead.Enabled = bConnect
        chkAutoProgress.Enabled = bConnect
        chkAutoSetRefs.Enabled = bConnect
        chkAutoShowInExcel.Enabled = bConnect

        linkLabelUseCurrentRef.Visible = bConnect
        ' On disconnect the link text is cleared, so a stale cell reference cannot be offered once
        ' a new workbook is opened.
        If (bConnect = False) Then
            linkLabelUseCurrentRef.Text = ""
        End If

        ' Auto-progress is only usable when auto-set references is usable.
        chkAutoProgress.Enabled = chkAutoSetRefs.Enabled

        ' Puts the connected icon just left of its label, with a 5-pixel gap, whatever the label's
        ' translated width.
        picConnected.Left = lblConnected.Left - picConnected.Width - 5
    End Sub

    ' Excel has closed
    Private Sub excel_Quitting() Handles excel.Quitting
        ' The wrapper's events may come in off the UI thread. Control changes are marshalled
        ' through Invoke whenever InvokeRequired reports that.
        If InvokeRequired Then
            Invoke(New Action(Sub() ConnectToExcel(False)))
        Else
            ConnectToExcel(False)
        End If
    End Sub

    Private Sub XmlExcel_Close(sender As Object, e As System.EventArgs) Handles btnClose.Click
        ' After closing the workbook, the controls are reset directly instead of waiting for a
        ' Quitting event.
        excel.Close()
        excel_Quitting()
    End Sub

    ' A single cell was clicked in Excel
    Private Sub excel_SelectionChanged(strCellRef As String) Handles excel.SelectionChanged
        ' Both branches do the same two steps in the same order: record the reference for the
        ' link, then write it into the active flow if auto-set is on.
        If InvokeRequired Then
            Invoke(New Action(Sub()
                                  SetDefaultRef(strCellRef)
                              End Sub))

            If chkAutoSetRefs.Checked Then
                Invoke(New Action(Sub()
                                      SetDataValueRefForCurrentElement(strCellRef)
                                  End Sub))
            End If
        Else
            SetDefaultRef(strCellRef)
            If chkAutoSetRefs.Checked Then
                SetDataValueRefForCurrentElement(strCellRef)
            End If
        End If
    End Sub

    Private Sub SetDefaultRef(strcellref As String)
        ' Stored so that the link can apply the same reference later, even after the Excel
        ' selection has moved on.
        strcurrentRef = strcellref
        linkLabelUseCurrentRef.Text = String.Format(Localisation.Translator.Translate("Use {0}"), strcellref)
    End Sub

    Private Sub linkLabelUseCurrentRef_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLabelUseCurrentRef.LinkClicked
        ' Applies the last cell reported by Excel. Before any cell is reported, this is the
        ' field's initial value.
        SetDataValueRefForCurrentElement(strcurrentRef)
    End Sub

    ' User clicked a cell in Excel and we want to set this cell ref for the current element
    Private Sub SetDataValueRefForCurrentElement(ByVal strCellRef As String)

        ' This flag becomes True only when a reference is actually written, and it gates both
        ' auto-progress and the refresh.
        Dim bValueSet As Boolean = False

        ' Both an active data field and its parent are needed, because the reference is held on
        ' the parent flow result and not on the field.
        If Me.dataFile.SelectedItems.ActiveDataField IsNot Nothing Then
            If Me.dataFile.SelectedItems.ActiveDataField.Parent IsNot Nothing Then

                If (dgvExcelOD.Visible) Then
                    ' Only a OdMatrixFlowResult parent takes the reference. Otherwise bValueSet
                    ' stays False, so there is no auto-progress and no refresh.
                    Dim cElement As OdMatrixFlowResult = TryCast(Me.dataFile.SelectedItems.ActiveDataField.Parent, OdMatrixFlowResult)
                    If cElement IsNot Nothing Then
                        ' The ancestor display path names the flow in the event log entry, which
                        ' is written before the value changes.
                        Dim strDescription As String = DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFile, cElement, True, False)
                        EventLogHelper.LogEvent(Me.dataFile, Translator.Translate("OD data Excel Refs"), strDescription, EnumEventType.None)
                        cElement.ExcelRef.Value = strCellRef
                        bValueSet = True
                    End If
                End If

                If (bValueSet) Then
                    If chkAutoProgress.Checked Then
                        ' Check if the end of grid has been reached
                        If dgvExcelOD.LastElementIsSelected Then
                            ' End of list
                            chkAutoSetRefs.Checked = False
                            chkAutoProgress.Checked = False
                            MsgBox(Localisation.Translator.Translate("You have reached the end of the grid"), MsgBoxStyle.Information)
                        End If

                        ' Advances only when the last element was not selected, so the grid stays
                        ' on the final cell after the end-of-grid message.
                        If (dgvExcelOD.Visible) And (Not dgvExcelOD.LastElementIsSelected) Then
                            Me.dgvExcelOD.SelectNextEditableCell()
                        End If

                    End If
                    ' The refresh makes the grid and other views show the new reference.
                    dataFile.RaiseRefresh(False, Me)
                End If

            End If
        End If

    End Sub

    Private Sub XmlExcel_Open(sender As Object, e As System.EventArgs) Handles btnOpen.Click
        ' The form disconnects first, so the Excel controls stay disabled if the checks or the
        ' open fail.
        ConnectToExcel(False)
        Dim strExcelFilePath As String
        strExcelFilePath = datafiletransyt.TransytData.FileDescription.ExcelFile.Value

        ' An empty path and a path that does not exist each stop the open with a message, before
        ' Excel is touched.
        If strExcelFilePath = "" Then
            MsgBox(Localisation.Translator.Translate("Please select an Excel spreadsheet file."), MsgBoxStyle.Critical)
            Exit Sub
        ElseIf System.IO.File.Exists(strExcelFilePath) = False Then
            MsgBox(String.Format(Localisation.Translator.Translate("File not found: '{0}'"), strExcelFilePath), MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' The controls switch to connected only after Open returns without throwing. Any
        ' exception's message is shown and the form stays disconnected.
        Try
            excel.Open(strExcelFilePath)
            ConnectToExcel(True)
            UtilityRegistry.UtilUsageTracking.TrackEvent("Excel file connected", Nothing, Nothing)

        Catch ex As Exception
            MsgBox(String.Format(Localisation.Translator.Translate("Can't open file. You must have Excel installed on this PC. {1}{1}Details: {0}"), ex.Message, vbCrLf), MsgBoxStyle.Critical)
        End Try
    End Sub

    ' Read data from Excel
    Private Sub btnRead_Click(sender As System.Object, e As System.EventArgs) Handles btnRead.Click

        ' In demo mode the read is refused with the demo message, and ReadFromExcel is not called.
        If (AppHost.ElvitroApplication.Demo) Then
            DemoMode.ShowDemoMessage()
            Exit Sub
        End If
        ReadFromExcel()
    End Sub

    ' The read behind the demo gate of the Read button.
    Friend Sub ReadFromExcel()

        If MsgBox(Localisation.Translator.Translate("This will read data from the specified cells in the Excel spreadsheet and use it to replace any existing Traffic Demand and Vehicle Mix, for all time segments and all Demand Sets.   (You can undo this operation.)   Continue?"), MsgBoxStyle.OkCancel + MsgBoxStyle.Question) = MsgBoxResult.Cancel Then
            Exit Sub
        End If
        ' The wait cursor stays up until the original demand set is restored, because every demand
        ' set selected on the way raises a refresh.
        Cursor = Cursors.WaitCursor

        Dim StartTimeSeg As Integer = 1
        ' The range runs from 1 to NumberOfTimeSegments, or is cut to segment 1 alone when
        ' bShowAllTimesegments is False.
        Dim EndTimeSeg As Integer = dataFile.TimeSegmentManager.NumberOfTimeSegments

        ' Read values for all time segments or just the current value?
        If (bShowAllTimesegments = False) Then
            EndTimeSeg = StartTimeSeg
        End If

        EventLogHelper.LogEvent(dataFile, Translator.Translate("Read data from Excel"), "", EnumEventType.None)

        Dim strBadRef As String = ""
        Dim strUnreadableSpreadsheet As String = ""
        Dim intNumRefs As Integer = 0
        Dim intNumBlank As Integer = 0
        Dim intNumUnreadableSpreadsheet As Integer = 0
        Dim cDemSet As IFrameworkDemandSet

        ' The active demand set is saved here and selected again after the loop, so the user ends
        ' on the set they started with.
        cDemSet = datafiletransyt.DemandSetManager.CurrentDataSet
        For Each cDemset2 As IFrameworkDemandSet In dataFile.Data.DemandSets.DemandSet

            ' Demand sets with UseExcel off are skipped completely, so their flows keep their
            ' current values.
            If CType(cDemset2, DemandSet).ExcelConnections.UseExcel.Value = True Then

                ' Each set is selected and a refresh raised before its flows are read and written.
                ' For example, 3 locations, 2 segments and 2 sets using Excel give 3 × 3 × 2 × 2 =
                ' 36 cells.
                datafiletransyt.DemandSetManager.SelectDemandSet(cDemset2, True, False)
                datafiletransyt.RaiseRefresh(True, Me)

                For intTimeSeg As Integer = StartTimeSeg To EndTimeSeg

                    For Each locFrom As String In listLocTo
                        For Each locTo As String In listLocTo

                            Dim strRef As String = ""
                            Dim cLcData As DataItemEditor = Nothing

                            Dim flow = odmatrix.FlowMatrix.Flowelements.Where(Function(flow2 As ODMatrixFlowMatrixFlowelement)
                                                                                  Return (flow2.FromLocation.Value = locFrom) AndAlso
                                                                                      (flow2.ToLocation.Value = locTo)
                                                                              End Function).FirstOrDefault
                            ' The reference is trimmed, so a reference made only of spaces counts
                            ' as blank.
                            strRef = flow.FlowsAndResultss(intTimeSeg).ExcelRef.Value.Trim
                            ' The editor wraps the first normal flow of the flow's segment, and
                            ' ParseAndSet writes through it below.
                            cLcData = DataItemEditorFactory.Create(dataFile, flow.FlowsAndResultss(intTimeSeg).NormalFlowss(0).NormalFlow)

                            Dim strOutValue As String = ""
                            Dim bReadOK As Boolean = True

                            ' A blank reference still writes 0 into the flow, and it is counted as
                            ' blank instead of as a success.
                            If strRef = "" Then
                                strOutValue = "0"
                                bReadOK = False
                                intNumBlank += 1
                            Else
                                Try
                                    strOutValue = excel.ReadCell(strRef)

                                    ' ReadCell returning Nothing counts as blank spreadsheet data.
                                    ' The value becomes 0 and is counted in
                                    ' intNumUnreadableSpreadsheet.
                                    If (strOutValue Is Nothing) Then
                                        strOutValue = "0"
                                        intNumUnreadableSpreadsheet += 1
                                        bReadOK = False
                                    End If
                                Catch ex As Exception
                                    strOutValue = "0"
                                    If (strBadRef = "") Then strBadRef = strRef
                                    bReadOK = False
                                End Try
                            End If

                            ' If the text does not parse, the flow is set to 0 instead, and the
                            ' first such reference is kept for the report.
                            If Not cLcData.ParseAndSet(strOutValue, True, True, False, DataItemEditor.ChangeLogMode.Automatic, False) Then
                                'Bad reference, probably, so reset to zero
                                If (strUnreadableSpreadsheet = "") Then strUnreadableSpreadsheet = strRef
                                cLcData.ParseAndSet(CStr(0), True, True, False, DataItemEditor.ChangeLogMode.Automatic, False)
                                bReadOK = False
                            End If

                            ' Only cells that were read and parsed without any fallback count as
                            ' successful reads.
                            If bReadOK Then
                                intNumRefs += 1
                            End If
                        Next
                    Next
                Next
            End If

        Next

        ' Switches back to the demand set that was active before the read and refreshes the views.
        datafiletransyt.DemandSetManager.SelectDemandSet(cDemSet, True, False)
        datafiletransyt.RaiseRefresh(True, Me)
        Cursor = Cursors.Default

        ' The report adds one paragraph for each kind of outcome that happened, in a fixed order:
        ' invalid references, invalid data, blank references, blank cells, then successes.
        Dim ReportText As String = ""

        If strBadRef <> "" Then
            ReportText += String.Format(Localisation.Translator.Translate("Some cell references are invalid, or could not be read.  Values for these items have been set to zero. First cell reference that failed:  {0}{1}{1}"), strBadRef, vbCrLf)
        End If

        If strUnreadableSpreadsheet <> "" Then
            ReportText += String.Format(Localisation.Translator.Translate("Some spreadsheet cells contain invalid data. Values for these items have been set to zero. First cell reference that failed:  {0}{1}{1}"), strUnreadableSpreadsheet, vbCrLf)
        End If

        If intNumBlank > 0 Then
            ReportText += String.Format(Localisation.Translator.Translate("{0} data items have blank cell references and have been read as zeros.{1}{1}"), intNumBlank, vbCrLf)
        End If

        If intNumUnreadableSpreadsheet > 0 Then
            ReportText += String.Format(Localisation.Translator.Translate("{0} data items have blank spreadsheet data and have been read as zeros.{1}{1}"), intNumUnreadableSpreadsheet, vbCrLf)
        End If

        If intNumRefs > 0 Then
            ReportText += String.Format(Localisation.Translator.Translate("{0} data items successfully read from Excel.{1}{1}"), intNumRefs, vbCrLf)
        End If

        MsgBox(ReportText, MsgBoxStyle.Information)

    End Sub

    ' Show all items in Excel
    Private Sub SelectAllInExcel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowAll.Click
        Cursor = Cursors.WaitCursor

        Dim StartTimeSeg As Integer = 1
        Dim EndTimeSeg As Integer = dataFile.TimeSegmentManager.NumberOfTimeSegments

        ' Highlight values for all time segments or just the current value?
        If (bShowAllTimesegments = False) Then
            EndTimeSeg = StartTimeSeg
        End If

        Dim bAnyBadRefs As Boolean = False
        Dim strBadRef As String = ""

        ' Earlier highlights are restored before new ones are written, so cells from a previous
        ' run are not left marked.
        excel.RestoreAllHighlightedCells()

        Dim cDemSetbefore As IFrameworkDemandSet = datafiletransyt.DemandSetManager.CurrentDataSet

        For Each cDemSet2 As IFrameworkDemandSet In dataFile.Data.DemandSets.DemandSet

            If CType(cDemSet2, DemandSet).ExcelConnections.UseExcel.Value = True Then

                datafiletransyt.DemandSetManager.SelectDemandSet(cDemSet2, True, False)
                dataFile.RaiseRefresh(False, Me)

                ' The demand set's unique ID goes into every cell label, so cells used by
                ' different sets can be told apart in Excel.
                Dim strupid As String = CType(dataFile.DemandSetManager.CurrentDataSet, DemandSet).UniqueID.Value

                For intTimeSeg As Integer = StartTimeSeg To EndTimeSeg

                    Dim strTimeSegRef As String
                    ' The time segment's display text is also part of each cell label.
                    strTimeSegRef = dataFile.TimeSegmentManager.FormatTimeSegment(intTimeSeg, False)

                    For Each locFrom As String In listLocTo
                        For Each locTo As String In listLocTo
                            Dim flow = odmatrix.FlowMatrix.Flowelements.Where(Function(flow2 As ODMatrixFlowMatrixFlowelement)
                                                                                  Return (flow2.FromLocation.Value = locFrom) AndAlso
                                                                                      (flow2.ToLocation.Value = locTo)
                                                                              End Function).FirstOrDefault

                            Dim strRef As String = ""
                            If dgvExcelOD.Visible Then
                                ' References are read only while the grid is visible. Otherwise
                                ' strRef stays empty and the pair is skipped.
                                strRef = flow.FlowsAndResultss(intTimeSeg).ExcelRef.Value.Trim
                            End If

                            If strRef.Trim <> "" Then

                                ' Composes the cell label from the from and to location IDs, the
                                ' time segment text and the demand set ID.
                                Dim strbasetext As String = String.Format("D{3}:{2}: {0}5-{1}", locFrom, locTo, strTimeSegRef, strupid)
                                ' The blue part grows with the segment's position in the range.
                                ' For example, with 4 segments: segment 1 gives 0, segment 3 gives
                                ' 2 × 200 / 4 = 100, and segment 4 gives 150. Later segments
                                ' therefore show a paler yellow.
                                Dim intRed As Integer = CInt(((intTimeSeg - StartTimeSeg) * 200 / (1 + EndTimeSeg - StartTimeSeg)))
                                Dim cScol As Color
                                If dgvExcelOD.Visible Then
                                    cScol = System.Drawing.Color.FromArgb(255, 255, intRed)
                                End If

                                ' Wrap in try ... catch to look for and handle invalid refs
                                Try
                                    ' Each cell is written twice: first with red and True, then,
                                    ' after a 25 ms pause, with the segment colour and False.
                                    excel.WriteCellString(strRef, strbasetext, Color.Red, Color.Red, True)
                                    System.Threading.Thread.Sleep(25)
                                    excel.WriteCellString(strRef, strbasetext, cScol, Color.Red, False)
                                Catch ex As Exception
                                    ' Failed writes are not retried. Only the first failing
                                    ' reference is kept for the message.
                                    If strBadRef = "" Then strBadRef = strRef
                                    bAnyBadRefs = True
                                End Try

                            End If
                        Next
                    Next
                Next
            End If

        Next

        ' Restores the demand set that was active before the loop.
        datafiletransyt.DemandSetManager.SelectDemandSet(cDemSetbefore, True, False)
        dataFile.RaiseRefresh(True, Me)

        Cursor = Cursors.Default
        If bAnyBadRefs Then
            MsgBox(String.Format(Localisation.Translator.Translate("Unable to write to Excel.  Either the file is read-only/protected, or else one or more cell references are invalid.  Values for these items have been ignored.   {1}{1}First cell reference that failed:  {0}"), strBadRef, vbCrLf), MsgBoxStyle.Exclamation)
        End If

        ' Clear is enabled because there are now highlights to restore.
        btnClearShowAll.Enabled = True

    End Sub

    Protected Overrides Sub OnActiveFieldChanged(ByVal sender As Object)
        MyBase.OnActiveFieldChanged(sender)

        ' Keeps the grid's selection in step with the file's active field.
        dgvExcelOD.SelectItems(True)

        ' Highlighting happens only when auto-show is on and the active field has a parent.
        If (chkAutoShowInExcel.Checked = True) AndAlso (Me.dataFile.SelectedItems.ActiveDataField IsNot Nothing) AndAlso (Me.dataFile.SelectedItems.ActiveDataField.Parent IsNot Nothing) Then
            Dim strRef As String = ""
            If (dgvExcelOD.Visible) Then
                Dim cElement As OdMatrixFlowResult = TryCast(Me.dataFile.SelectedItems.ActiveDataField.Parent, OdMatrixFlowResult)
                ' Any other kind of parent leaves strRef empty, and the empty reference is still
                ' passed on to HighlightIndividualCell.
                If cElement IsNot Nothing Then strRef = cElement.ExcelRef.Value
                ' A parent that is not OdMatrixFlowResult passes an empty reference.
                excel.HighlightIndividualCell(strRef, Color.Yellow, Color.Red)
            End If
        End If
    End Sub

    Private Sub chkAutoShowInExcel_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAutoShowInExcel.CheckedChanged
        If chkAutoShowInExcel.Checked Then
            ' Turning auto-show on highlights the active field's cell straight away. Turning it
            ' off restores the highlighted cells.
            OnActiveFieldChanged(Me)
        Else
            excel.RestoreAllHighlightedCells()
        End If
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles btnBrowseFile.Click
        Dim dlg As New OpenFileDialog
        ' The dialog opens on the current workbook path, and the path is replaced only when the
        ' user confirms with OK.
        dlg.FileName = datafiletransyt.TransytData.FileDescription.ExcelFile.Value
        dlg.Filter = "Excel files (*.xls, *.xlsx, *.xlsm)|*.xls;*.xlsx;*.xlsm|All Files (*.*)|*.*"
        Dim dr As Windows.Forms.DialogResult
        dr = dlg.ShowDialog

        If (dr = Windows.Forms.DialogResult.OK) Then
            datafiletransyt.TransytData.FileDescription.ExcelFile.Value = dlg.FileName
            ' The refresh updates the path field, because it is bound to the same data item.
            dataFile.RaiseRefresh(False, Me) ' Update XML control display
        End If
    End Sub

    Private Sub frmExcelRefs_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If bConnectedExcel Then
            ' The close is confirmed only when the user closes the form. For other close reasons,
            ' the workbook is closed without asking.
            If e.CloseReason = CloseReason.UserClosing Then
                If MsgBox(Localisation.Translator.Translate("If you close this screen, the Excel file will also close.  Do you want to close the screen?"), MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question) = MsgBoxResult.No Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            ' The workbook is closed together with the form, and the controls are reset through
            ' the same path as the Close button.
            XmlExcel_Close(Me, Nothing)
        End If
    End Sub

    Private Sub btnClearShowAll_Click(sender As System.Object, e As System.EventArgs) Handles btnClearShowAll.Click
        excel.RestoreAllHighlightedCells()
        btnClearShowAll.Enabled = False
    End Sub

    Private Sub lblClearAllRefs_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblClearAllRefs.LinkClicked
        ' After confirmation, this empties the ExcelRef of every flow element of the matrix across
        ' the segment range, for the current demand set only.
        If MsgBox(Localisation.Translator.Translate("Clear all OD and Vehicle Mix Excel references for current Demand Set?"), MsgBoxStyle.OkCancel + MsgBoxStyle.Question) = MsgBoxResult.Ok Then
            EventLogHelper.LogEvent(dataFile, Translator.Translate("Clear all Excel Refs"), "", EnumEventType.None)

            Dim StartTimeSeg As Integer = 1
            Dim EndTimeSeg As Integer = dataFile.TimeSegmentManager.NumberOfTimeSegments

            ' All time segments?
            If (bShowAllTimesegments = False) Then
                EndTimeSeg = StartTimeSeg
            End If

            For intTimeSeg As Integer = StartTimeSeg To EndTimeSeg
                For Each flow As ODMatrixFlowMatrixFlowelement In odmatrix.FlowMatrix.Flowelements
                    flow.FlowsAndResultss(intTimeSeg).ExcelRef.Value = ""
                Next
            Next

            ' Refreshing the file rebuilds the grid, so it shows the emptied references.
            dataFile.RaiseRefresh(True, Me)
        End If
    End Sub

    Private Sub trackbarColWidth_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trackbarColWidth.Scroll
        ' Rebuilding the grid is how a new trackbar width takes effect.
        LoadODRefs(odmatrix)
    End Sub

    ''' <summary>
    ''' Copies the current demand set's references and time segment settings into every demand set
    ''' that uses Excel.
    ''' </summary>
    Private Sub LinkLabelCopyIntoOtherDemandSets_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelCopyIntoOtherDemandSets.LinkClicked

        Cursor = Cursors.WaitCursor
        EventLogHelper.LogEvent(dataFile, Translator.Translate("Excel Refs: copy into other Demand Sets"), "", EnumEventType.None)

        Dim startTimeSeg As Integer = 1
        Dim EndTimeSeg As Integer = dataFile.TimeSegmentManager.NumberOfTimeSegments

        ' All time segments?
        If (bShowAllTimesegments = False) Then
            EndTimeSeg = startTimeSeg
        End If

        ' The references are snapshotted before any other demand set is selected, because the
        ' flows are read again after each selection.
        Dim array = New List(Of CopiedRefEntry)

        For intTimeSeg As Integer = startTimeSeg To EndTimeSeg
            For Each locFrom As String In listLocTo
                For Each locTo As String In listLocTo
                    Dim flow = odmatrix.FlowMatrix.Flowelements.Where(Function(flow2 As ODMatrixFlowMatrixFlowelement)
                                                                          Return (flow2.FromLocation.Value = locFrom) AndAlso
                                                                              (flow2.ToLocation.Value = locTo)
                                                                      End Function).FirstOrDefault
                    ' For example, 3 locations and 2 segments give 18 entries, one for each
                    ' segment and pair.
                    array.Add(New CopiedRefEntry With {
                        ._timeSegment = intTimeSeg,
                        ._fromLocation = locFrom,
                        ._toLocation = locTo,
                        ._excelRef = flow.FlowsAndResultss(intTimeSeg).ExcelRef.Value
                        })
                Next
            Next
        Next

        ' The original set is held both for its time segment settings, which are copied below, and
        ' to restore it at the end.
        Dim scurrentDemandSet0 = CType(dataFile.DemandSetManager.CurrentDataSet, DemandSet)
        For Each cDemandSet As IFrameworkDemandSet In dataFile.Data.DemandSets.DemandSet

            ' The source set also passes this test if it uses Excel, in which case it gets its own
            ' references written back unchanged.
            If CType(cDemandSet, DemandSet).ExcelConnections.UseExcel.Value = True Then

                datafiletransyt.DemandSetManager.SelectDemandSet(cDemandSet, True, False)
                datafiletransyt.RaiseRefresh(True, Me)

                For intTimeSeg As Integer = startTimeSeg To EndTimeSeg
                    For Each LocFrom2 As String In listLocTo
                        For Each locto2 As String In listLocTo

                            Dim cElement = odmatrix.FlowMatrix.Flowelements.Where(Function(Flow2 As ODMatrixFlowMatrixFlowelement)
                                                                                      Return (Flow2.FromLocation.Value = LocFrom2) AndAlso
                                                                                          (Flow2.ToLocation.Value = locto2)
                                                                                  End Function).FirstOrDefault
                            ' Each lookup scans the whole snapshot list. Pairs without an entry
                            ' keep their existing reference.
                            Dim refToCopy As CopiedRefEntry = array.Where(Function(data As CopiedRefEntry) data._timeSegment = intTimeSeg And data._fromLocation = LocFrom2 And data._toLocation = locto2).FirstOrDefault
                            If refToCopy IsNot Nothing Then
                                cElement.FlowsAndResultss(intTimeSeg).ExcelRef.Value = refToCopy._excelRef
                            End If
                        Next
                    Next

                Next

                ' The time segments source, the X and Y offsets and the sheet list are copied, so
                ' the target set resolves later segments the same way as the source.
                Dim timesrgconfig = CType(cDemandSet, DemandSet)
                timesrgconfig.ExcelConnections.ExcelTimeSegmentsSource.Value = scurrentDemandSet0.ExcelConnections.ExcelTimeSegmentsSource.Value
                timesrgconfig.ExcelConnections.ExcelTimeSegmentsOffsetX.Value = scurrentDemandSet0.ExcelConnections.ExcelTimeSegmentsOffsetX.Value
                timesrgconfig.ExcelConnections.ExcelTimeSegmentsOffsetY.Value = scurrentDemandSet0.ExcelConnections.ExcelTimeSegmentsOffsetY.Value
                timesrgconfig.ExcelConnections.ExcelTimeSegmentSheets.Value = scurrentDemandSet0.ExcelConnections.ExcelTimeSegmentSheets.Value

            End If
        Next

        ' Switches back to the source demand set and refreshes the views.
        datafiletransyt.DemandSetManager.SelectDemandSet(scurrentDemandSet0, True, False)
        datafiletransyt.RaiseRefresh(True, Me)
        Cursor = Cursors.Default
    End Sub

    Private Sub picHelpDemandSheets_Click(sender As System.Object, e As System.EventArgs) Handles picHelpDemandSheets.Click
        ' The message names the current demand set using the heading from its presentation rules.
        Dim strDsetName As String = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(datafiletransyt, datafiletransyt.DemandSetManager.CurrentDataSet).Heading
        MsgBox(String.Format(Translator.Translate("Enter the name of the Excel worksheet that contains data for the currently selected Demand Set ({0}). {1}{1}Leave blank to use whichever worksheet is selected in Excel."), strDsetName, vbCrLf), MsgBoxStyle.Information)
    End Sub

    Private Sub picHelpTimeSegmentsSource_Click(sender As System.Object, e As System.EventArgs) Handles picHelpTimeSegmentsSource.Click
        MsgBox(String.Format(Translator.Translate("If traffic data varies over time, there are several ways to fetch data for each time segment from Excel.{0}{0}'None / manual':  use this to manually enter a different set of addresses for each time segment, if required.{0}{0}'Separate sheets': use this if time segment data is in the same cells on different worksheets.{0}{0}'Offset': use this if the data for consecutive time segments is located in cells which are offset from the first time segment on the same sheet."), vbCrLf), MsgBoxStyle.Information)
    End Sub

    Private Sub picHelpTimeSegmentSheets_Click(sender As System.Object, e As System.EventArgs) Handles picHelpTimeSegmentSheets.Click
        MsgBox(String.Format(Translator.Translate("If time segment datasets are stored on different worksheets then enter the worksheet names here, separated by commas and starting with the worksheet for the first timesgment.  E.g. 'Sheet1, Sheet2, Sheet3'."), vbCrLf), MsgBoxStyle.Information)
    End Sub

    Private Sub picHelpXmlModeAnalysisSets_Click(sender As System.Object, e As System.EventArgs)
        MsgBox(String.Format(Translator.Translate("If fetching Vehicle Mix data (HV%) from Excel, there are several ways to do so.{0}{0}'Enter manually':  use this to manually enter addresses for HV% data.  This will automatically use the worksheet names for different demand sets or timesegments as set in the other options on this screen.{0}{0}'Offset from demand': use this if HV% data cells are located in cells that are offset from the corresponding traffic data cell."), vbCrLf), MsgBoxStyle.Information)
    End Sub

End Class
End Namespace
