' Displays model data in a Windows Forms DataGridView and writes user edits, pastes and bulk edits
' back into the model. Callers describe the grid as a map from column descriptors (SchemaColumn)
' to row descriptors (DataNodeRow) to CellFormatter objects, either directly through
' ApplyDisplayedData or through LoadDataModel, which also adds breadcrumb columns and total rows
' and columns. That map is only queued in PendingValidationState; a 1 ms timer later rebuilds the
' DataGridView from it in one place, so several requests between ticks collapse into the last one.
' Each grid cell's Tag holds its CellFormatter and each row and column Tag holds its descriptor,
' which is how the event handlers get from a cell to its DataItemEditor and to the data file's
' SelectedItems. The _updatingGrid and _suppressSelection flags mute those handlers while the grid
' is rebuilt or its selection is set by code.
Imports Framework.DataFileNS
Imports Framework.Utilities.Sorting
Imports Localisation
Imports Core
Imports Utilities
Imports ItemEditors
Imports SchemaModel
Imports App.Base
Imports App.Common
Imports App.Managers
Imports App.MatrixView
Imports App.Serialization
Imports CellFormatting
Imports GridControls
Imports DataEditorFields
Imports AuditTrail

Namespace FrameworkGui.Controls.DataGrid
Public Class DataGrid
    ''' <summary>
    ''' Shared by every DataGrid in the process and keyed by SchemaColumn.UniqueID. ColWidthChange
    ''' writes a user-set width here, and ApplyColumnWidths uses it as the fallback after this
    ''' instance's own widths, so a width chosen in one grid seeds the same column in grids built
    ''' later.
    ''' </summary>
    Shared ColWidthsDB As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Widths for this instance, keyed by UniqueID. ApplyColumnWidths reuses them as they are only
    ''' when every current column has an entry; otherwise it auto-sizes.
    ''' </summary>
    Private ColWidthsThisSession As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
    ''' <summary>
    ''' The state the grid currently shows. SetupDataGrid replaces it at the end of each rebuild,
    ''' and ReSortGridByDataItems and SetReadOnlyState walk it to find rows and cells.
    ''' </summary>
    Private DisplayedValidationState As Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter)) = New Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))
    ''' <summary>
    ''' The queued state, Nothing until first queued. NoClickChange is only set True together with
    ''' assigning this field, so the timer never reads it while it is Nothing.
    ''' </summary>
    Private PendingValidationState As Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))

    ''' <summary>
    ''' Raised for a cell after its formatter has styled it, after SetReadOnlyState has locked it,
    ''' and when a validated cell's value changes, so the host can adjust the cell's look last.
    ''' </summary>
    Public Delegate Sub SetupCellStyleHandler(ByVal cell As System.Windows.Forms.DataGridViewCell)
    Public Event GridColsChange()
    Public Event GridRowsChange()
    ''' <summary>
    ''' Raised from OnSelectionChanged with the editors of the selected validated cells;
    ''' GridSelectedRowsChange below carries the data nodes of the selected rows.
    ''' </summary>
    Public Event GridSelectedCellChange(ByVal items As List(Of DataItemEditor))
    Public Event GridSelectedRowsChange(ByVal items As List(Of IModelObject))
    ''' <summary>
    ''' Raised at the end of ApplyColumnWidths, once all column widths and row heights are set.
    ''' </summary>
    Public Event GridSpecialResize(ByVal dgv As DataGridView)
    Public Event SetupCellStyle As SetupCellStyleHandler
    Public Event CellDoubleClick(ByVal cell As CellFormatter)

    ''' <summary>
    ''' When True, FormatDataGrid picks 7 or 8 point cell text from the window font settings; when
    ''' False, _defaultFontSize is used for both headers and cells.
    ''' </summary>
    Public _useDefaultFont As Boolean = True
    Public _defaultFontSize As Integer = 7
    ''' <summary>
    ''' Text shown by lblMessage in place of the grid while the control is disabled.
    ''' </summary>
    Public DefaultGridString As String = "GRID DISABLED"
    ''' <summary>
    ''' Width given to every column except the first when ApplyColumnWidths runs in TableMode.
    ''' </summary>
    Public _otherColumnWidth As Integer
    ''' <summary>
    ''' When True, the next timer rebuild calls SelectItems(False) and then clears it.
    ''' </summary>
    Protected _pendingRefresh As Boolean = False
    ''' <summary>
    ''' Node type that NodeMatchFilter and IsAncestor treat as never matching, so neither a node of
    ''' this type nor any ancestor above such a node gets selected.
    ''' </summary>
    Public _ignoredItemType As Type = Nothing
    Protected WithEvents _dataFile As DataFile
    ''' <summary>
    ''' Set while code changes the selection or current cell, so OnSelectionChanged does not push
    ''' that change back to the data file.
    ''' </summary>
    Protected _suppressSelection As Boolean = False
    ''' <summary>
    ''' True from ApplyDisplayedData until the timer tick that follows, and throughout
    ''' SetupDataGrid; most grid event handlers exit at once while it is set.
    ''' </summary>
    Protected _updatingGrid As Boolean = False
    ''' <summary>
    ''' True while a queued state is waiting for the timer. Copy and PasteFromText pump messages
    ''' until the tick clears it, so they work on the rebuilt grid.
    ''' </summary>
    Private NoClickChange As Boolean = False
    ''' <summary>
    ''' Cell under the last right click; mnuPaste_Click pastes with this cell as the top-left
    ''' corner.
    ''' </summary>
    Private _rightClickedCell As System.Windows.Forms.DataGridViewCell
    ''' <summary>
    ''' Cleared by SetReadOnlyState(True). When False, selection is not pushed to the data file, and
    ''' cell validation passes it negated to ParseAndSet.
    ''' </summary>
    Public Property AllowProgramUpdates As Boolean = True
    ''' <summary>
    ''' When True, LoadDataModel puts one header column per ancestor of the rows in front of the
    ''' data columns.
    ''' </summary>
    Public Property DisplayBreadcrumb As Boolean = True
    ''' <summary>
    ''' 0 keeps every ancestor; N drops entries from the front of each ancestor chain until N
    ''' remain.
    ''' </summary>
    Public Property DisplayBreadcrumbDepth As Integer = 0
    ''' <summary>
    ''' Transposes the grid: ApplyDisplayedData turns columns into rows and rows into columns, hides
    ''' both header strips, and puts the column titles into the first column.
    ''' </summary>
    Public Property TableMode As Boolean = False
    ''' <summary>
    ''' Set when CellValidating rejects an edit and cleared by the next edit that is accepted.
    ''' </summary>
    Private DataGridHasUserError As Boolean = False
    ''' <summary>
    ''' When False, Copy leaves out Note and Total cells, and PasteFromText expects one line fewer
    ''' because the total row is not in the text.
    ''' </summary>
    Public Property IncludeTotalsInCopyPaste As Boolean = True
    ''' <summary>
    ''' Guard against re-entering the tick handler while it runs, for example when a handler raised
    ''' during the rebuild pumps messages.
    ''' </summary>
    Private Timer_Inactive As Boolean = False
    ''' <summary>
    ''' UniqueID of the column the user sorted last; empty means no user sort is applied.
    ''' </summary>
    Private PrevSortedColUniqueID As String = ""
    Private CurrentSortOrder As GenericComparer.SortingOrder
    ''' <summary>
    ''' Set by SetReadOnlyState(True). Blocks Ctrl+V and also stops the timer from rebuilding, so a
    ''' locked grid keeps its locked cells.
    ''' </summary>
    Protected _pasteBlocked As Boolean = False
    ''' <summary>
    ''' -1 means not read yet; DpiY fills it on first use.
    ''' </summary>
    Private _dpiY As Double = -1
    ''' <summary>
    ''' Fonts created and owned by this control; FormatDataGrid disposes each one after assigning
    ''' its replacement.
    ''' </summary>
    Private _gridHeaderFont As Font
    Private _gridCellFont As Font

    ''' <summary>
    ''' Hit-tests a point in the DataGridView's client coordinates and returns the CellFormatter
    ''' stored in that cell's Tag, or Nothing when the cell has no formatter.
    ''' </summary>
    Default Public ReadOnly Property Cell(ByVal X As Integer, ByVal y As Integer) As CellFormatter
        Get
            Dim hit As DataGridView.HitTestInfo = Me._datagridview.HitTest(X, y)
            Dim colnum As Integer = hit.ColumnIndex
            Dim rownum As Integer = hit.RowIndex
            Dim gridCell As DataGridViewCell = Me._datagridview.Rows(rownum).Cells(colnum)
            If gridCell.Tag Is Nothing Then
                Return Nothing
            Else
                Return CType(gridCell.Tag, CellFormatter)
            End If
        End Get
    End Property

    Public ReadOnly Property HasCurrentValidationError() As Boolean
        Get
            Return Me.DataGridHasUserError
        End Get
    End Property

    ''' <summary>
    ''' Builds tab-separated text with rows separated by CRLF and no trailing newline. The requested
    ''' cells pick rows and columns independently: a row is written if any requested cell is in it,
    ''' and within it every column holding any requested cell. For example, requesting (row 0,
    ''' column 1) and (row 2, column 3) writes rows 0 and 2, each with columns 1 and 3. A header
    ''' line is written only when the whole grid is copied and headers are visible.
    ''' </summary>
    Public ReadOnly Property Copy(Optional ByVal cells As IList(Of DataGridViewCell) = Nothing) As String
        Get
            Dim AllCellsCaptured As Boolean = False
            ' Pumps messages until the timer has applied any queued state, so the copy reflects
            ' the rebuilt grid.
            Do
                Application.DoEvents()
            Loop While Me.NoClickChange
            ' Nothing means the whole grid: every cell is collected, and only in this case is the
            ' header line written.
            If cells Is Nothing Then
                AllCellsCaptured = True
                cells = New List(Of DataGridViewCell)
                For Each row As DataGridViewRow In Me._datagridview.Rows
                    For Each cell As DataGridViewCell In row.Cells
                        cells.Add(cell)
                    Next
                Next
            End If
            ' Validates the child controls before values are read, so an edit still in progress
            ' goes through CellValidating first.
            Me.ValidateChildren()
            ' A grid with no columns yields a fixed text, which PasteFromText recognises and
            ' ignores.
            If Me._datagridview.Columns.Count = 0 Then
                Return Translator.Translate("No Data")
            End If
            Dim firstColumn As Boolean = True
            Dim output As String = ""
            If Me._datagridview.ColumnHeadersVisible Then
                If AllCellsCaptured Then
                    firstColumn = True
                    For Each col As DataGridViewColumn In Me._datagridview.Columns
                        ' A header is written only for columns that hold at least one requested
                        ' cell, matching the columns written for each row below.
                        If (cells.Where(Function(ic As DataGridViewCell) ic.ColumnIndex = col.Index).Count > 0) Then
                            If (Not firstColumn) Then
                                output = output & vbTab
                            End If
                            firstColumn = False
                            output = output & makeXMLCopySafe(col.HeaderText)
                        End If
                    Next
                    output = output & vbCrLf
                End If
            End If
            Dim firstRow As Boolean = True
            For Each row As DataGridViewRow In Me._datagridview.Rows
                If (cells.Where(Function(ic As DataGridViewCell) ic.RowIndex = row.Index).Count > 0) Then
                    firstColumn = True
                    If (Not firstRow) Then
                        output = output & vbCrLf
                    End If
                    firstRow = False
                    For Each cell As DataGridViewCell In row.Cells
                        If (cells.Where(Function(ic As DataGridViewCell) ic.ColumnIndex = cell.ColumnIndex).Count > 0) Then
                            ' With IncludeTotalsInCopyPaste False, Note and Total cells are
                            ' skipped, so the Total label and the total values are left out of
                            ' each row.
                            If (IncludeTotalsInCopyPaste Or ((Not TypeOf (cell.Tag) Is NoteCellFormatter) And (Not TypeOf (cell.Tag) Is TotalCellFormatter))) Then
                                If (Not firstColumn) Then
                                    output = output & vbTab
                                End If
                                firstColumn = False
                                output = output & makeXMLCopySafe(CStr(cell.Value))
                            End If
                        End If
                    Next
                End If
            Next
            Return output
        End Get
    End Property
    ''' <summary>
    ''' Replaces CRLF and tab with a space so a value cannot break the row and column structure; for
    ''' example "a&lt;tab&gt;b" becomes "a b". Nothing becomes an empty string.
    ''' </summary>
    Private Function makeXMLCopySafe(ByVal s As String) As String
        If s Is Nothing Then
            Return ""
        End If
        Return s.Replace(vbCrLf, " ").Replace(vbTab, " ")

    End Function
    ''' <summary>
    ''' Writes clipboard text into the grid through each cell's validator. With PasteData False the
    ''' text is treated as a copy of the whole grid: lines map to rows from the top, and fields map
    ''' to columns by header text when headers are visible, or by position when they are not. With
    ''' PasteData True, line k goes to row PasteStartROW + k and field j to column PasteStartColumn
    ''' + j. Only cells whose formatter is a ValidatedCellFormatter in an editable, non-result state
    ''' are written.
    ''' </summary>
    Public Sub PasteFromText(ByVal pasteText As String, ByVal PasteData As Boolean, ByVal PasteStartColumn As Integer, ByVal PasteStartROW As Integer)
        Dim AllCaptured As Boolean = False
        Do
            Application.DoEvents()
        Loop While Me.NoClickChange
        ' Ignores the fixed text that Copy returns for a grid without columns.
        If pasteText = Translator.Translate("No Data") Then
            Exit Sub
        End If
        ' A limit of -1 means no limit on the number of pieces.
        Dim rows As List(Of String) = Split(pasteText, vbCrLf, -1, CompareMethod.Text).ToList
        ' Drops trailing empty lines; for example, text ending in CRLF splits into a final empty
        ' element.
        While rows.Count > 0
            If rows.Last = "" Then
                rows.RemoveAt(rows.Count - 1)
            Else
                Exit While
            End If
        End While
        If (rows.Count = 0) Then
            Exit Sub
        End If

        Dim thisrow As Integer = 0
        Dim firstRowCells() As String = Split(rows(0), vbTab, -1, CompareMethod.Text)

        If AllCaptured Then
            ' If the grid header is visible, does the column count match the clipboard?
            Dim pasteWidth As Integer = firstRowCells.Length
            Dim gridWidth As Integer = Me._datagridview.Columns.Count - PasteStartColumn
            If Not Me.IncludeTotalsInCopyPaste Then
                gridWidth -= 1
            End If
            If Not gridWidth = pasteWidth Then
                If Not PasteData Then
                    MsgBox(String.Format(Translator.Translate("Column headers do not match, found {0} expected {1}"), pasteWidth, gridWidth), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
                    Exit Sub
                Else
                    If gridWidth < pasteWidth Then
                        MsgBox(String.Format(Translator.Translate("Insufficient columns to paste data, found {0} expected {1}"), pasteWidth, gridWidth), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
                        Exit Sub
                    End If

                End If
            End If


        End If
        ' Number of lines the grid can take: the rows from the start row, plus one for a header
        ' line when headers are visible, minus one when totals are excluded. For example, 10 rows,
        ' start row 0, headers visible and totals included give 11.
        Dim pasteLength As Integer = Me._datagridview.Rows.Count - PasteStartROW
        If Me._datagridview.ColumnHeadersVisible Then
            pasteLength += 1
        End If
        If (Not Me.IncludeTotalsInCopyPaste) Then
            pasteLength -= 1
        End If
        ' Surplus lines are dropped rather than refused, so after this loop the list is never
        ' longer than pasteLength.
        Do While rows.Count > pasteLength
            rows.RemoveAt(rows.Count - 1)
        Loop
        ' A whole-grid paste must supply exactly the expected number of lines; fewer is refused
        ' with a message and nothing is written.
        If rows.Count <> pasteLength AndAlso Not PasteData Then
            MsgBox(String.Format(Translator.Translate("Number of rows does not match, found {0} expected {1}"), rows.Count, pasteLength), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
            Exit Sub
        End If
        If (rows.Count > pasteLength) Then
            If (PasteData) Then
                MsgBox(String.Format(Translator.Translate("Insufficient rows to paste data, found {0} expected {1}"), rows.Count, pasteLength), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
                Exit Sub
            End If
        End If

        ' Steps past the header line for the header-matching path; the positional path below
        ' resets this to 0.
        If Me._datagridview.ColumnHeadersVisible Then

            If AllCaptured Then
                Dim x As Integer = 0
                For Each col As DataGridViewColumn In Me._datagridview.Columns
                    Dim foundHeader As String = firstRowCells(x)
                    Dim expectedHeader As String = col.HeaderText


                    If Not foundHeader = expectedHeader Then
                        MsgBox(String.Format(Translator.Translate("Column Headers do not match, found {0} expected {1}"), foundHeader, expectedHeader), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
                        Exit Sub
                    End If
                    x += 1
                Next
            End If
            thisrow += 1
        End If
        ' Whole-grid paste: each grid row takes the next line in order.
        If (AllCaptured = False) AndAlso (Not PasteData) Then

            For Each Row As DataGridViewRow In Me._datagridview.Rows
                Dim thisrowCells() As String = Split(rows(thisrow), vbTab, -1, CompareMethod.Text)
                ' With headers visible, each cell finds its field by looking up its column's
                ' header text in the first line. For example, if the first line is
                ' "Name<tab>Flow", a grid column titled Flow takes field 1 of every data line.
                If Me._datagridview.ColumnHeadersVisible Then
                    Dim thiscell As Integer = 0
                    For Each CELL As DataGridViewCell In Row.Cells
                        Dim oc As DataGridViewColumn = CELL.OwningColumn
                        If TypeOf (CELL.Tag) Is ValidatedCellFormatter Then
                            Dim owner As ValidatedCellFormatter = CELL.Tag
                            Dim state As FieldDisplayState = owner.validator.State
                            If state.IsEditable And Not state.IsResult Then
                                Dim FoundIt As Boolean = False
                                Dim x As Integer = 0
                                ' Exit For leaves x at the matching index; if there is no match,
                                ' FoundIt stays False.
                                For x = 0 To UBound(firstRowCells)
                                    If firstRowCells(x) = oc.HeaderText Then
                                        FoundIt = True
                                        Exit For
                                    End If
                                Next
                                ' Cells whose header is absent from the first line, or whose line
                                ' is too short, are left unchanged.
                                If FoundIt = False OrElse x > UBound(thisrowCells) Then
                                    Continue For
                                End If
                                Dim str As String = thisrowCells(x)

                                ' The result is not checked, so a rejected value leaves that cell
                                ' unchanged and the paste carries on with the rest.
                                owner.validator.ParseAndSet(str, True, True, False, DataItemEditor.ChangeLogMode.Automatic, False)
                            End If
                        End If
                        thiscell += 1
                    Next
                Else

                    ' Without headers, field i of a line goes to the cell in column i, and cells
                    ' beyond the last field are skipped.
                    For Each CELL As DataGridViewCell In Row.Cells
                        If TypeOf (CELL.Tag) Is ValidatedCellFormatter Then
                            Dim owner As ValidatedCellFormatter = CELL.Tag
                            Dim state As FieldDisplayState = owner.validator.State
                            If state.IsEditable And Not state.IsResult AndAlso CELL.ColumnIndex <= thisrowCells.GetUpperBound(0) Then
                                Dim str As String = thisrowCells(CELL.ColumnIndex)
                                owner.validator.ParseAndSet(str, True, True, False, DataItemEditor.ChangeLogMode.Automatic, False)
                            End If
                        End If
                    Next

                End If
                thisrow += 1

                ' Stops once the expected lines are used up; for example, with totals excluded,
                ' the last grid row (the total row) is left untouched.
                If (thisrow >= pasteLength) Then
                    Exit For
                End If
            Next
        Else
            ' Positional paste: the block is clipped at the grid's last row and last column. For
            ' example, 2 lines of 3 fields pasted at row 4, column 1 fill rows 4 to 5 and columns
            ' 1 to 3.
            thisrow = 0
            For row As Integer = PasteStartROW To PasteStartROW + rows.Count - 1
                If row >= Me._datagridview.Rows.Count Then Exit For
                Dim mrow As DataGridViewRow = Me._datagridview.Rows(row)
                Dim thisrowCells As List(Of String) = Split(rows(thisrow), vbTab, -1, CompareMethod.Text).ToList
                Dim thiscell As Integer = 0
                For cellIndex As Integer = PasteStartColumn To PasteStartColumn + thisrowCells.Count - 1
                    If cellIndex >= mrow.Cells.Count Then Exit For
                    Dim mcell As DataGridViewCell = mrow.Cells(cellIndex)
                    Dim oc As DataGridViewColumn = mcell.OwningColumn
                    If TypeOf (mcell.Tag) Is ValidatedCellFormatter Then
                        Dim owner As ValidatedCellFormatter = mcell.Tag
                        Dim state As FieldDisplayState = owner.validator.State
                        If state.IsEditable And Not state.IsResult Then
                            owner.validator.ParseAndSet(thisrowCells(thiscell), True, True, False, DataItemEditor.ChangeLogMode.Automatic, False)
                        End If
                    End If
                    thiscell += 1
                Next
                thisrow += 1
            Next


        End If
        ' One refresh is raised on the data file after all cells have been written.
        Me._dataFile.RaiseRefresh(True, Nothing)
    End Sub
    ''' <summary>
    ''' Whole-grid paste with header matching, starting at the top-left cell; Browsable(False) hides
    ''' it from the designer's property grid.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public WriteOnly Property Paste() As String
        Set(ByVal value As String)
            Me.PasteFromText(value, False, 0, 0)

        End Set
    End Property
    ''' <summary>
    ''' Must be called before ApplyDisplayedData, which throws while no data file is set. It also
    ''' applies the grid options and the tooltip timings.
    ''' </summary>
    Public Sub SetDataFile(ByVal pdataFile As DataFile)
        Me._dataFile = pdataFile
        Me.SetupDataGrid()
    End Sub
    ''' <summary>
    ''' Queues a state for the timer to display and mutes the grid handlers until then. In TableMode
    ''' the state is transposed first: each original column becomes a row, each original row becomes
    ''' a column, and a new first column holds the original column titles. For example, 3 columns by
    ''' 2 rows become 3 rows by 3 columns (1 label column plus 2).
    ''' </summary>
    Public Sub ApplyDisplayedData(ByVal pState As Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter)))
        If Me._dataFile Is Nothing Then
            Throw New Exception("NO DATA FILE SET!")
        End If

        If Me.TableMode Then
            Dim NewState As New Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))
            Dim rows As New Dictionary(Of DataNodeRow, SchemaColumn)
            Dim sectnnodes As New Dictionary(Of SchemaColumn, DataNodeRow)
            ' One new row descriptor per original column, with no data node behind it.
            For Each sect In pState.Keys
                sectnnodes.Add(sect, New DataNodeRow(Nothing))
            Next
            ' The row set is read from the first column only, so every column must hold the same
            ' DataNodeRow keys; otherwise the lookup further down throws.
            For Each frst In pState.Keys
                For Each frstschemaitem In pState(frst).Keys
                    rows.Add(frstschemaitem, New SchemaColumn(Me._dataFile, ""))
                Next
                Exit For
            Next
            ' Adds the label column only when there is at least one row; each cell shows the title
            ' of the original column for that new row.
            For Each nulrow In rows.Keys
                Dim ds As New Dictionary(Of DataNodeRow, CellFormatter)
                For Each colschm In sectnnodes.Keys
                    ds.Add(sectnnodes(colschm), New HeaderCellFormatter(colschm._title))
                Next
                NewState.Add(New SchemaColumn(Me._dataFile, ""), ds)
                Exit For
            Next
            ' Each original row becomes a column whose cells are that row's formatters, taken from
            ' each original column in turn.
            For Each rowschm In rows.Keys
                Dim ds As New Dictionary(Of DataNodeRow, CellFormatter)
                For Each colschm In sectnnodes.Keys
                    ds.Add(sectnnodes(colschm), pState(colschm)(rowschm))
                Next
                NewState.Add(rows(rowschm), ds)
            Next
            ' Both header strips are hidden because the labels now sit in the first column.
            Me._datagridview.RowHeadersVisible = False
            Me._datagridview.ColumnHeadersVisible = False
            Me._datagridview.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            Me.PendingValidationState = NewState
        Else
            Me._datagridview.RowHeadersVisible = True
            Me._datagridview.ColumnHeadersVisible = True
            Me._datagridview.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            Me.PendingValidationState = pState
        End If
        ' Tells the timer that a state is waiting and keeps the grid handlers quiet until it is
        ' applied.
        Me.NoClickChange = True
        Me._updatingGrid = True
    End Sub
    ''' <summary>
    ''' Builds a display state from column and row descriptors and queues it with
    ''' ApplyDisplayedData. In order it adds the breadcrumb columns, one column per column
    ''' descriptor with a ValidatedCellFormatter for each row, a total row if ColumnTotalling asks
    ''' for one, and then a Total column if RowTotalling asks for one.
    ''' </summary>
    Public Sub LoadDataModel(ByVal ColumnControllers As List(Of SchemaColumn), ByVal rowControllers As List(Of DataNodeRow), ByVal ColumnTotalling As MarkerStyle, ByVal RowTotalling As MarkerStyle)
        Dim mNewState As New Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))
        ' Breadcrumbs are built only when there is at least one row.
        If Me.DisplayBreadcrumb And rowControllers.Count > 0 Then
            Dim breabcrumb As New Dictionary(Of DataNodeRow, List(Of IModelObject))
            For Each brcrmbcnt In rowControllers
                breabcrumb.Add(brcrmbcnt, DataModelUtilities.UtilDataModelDisplay.GetAncestorChain(brcrmbcnt._dataNode, False))
            Next
            ' This is the same list object as the first row's chain, so trimming it also trims
            ' that entry, and the first row's chain sets how many crumb columns are made.
            Dim zerocrumbvalues As List(Of IModelObject) = breabcrumb(rowControllers(0))

            If (Me.DisplayBreadcrumbDepth <> 0) Then
                While zerocrumbvalues.Count > Me.DisplayBreadcrumbDepth
                    zerocrumbvalues.RemoveAt(0)
                End While
                For Each rwcnt In rowControllers
                    While breabcrumb(rwcnt).Count > (Me.DisplayBreadcrumbDepth)
                        breabcrumb(rwcnt).RemoveAt(0)

                    End While
                Next
            End If
            ' Any exception ends breadcrumb building without a message, and the crumb columns
            ' already added stay; for example, a row whose chain is shorter than the first row's
            ' fails at index bdcntr.
            Try
                Dim bdcntr As Integer = 0
                For Each crs In zerocrumbvalues
                    Dim sectn As SchemaElement = crs.Schema
                    Dim crumbColumn As New SchemaColumn(Me._dataFile, sectn, "")
                    Dim dl As New Dictionary(Of DataNodeRow, CellFormatter)
                    For Each rws In rowControllers
                        ' Each cell shows the presentation text of that row's ancestor at depth
                        ' bdcntr.
                        Dim tw As String = DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(Me._dataFile, breabcrumb(rws)(bdcntr), False)
                        Dim cell As New HeaderCellFormatter(tw)
                        dl.Add(rws, cell)
                    Next
                    bdcntr += 1
                    mNewState.Add(crumbColumn, dl)
                Next
            Catch
            End Try
        End If

        For Each colcntr In ColumnControllers

            Dim ds As New Dictionary(Of DataNodeRow, CellFormatter)
            For Each rwcntr In rowControllers
                ' Each cell edits the item that the column's xPath selects under the row's data
                ' node.
                Dim schm6 As DataItemEditor = DataItemEditorFactory.Create(Me._dataFile, DataModelUtilities.UtilDataModelXPathHelper.SelectKey(rwcntr._dataNode, colcntr._xPath))

                Dim owner As New ValidatedCellFormatter(Me._dataFile, schm6)
                ds.Add(rwcntr, owner)

            Next
            mNewState.Add(colcntr, ds)
        Next
        ' Adds one row, keyed by a single shared DataNodeRow, to every column. The flag starts
        ' True and is reset to False after each column, so only the first column can get the
        ' "Total" note, and only if all its cells are headers. Every later column gets a
        ' TotalCellFormatter over its non-header cells, even an empty list.
        If ColumnTotalling <> MarkerStyle.HideTotals Then
            Dim ValColumnTotaltag As New DataNodeRow(Nothing)
            Dim ColumnHasTotalling As Boolean = True
            For Each datafld In mNewState.Keys
                Dim fldValidators As New List(Of CellFormatter)
                For Each datarow In mNewState(datafld).Keys
                    Dim ValFLD As CellFormatter = mNewState(datafld)(datarow)
                    If Not TypeOf (ValFLD) Is HeaderCellFormatter Then
                        fldValidators.Add(ValFLD)
                        ColumnHasTotalling = False
                    End If
                Next

                If ColumnHasTotalling Then
                    mNewState(datafld).Add(ValColumnTotaltag, New NoteCellFormatter(New NoteText((Translator.Translate("Total")))))
                Else
                    mNewState(datafld).Add(ValColumnTotaltag, New TotalCellFormatter(Me._dataFile, ColumnTotalling, fldValidators))
                End If
                ColumnHasTotalling = False
            Next
        End If
        ' Adds a "Total" column with one TotalCellFormatter per row, taken over that row's
        ' non-header cells in every column. When a total row was added above, its corner cell
        ' totals the column-total cells and any note cell. This needs at least one column: the row
        ' keys come from the first column.
        If RowTotalling <> MarkerStyle.HideTotals Then
            Dim rwvd As New SchemaColumn(Me._dataFile, (Translator.Translate("Total")))
            Dim datafld As SchemaColumn = Nothing
            For Each datafld In mNewState.Keys
                Exit For
            Next
            Dim streetfld As New Dictionary(Of DataNodeRow, CellFormatter)

            For Each dfc In mNewState(datafld).Keys

                Dim fldValidators0 As New List(Of CellFormatter)
                For Each rwc In mNewState.Keys
                    Dim ValFLD As CellFormatter = mNewState(rwc)(dfc)
                    If Not TypeOf (ValFLD) Is HeaderCellFormatter Then
                        fldValidators0.Add(ValFLD)
                    End If
                Next
                streetfld.Add(dfc, New TotalCellFormatter(Me._dataFile, RowTotalling, fldValidators0))

            Next
            mNewState.Add(rwvd, streetfld)
        End If


        Me.ApplyDisplayedData(mNewState)
    End Sub
    ''' <summary>
    ''' The refresh timer is started here with a 1 ms interval; until a state is queued, each tick
    ''' only clears the flags.
    ''' </summary>
    Public Sub New()


        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me._refreshTimer.Interval = 1
        Me._refreshTimer.Enabled = True
        ' Add any initialization after the InitializeComponent() call.
        Me._datagridview.Dock = DockStyle.Fill

        Me._datagridview.BringToFront()
        Me.DoubleBuffered = True
        Me._datagridview.AllowUserToAddRows = False
        Me._datagridview.AllowUserToDeleteRows = False
        Me._datagridview.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        Me._datagridview.AllowUserToResizeRows = False
        Me._datagridview.ColumnHeadersDefaultCellStyle.Font = New Font(("Tahoma"), 7, FontStyle.Regular)
        Me._datagridview.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
        Me._datagridview.RowHeadersVisible = True
        Me._datagridview.AllowUserToOrderColumns = True
        Me._datagridview.AllowUserToResizeColumns = True


        Me._datagridview.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me._datagridview.RowHeadersWidth = 30
        Me._datagridview.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me._datagridview.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub
    Private Sub UnlinkDataFile()
        Me._dataFile = Nothing
    End Sub
    ''' <summary>
    ''' Copies the whole grid to the clipboard; in demo mode a message is shown instead.
    ''' </summary>
    Private Sub ctxCopy_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxCopy.Click
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Exit Sub
        End If

        System.Windows.Forms.Clipboard.Clear()
        Dim paste As String = Me.Copy
        System.Windows.Forms.Clipboard.SetText(paste)
    End Sub
    ''' <summary>
    ''' Logs the paste and then pastes the clipboard over the whole grid through the Paste property;
    ''' in demo mode a message is shown instead.
    ''' </summary>
    Private Sub ctxPAste_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxPaste.Click
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Exit Sub
        End If
        EventLogHelper.LogEvent(Me._dataFile, Translator.Translate("Data Grid - Paste"), "", EventLogging.EnumEventType.None)
        Dim str As String = System.Windows.Forms.Clipboard.GetText()
        Me.Paste = str
    End Sub
    ''' <summary>
    ''' Re-applies the grid options used on each data file change and sets up the shared tooltip.
    ''' Cell tooltips are turned off; tooltips come from _tooltip in the mouse handlers.
    ''' </summary>
    Private Sub SetupDataGrid()
        Me._datagridview.AllowUserToAddRows = False
        Me._datagridview.AllowUserToDeleteRows = False
        Me._datagridview.RowHeadersVisible = True
        Me._datagridview.AllowUserToOrderColumns = True
        Me._datagridview.AllowUserToResizeColumns = True
        Me._datagridview.AllowUserToResizeRows = False
        Me._datagridview.ShowCellToolTips = False
        Me._datagridview.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        Me._datagridview.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True


        Me._datagridview.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me._datagridview.RowHeadersWidth = 30
        Me._datagridview.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me._datagridview.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Me._tooltip.InitialDelay = 1000
        Me._tooltip.AutoPopDelay = 5000
        Me._tooltip.ReshowDelay = 500
        Me._tooltip.IsBalloon = True
        Me._tooltip.ToolTipIcon = ToolTipIcon.Info
        Me._tooltip.ShowAlways = False

    End Sub
    ''' <summary>
    ''' Applies the queued state on the UI thread. The flags are cleared at the end of every tick,
    ''' whether or not a rebuild happened.
    ''' </summary>
    Private Sub RefreshViewTimer(ByVal sender As Object, ByVal e As System.EventArgs) Handles _refreshTimer.Tick
        If Me.Timer_Inactive = True Then Exit Sub
        Me.Timer_Inactive = True

        ' Follows Enabled. When disabled, the label with DefaultGridString replaces the grid, and
        ' an empty state is queued so the grid is emptied on this same tick. Not while the form
        ' itself is disabled: Mono disables every open form while a modal box is up, where .NET
        ' keeps the grid enabled.
        If Me.Visible AndAlso Me.Enabled <> Me._datagridview.Visible AndAlso Me.ParentForm.Enabled Then
            Me.lblMessage.Text = Me.DefaultGridString
            Me._datagridview.Visible = Me.Enabled
            Me.lblMessage.Visible = Not Me.Enabled
            If Not Me.Enabled Then
                Me.NoClickChange = True
                Me.PendingValidationState = New Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))
            End If
        End If


        ' Rebuilds only when a state is queued, pasting is not blocked, and every queued row node
        ' and item is still in the file. Otherwise the queued state is dropped, not retried,
        ' because NoClickChange is cleared below either way.
        If Me.NoClickChange And Not Me._pasteBlocked AndAlso Me.HasSchemaDefinitionChanged() Then
            Me.SetupDataGrid(Me.PendingValidationState)
            ' The rebuild can move the current cell, so it is put back at the grid's remembered
            ' location.
            Me.RestoreCurrentCell()
            If Me._pendingRefresh Then
                Me.SelectItems(False)
                Me._pendingRefresh = False
            End If
        End If
        ' Clearing these releases the message loops in Copy and PasteFromText and re-enables the
        ' grid handlers.
        Me._updatingGrid = False
        Me.NoClickChange = False
        Me.Timer_Inactive = False
    End Sub


    ''' <summary>
    ''' Returns False as soon as a row's data node is detached from the file's root or a validated
    ''' cell's item lies outside the data root, and True otherwise, including for an empty state.
    ''' Rows without a data node, such as total rows and TableMode rows, are not checked.
    ''' </summary>
    Private Function HasSchemaDefinitionChanged() As Boolean
        For Each rowCells In PendingValidationState.Values
            For Each rowNode In rowCells.Keys
                If rowNode._dataNode Is Nothing = False AndAlso (DataModelUtilities.UtilDataModel.IsDetachedFromRoot(_dataFile, rowNode._dataNode)) Then
                    Return False
                End If
            Next
            For Each c As CellFormatter In rowCells.Values
                If TypeOf c Is ValidatedCellFormatter AndAlso (DataModelUtilities.UtilDataModel.IsOutsideDataRoot(Me._dataFile, CType(c, ValidatedCellFormatter).validator.DataItem)) Then
                    Return False
                End If
            Next

        Next

        Return True

    End Function
    ''' <summary>
    ''' Sets CurrentCell back to the grid's CurrentLocation after a rebuild if it is still in range,
    ''' with selection events muted; any error while setting it is ignored.
    ''' </summary>
    Protected Sub RestoreCurrentCell()
        If Me._datagridview.RowCount = 0 Or Me._datagridview.ColumnCount = 0 Then Exit Sub
        If Me._datagridview.CurrentLocation.Y >= Me._datagridview.RowCount Or Me._datagridview.CurrentLocation.X >= Me._datagridview.ColumnCount Then Exit Sub
        Try
            Me._suppressSelection = True
            Me._datagridview.CurrentCell = Me._datagridview.Item(Me._datagridview.CurrentLocation.X, Me._datagridview.CurrentLocation.Y)
            Me._suppressSelection = False
        Catch
        End Try
    End Sub
    Private Sub CellToolTipTextNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellToolTipTextNeededEventArgs) Handles _datagridview.CellToolTipTextNeeded
        e.ToolTipText = "HOER"
    End Sub
    ''' <summary>
    ''' Shows the info-icon tooltip and a hand cursor when the icon can be clicked. Static locals
    ''' keep their values per instance between calls.
    ''' </summary>
    Private Sub DataGridCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _datagridview.MouseMove
        If Me._updatingGrid Then Exit Sub
        Static OldInfoIconLocation As Point = New Point(0, 0)


        ' Acts only when the pointer has actually moved.
        If Not (OldInfoIconLocation.X = e.Location.X And OldInfoIconLocation.Y = e.Location.Y) Then
            OldInfoIconLocation = e.Location
            Static OldToolTipState As Boolean = False
            Me.Cursor = Cursors.Arrow
            Dim cellHitInfo As DataGridView.HitTestInfo = Me._datagridview.HitTest(e.X, e.Y)
            'Get the cell under the current mouse co-ordinates

            If cellHitInfo.Type = DataGridViewHitTestType.Cell Then
                Dim iconcell As DataGridViewCell = Me._datagridview.Rows(cellHitInfo.RowIndex).Cells(cellHitInfo.ColumnIndex)
                If TypeOf (iconcell.Tag) Is CellFormatter Then
                    Dim owner As CellFormatter = CType(iconcell.Tag, CellFormatter)
                    If TypeOf (owner) Is ValidatedCellFormatter Then
                        Dim info_icon_region As System.Drawing.Region = CType(owner, ValidatedCellFormatter).IconHitRegion
                        ' IconHitRegion is set by DrawInfoIcon in grid client coordinates, so the
                        ' screen position of the cursor is converted to the same space.
                        If info_icon_region IsNot Nothing AndAlso info_icon_region.IsVisible(Me._datagridview.PointToClient(Cursor.Position)) Then


                            If CType(owner, ValidatedCellFormatter).validator.GetCurrentInfoIconClickable Then
                                Me.Cursor = Cursors.Hand
                            End If
                            Dim ptin As String = CType(owner, ValidatedCellFormatter).validator.GetCurrentInfoIconTooltip
                            If ptin.Length > 0 Then
                                ' The text is set only on entering an icon, so it is not restarted
                                ' on every move. The flag is reset only while over a validated
                                ' cell, either off its icon or on an icon that has no tooltip.
                                If OldToolTipState = False Then
                                    Me._tooltip.Active = False
                                    Me._tooltip.Show("", _datagridview)
                                    Me._tooltip.Active = True
                                    Me._tooltip.ToolTipTitle = ""
                                    Me._tooltip.SetToolTip(Me._datagridview, ptin)
                                    OldToolTipState = True
                                End If

                            Else

                                OldToolTipState = False

                            End If
                        Else
                            OldToolTipState = False
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A click on a clickable info icon adds the cell's item to the analysis set for the Analysis
    ''' states, or to the demand set for the Demand states; other icon states do nothing.
    ''' </summary>
    Private Sub OnClicks(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _datagridview.CellClick
        If Me._updatingGrid Then Exit Sub

        If e.RowIndex < 0 Or e.ColumnIndex < 0 Then
            Exit Sub
        End If
        Dim dgvCell As DataGridViewCell = Me._datagridview.Rows(e.RowIndex).Cells(e.ColumnIndex)
        If TypeOf (dgvCell.Tag) Is CellFormatter Then
            Dim owner As CellFormatter = CType(dgvCell.Tag, CellFormatter)
            If TypeOf (owner) Is ValidatedCellFormatter Then
                Dim owner_validator = CType(owner, ValidatedCellFormatter)
                Dim info_icon_region As System.Drawing.Region = owner_validator.IconHitRegion
                If Not info_icon_region Is Nothing Then
                    If info_icon_region.IsVisible(Me._datagridview.PointToClient(Cursor.Position)) Then

                        If owner_validator.validator.GetCurrentInfoIconClickable Then

                            Dim iconState As DataItemEditor.InfoIconState = owner_validator.validator.GetCurrentInfoIcon
                            Select Case iconState
                                Case DataItemEditor.InfoIconState.AnalysisInherited, DataItemEditor.InfoIconState.AnalysisUniform, DataItemEditor.InfoIconState.AnalysisIndependent

                                    owner_validator.validator.AddToAnalysisSet()
                                    Exit Sub
                                Case DataItemEditor.InfoIconState.DemandInherited, DataItemEditor.InfoIconState.DemandUniform, DataItemEditor.InfoIconState.DemandIndependent
                                    owner_validator.validator.AddToDemandSet()

                            End Select
                        End If


                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Double clicks on header cells (index -1) are ignored; otherwise the cell's formatter is
    ''' passed to listeners.
    ''' </summary>
    Private Sub OnClickCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _datagridview.CellDoubleClick
        If Me._updatingGrid Then Exit Sub

        If e.RowIndex < 0 Or e.ColumnIndex < 0 Then
            Exit Sub
        End If
        Dim dgvCell As DataGridViewCell = Me._datagridview.Rows(e.RowIndex).Cells(e.ColumnIndex)
        If TypeOf (dgvCell.Tag) Is CellFormatter Then
            Dim owner As CellFormatter = CType(dgvCell.Tag, CellFormatter)
            RaiseEvent CellDoubleClick(owner)
        End If
    End Sub
    ''' <summary>
    ''' Paints an 8 by 8 info icon at the top right of editable validated cells and records where it
    ''' was drawn, which is the region the mouse handlers test. For example, with cell bounds Right
    ''' 200 and Y 40 the icon sits at (190, 40), and for a lookup cell at (171, 43). The default
    ''' cell is painted first and then the icon on top, and Handled stops a second paint.
    ''' </summary>
    Private Sub DrawInfoIcon(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles _datagridview.CellPainting
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            Dim dgvCell As DataGridViewCell = Me._datagridview.Item(e.ColumnIndex, e.RowIndex)
            If dgvCell.Tag Is Nothing = False AndAlso TypeOf (dgvCell.Tag) Is ValidatedCellFormatter Then
                Dim owner As ValidatedCellFormatter = dgvCell.Tag
                ' A cell whose item has left the file is passed over before its state is asked for,
                ' which needs the item's parents: a set switch replaces the items the cells show, and
                ' the grid may paint before its timer rebuilds it (as when Run all Data Sets' progress
                ' window closes over it).
                If Not DataModelUtilities.UtilDataModel.IsOutsideDataRoot(Me._dataFile, owner.validator.DataItem) AndAlso owner.validator.State.IsEditable Then
                    Dim icon As Bitmap = ShellHelper.GetIconForKind(owner.validator.GetCurrentInfoIcon, True)
                    If Not icon Is Nothing Then

                        Dim LeftPt As Integer = e.CellBounds.Right - 10
                        Dim TopPt As Integer = e.CellBounds.Y

                        If TypeOf (owner.validator) Is LookupFieldEditor Then
                            LeftPt = e.CellBounds.Right - 29
                            TopPt = TopPt + 3
                        End If
                        owner.SetIconHitRegion(New System.Drawing.Region(New System.Drawing.Rectangle(LeftPt, TopPt, 8, 8)))
                        e.Paint(e.CellBounds, DataGridViewPaintParts.All)
                        e.Graphics.DrawImage(icon, LeftPt, TopPt)
                        e.Handled = True
                        Exit Sub
                    End If
                    ' No icon for this state, so the old region is cleared and a click there does
                    ' not act on it.
                    owner.SetIconHitRegion(Nothing)
                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Writes the edited text into the model. A rejected value cancels so the cell stays in edit
    ''' mode. Each enclosing TabPage is then selected so the cell can be seen, and the grid takes
    ''' the focus, not its form: under Mono focusing the form made its containers leave the grid,
    ''' which validated the cell again and showed the refusal twice.
    ''' </summary>
    Private Sub OnCellValueDatagridValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles _datagridview.CellValidating
        If Me._updatingGrid Then Exit Sub
        Dim dgvCell As DataGridViewCell = Me._datagridview(e.ColumnIndex, e.RowIndex)
        ' Read-only cells are not written to the model.
        If dgvCell.ReadOnly = True Then Exit Sub
        If dgvCell.Tag Is Nothing = False AndAlso TypeOf (dgvCell.Tag) Is ValidatedCellFormatter Then
            Dim owner As ValidatedCellFormatter = dgvCell.Tag
            ' Cancel keeps the cell in edit mode holding the rejected text.
            If Not owner.validator.ParseAndSet(CStr(e.FormattedValue), False, Not Me.AllowProgramUpdates, False, DataItemEditor.ChangeLogMode.Automatic, False) Then
                e.Cancel = True
                Dim cellparent As System.Windows.Forms.Control = Me.Parent
                Dim isparent As Boolean = False
                Dim Tab As TabPage = Nothing
                ' Walks up from this control until it reaches a container of the parent form's
                ' type, selecting every TabPage it passes on the way.
                While isparent = False
                    If TypeOf (cellparent) Is System.Windows.Forms.TabPage Then
                        Tab = CType(cellparent, System.Windows.Forms.TabPage)
                        CType(Tab.Parent, System.Windows.Forms.TabControl).SelectedTab = Tab
                    End If

                    If cellparent.GetType.Equals(Me.ParentForm.GetType) Then
                        isparent = True
                    End If
                    cellparent = cellparent.Parent
                End While
                Me.Focus()
                DataGridHasUserError = True
            Else
                DataGridHasUserError = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the data file's active selection in the grid with selection events muted. In a plain
    ''' grid, rows whose node is related to a selected item by ancestry are selected, or only the
    ''' active field's cell in such a row when forcereload is set. In Matrix_Control and TableMode
    ''' grids, cells are selected by the parent of their item instead, skipping the first row and
    ''' the first column.
    ''' </summary>
    Public Sub SelectItems(ByVal forcereload As Boolean)
        Me._suppressSelection = True
        Dim ss3 As IXmlTextSerializable = Me._dataFile.SelectedItems.ActiveDataField
        Dim sectn As New List(Of IModelObject)
        For Each li In Me._dataFile.SelectedItems.ActiveDataItems
            sectn.Add(li.DataNode)
        Next
        Me._datagridview.ClearSelection()
        Dim isMRC As Boolean = TypeOf (Me) Is Matrix_Control
        For Each sctn In sectn
            If (Not isMRC) And Not Me.TableMode Then
                ' A grid with a single row gets no selection here.
                If Me._datagridview.Rows.Count > 1 Then
                    For Each row As DataGridViewRow In Me._datagridview.Rows
                        Dim owner As DataNodeRow = row.Tag
                        Dim test6 As IModelObject = owner._dataNode
                        If test6 Is Nothing = False Then
                            If Me.NodeMatchFilter(sctn, test6, Me._ignoredItemType) Then
                                If forcereload And ss3 IsNot Nothing AndAlso Me._datagridview.Columns.Contains(ss3.Schema.Name) AndAlso row.Cells.Item(ss3.Schema.Name) Is Nothing = False Then
                                    row.Cells.Item(ss3.Schema.Name).Selected = True
                                Else
                                    row.Selected = True
                                End If

                                Dim rowIndex As Integer = owner._row.Index
                                ' Scrolls only when the row is not fully visible: to the top if
                                ' every row up to it fits under the header, otherwise so that the
                                ' row above it comes first.
                                If Not (Me._datagridview.Rows(rowIndex).Displayed And Me._datagridview.GetRowDisplayRectangle(rowIndex, True).Height = Me._datagridview.Rows(rowIndex).Height) Then
                                    Dim allowedheight As Integer = 0
                                    For x As Integer = 0 To rowIndex
                                        allowedheight = allowedheight + Me._datagridview.Rows(x).Height
                                    Next
                                    If allowedheight < (Me._datagridview.Height - Me._datagridview.ColumnHeadersHeight) Then
                                        Me._datagridview.FirstDisplayedScrollingRowIndex = 0
                                    Else
                                        Try
                                            Me._datagridview.FirstDisplayedScrollingRowIndex = Math.Max(rowIndex - 1, 0)
                                        Catch

                                        End Try

                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Else
                ' Needs more than two columns, since the first one only holds labels.
                If Me._datagridview.Columns.Count > 2 Then
                    For c As Integer = 1 To Me._datagridview.Columns.Count - 1
                        For rw As Integer = 1 To Me._datagridview.Rows.Count - 1
                            Dim cell_control As ValidatedCellFormatter = TryCast(Me._datagridview.Item(c, rw).Tag, ValidatedCellFormatter)
                            If Not cell_control Is Nothing Then
                                Dim datanode As IDataItem = cell_control.validator.DataItem
                                If isMRC Then
                                    ' Matrix grid: with forcereload, it selects cells whose item
                                    ' shares a parent with the active field; otherwise those whose
                                    ' parent is related to the selected item.
                                    If forcereload And ss3 IsNot Nothing AndAlso datanode.Parent Is ss3.Parent Then
                                        Me._datagridview.Item(c, rw).Selected = True
                                    ElseIf Not forcereload AndAlso Me.NodeMatchFilter(datanode.Parent, sctn, Me._ignoredItemType) Then
                                        Me._datagridview.Item(c, rw).Selected = True
                                    End If
                                Else
                                    ' TableMode: a match selects the whole column and scrolls it
                                    ' into view, in the same way as the row scrolling above.
                                    If Not datanode.Parent Is Nothing AndAlso Me.NodeMatchFilter(datanode.Parent, sctn, Me._ignoredItemType) Then
                                        For i As Integer = 0 To Me._datagridview.Rows.Count - 1
                                            Me._datagridview.Item(c, i).Selected = True
                                        Next
                                        If Not (Me._datagridview.Columns.Item(c).Displayed And Me._datagridview.GetColumnDisplayRectangle(c, True).Width = Me._datagridview.Columns.Item(c).Width) Then
                                            Dim allowedwidth As Integer = 0
                                            For x As Integer = 0 To c
                                                allowedwidth = allowedwidth + Me._datagridview.Columns.Item(x).Width
                                            Next
                                            If allowedwidth < Me._datagridview.Width Then
                                                Me._datagridview.FirstDisplayedScrollingColumnIndex = 0
                                            Else
                                                Me._datagridview.FirstDisplayedScrollingColumnIndex = Math.Max(c - 1, 0)

                                            End If
                                        End If
                                    End If
                                    ' Only the first validated cell of each column is examined,
                                    ' whether or not it matched.
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                End If
            End If
        Next
        ' A selection covering every cell (excluding the label column in TableMode) is cleared;
        ' for example, 5 rows by 4 columns with all 20 cells selected ends with none selected.
        If Me._datagridview.SelectedCells.Count = Me._datagridview.RowCount * (Me._datagridview.ColumnCount - If(Me.TableMode, 1, 0)) Then Me._datagridview.ClearSelection()

        Me._suppressSelection = False
    End Sub
    Public Sub ClearSelection()
        Me._datagridview.ClearSelection()
    End Sub
    ''' <summary>
    ''' True when either node is the other or one of its ancestors, and False if either node has the
    ''' ignored type.
    ''' </summary>
    Private Function NodeMatchFilter(ByVal currentNode As IModelObject, ByVal ListItemNode As IModelObject, ByVal TypeToFilter As System.Type) As Boolean
        If TypeToFilter Is Nothing = False Then
            If currentNode.GetType() Is TypeToFilter Then Return False
            If ListItemNode.GetType() Is TypeToFilter Then Return False
        End If
        If Me.IsAncestor(currentNode, ListItemNode, TypeToFilter) Then Return True
        If Me.IsAncestor(ListItemNode, currentNode, TypeToFilter) Then Return True

        Return False
    End Function
    ''' <summary>
    ''' True when node_level_2 is node_level_1 or one of its parents, found by walking Parent and
    ''' comparing with Equals. The walk stops with False at a node of the filtered type.
    ''' </summary>
    Private Function IsAncestor(ByVal node_level_1 As IModelObject, ByVal node_level_2 As IModelObject, ByVal TypeToFilter As System.Type) As Boolean
        If node_level_1 Is Nothing Then Return False
        If node_level_2 Is Nothing Then Return False
        If TypeToFilter Is Nothing = False Then
            If node_level_1.GetType() Is TypeToFilter Then Return False
            If node_level_2.GetType() Is TypeToFilter Then Return False
        End If
        If node_level_1.Equals(node_level_2) Then Return True
        Return IsAncestor(node_level_1.Parent, node_level_2, TypeToFilter)
    End Function
    ''' <summary>
    ''' Pushes a user selection into the data file unless it was made by code or during a rebuild.
    ''' The nodes of selected rows are reported and added as selected items; a single selected
    ''' validated cell becomes the active data field.
    ''' </summary>
    Protected Sub OnSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _datagridview.SelectionChanged

        If Me._suppressSelection = True Then Exit Sub

        If Me._updatingGrid = True Then Exit Sub

        If Me._datagridview.SelectedRows.Count > 0 Then
            Dim dl As New List(Of IModelObject)
            For Each row As DataGridViewRow In Me._datagridview.SelectedRows
                Dim nde6 As IModelObject = CType(row.Tag, DataNodeRow)._dataNode
                If nde6 Is Nothing = False Then
                    dl.Add(nde6)
                End If
            Next
            RaiseEvent GridSelectedRowsChange(dl)
            If Me.AllowProgramUpdates AndAlso dl.Count > 0 Then
                Me.ActivateDataItem(dl)
            End If
        End If

        If Me._datagridview.SelectedCells.Count > 0 Then
            Dim cllList As New List(Of DataItemEditor)
            For Each cl As DataGridViewCell In Me._datagridview.SelectedCells
                If cl.Tag Is Nothing = False AndAlso TypeOf (cl.Tag) Is ValidatedCellFormatter Then
                    Dim vtr As DataItemEditor = CType(cl.Tag, ValidatedCellFormatter).validator
                    If vtr Is Nothing = False Then
                        cllList.Add(vtr)
                    End If
                End If
            Next
            RaiseEvent GridSelectedCellChange(cllList)
            If Me.AllowProgramUpdates AndAlso cllList.Count = 1 Then
                Me.ActivateDataField(cllList(0).DataItem)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns the node only when the presentation rules mark it visible in the report, so other
    ''' nodes are not added to the selection.
    ''' </summary>
    Private Function GetDesignNode(ByVal nde6 As IModelObject) As IModelObject
        If PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me._dataFile, nde6).VisibleInReport Then
            Return nde6
        End If
        Return Nothing

    End Function
    Private Sub ActivateDataField(ByVal ds3 As IDataItem)
        If ds3 Is Nothing = False Then
            Me._dataFile.SelectedItems.SetActiveDataField(Me, ds3)
        End If
    End Sub
    Private Sub ActivateDataItem(ByVal nde6s As List(Of IModelObject))
        Dim DesNodes As New List(Of IModelObject)
        For Each nde6 In nde6s
            Dim return_node = Me.GetDesignNode(nde6)
            If return_node Is Nothing = False Then
                DesNodes.Add(return_node)
            End If
        Next
        Me._dataFile.SelectedItems.AddDataNodes(Me, DesNodes, True)

    End Sub

    ''' <summary>
    ''' Left click on a header that has a SchemaColumn sorts by that column. A different column
    ''' first resets every glyph and sets Ascending, and the order is then flipped, so the first
    ''' click on a column sorts descending and the next ascending.
    ''' </summary>
    Private Sub GridClickColHead(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _datagridview.ColumnHeaderMouseClick
        If Me._updatingGrid Then Exit Sub
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return
        Dim selecteddgColumn As DataGridViewColumn = Me._datagridview.Columns(e.ColumnIndex)
        If (Not TypeOf selecteddgColumn.Tag Is SchemaColumn) Then Return
        Dim thisSortedDataGridColumn As String = CType(selecteddgColumn.Tag, SchemaColumn).UniqueID
        If thisSortedDataGridColumn <> Me.PrevSortedColUniqueID Then
            For Each column As DataGridViewColumn In selecteddgColumn.DataGridView.Columns

                column.HeaderCell.SortGlyphDirection = SortOrder.None
            Next
            Me.CurrentSortOrder = GenericComparer.SortingOrder.Ascending
        End If
        Me.PrevSortedColUniqueID = thisSortedDataGridColumn
        If Me.CurrentSortOrder = GenericComparer.SortingOrder.Ascending Then
            Me.CurrentSortOrder = GenericComparer.SortingOrder.Descending
        ElseIf Me.CurrentSortOrder = GenericComparer.SortingOrder.Descending Then
            Me.CurrentSortOrder = GenericComparer.SortingOrder.Ascending
        End If
        If Me.CurrentSortOrder = GenericComparer.SortingOrder.Ascending Then
            selecteddgColumn.HeaderCell.SortGlyphDirection = SortOrder.Ascending
        End If
        If Me.CurrentSortOrder = GenericComparer.SortingOrder.Descending Then
            selecteddgColumn.HeaderCell.SortGlyphDirection = SortOrder.Descending
        End If

        Me.ReSortGrid()

    End Sub


    ''' <summary>
    ''' Puts the rows back into the order in which the displayed state lists them, using the first
    ''' column's row keys and an ascending pass. The shared comparer direction is restored
    ''' afterwards, since other code reads it.
    ''' </summary>
    Private Sub ReSortGridByDataItems()
        If Me._datagridview.Columns.Count = 0 Then Exit Sub

        Dim rowlist As List(Of DataGridViewRow) = New List(Of DataGridViewRow)()
        For Each dfields In DisplayedValidationState.Keys
            For Each frstsect In DisplayedValidationState(dfields).Keys
                rowlist.Add(frstsect._row)
            Next
            Exit For
        Next
        Dim origbefore As GenericComparer.SortingOrder = AppState.Comparer.SortDirection
        AppState.Comparer.SortDirection = GenericComparer.SortingOrder.Ascending

        Me._datagridview.Sort(New RowComparer(Nothing, rowlist))
        AppState.Comparer.SortDirection = origbefore
    End Sub
    ''' <summary>
    ''' Re-applies the user's sort after a rebuild. A column whose glyph has been cleared drops the
    ''' remembered sort, and every other column's glyph is reset.
    ''' </summary>
    Private Sub ReSortGrid()
        For Each c As DataGridViewColumn In Me._datagridview.Columns


            ' A hidden header row hides the header cells, as on .NET; Mono keeps them Visible.
            If c.HeaderCell.Visible = False OrElse Not Me._datagridview.ColumnHeadersVisible Then Continue For


            If TypeOf (c.Tag) Is SchemaColumn Then
                Dim dlc As SchemaColumn = c.Tag

                If dlc.UniqueID = Me.PrevSortedColUniqueID And c.HeaderCell.SortGlyphDirection = SortOrder.None Then
                    Me.PrevSortedColUniqueID = ""
                End If
                If (dlc.UniqueID <> Me.PrevSortedColUniqueID) Then
                    c.HeaderCell.SortGlyphDirection = SortOrder.None
                End If
                If dlc.UniqueID = Me.PrevSortedColUniqueID Then
                    Dim origbefore As GenericComparer.SortingOrder = AppState.Comparer.SortDirection
                    AppState.Comparer.SortDirection = CurrentSortOrder
                    Me._datagridview.Sort(New RowComparer(c, Nothing))
                    AppState.Comparer.SortDirection = origbefore
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Forces auto-sizing, ignoring remembered widths.
    ''' </summary>
    Public Sub RefreshColumnWidths()
        ApplyColumnWidths(True)
    End Sub
    ''' <summary>
    ''' Every column's Tag must be a SchemaColumn, because each one is cast to read its UniqueID. If
    ''' every column already has a width for this session and the grid is not in TableMode, those
    ''' widths are reused; otherwise columns and rows are auto-sized and each width is settled and
    ''' stored again. Row heights are then set for the screen DPI.
    ''' </summary>
    Protected Overridable Sub ApplyColumnWidths(ByVal Optional ForceClick As Boolean = False)
        Dim Alldone As Boolean = True
        Dim columnId As String
        For Each col As DataGridViewColumn In Me._datagridview.Columns
            columnId = CType(col.Tag, SchemaColumn).UniqueID
            If Not ColWidthsThisSession.ContainsKey(columnId) Then
                Alldone = False
            End If
        Next
        If ForceClick Then Alldone = False

        If Alldone = True And Me.TableMode = False Then

            For Each col As DataGridViewColumn In Me._datagridview.Columns
                Dim storedId As String = CType(col.Tag, SchemaColumn).UniqueID
                If ColWidthsThisSession.ContainsKey(storedId) Then
                    col.Width = ColWidthsThisSession.Item(storedId)
                End If
            Next
        Else
            Me._datagridview.DisableColumnSizing = True

            Me._datagridview.AutoResizeRows()

            ' Sizes every column to its content, which the steps below start from.
            Me._datagridview.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            If Me.TableMode Then
                If Me._datagridview.Columns.Count > 0 Then
                    Me._datagridview.Columns.Item(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Me._datagridview.Columns.Item(0).DefaultCellStyle.Padding = New Padding(5, 0, 0, 0)
                End If

            End If

            For Each col As DataGridViewColumn In Me._datagridview.Columns
                Dim storedId As String = CType(col.Tag, SchemaColumn).UniqueID
                If Me.TableMode = False Then
                    ' Remembered widths, this instance's first and then the shared ones, are used
                    ' as they are and skip the trim below.
                    If ForceClick = False Then
                        If ColWidthsThisSession.ContainsKey(storedId) Then
                            col.Width = ColWidthsThisSession.Item(storedId)
                            Continue For
                        End If
                        If ColWidthsDB.ContainsKey(storedId) Then
                            col.Width = ColWidthsDB.Item(storedId)
                            Continue For
                        End If
                    End If
                    Me.FixColumnWidth(col)
                End If
                If Me.TableMode Then
                    If col.Index = 0 Then


                        ' The label column gets 25 pixels beyond its content; for example, 80
                        ' becomes 105.
                        col.Width = col.Width + 25
                    Else
                        col.Width = _otherColumnWidth
                    End If
                Else
                    ' Columns sized from content lose 15 pixels unless that would go below their
                    ' minimum; for example, 100 becomes 85.
                    If col.Width - 15 >= col.MinimumWidth Then col.Width = col.Width - 15
                End If
                ColWidthsThisSession.Item(storedId) = col.Width
            Next

        End If
        For Each row As DataGridViewRow In Me._datagridview.Rows
            ' Fixed row heights: 24 pixels above 96 DPI, otherwise 18.
            If Me.DpiY > 96 Then
                row.Height = 24
            Else
                row.Height = 18
            End If

        Next
        RaiseEvent GridSpecialResize(Me._datagridview)
        Me._datagridview.DisableColumnSizing = False
    End Sub
    ''' <summary>
    ''' Width is the sum of the column widths plus the row header width, which is added even when
    ''' row headers are hidden. Height is the sum of the row heights plus the header height when
    ''' headers are visible.
    ''' </summary>
    Public ReadOnly Property GetSize() As System.Drawing.Size
        Get
            Dim w As Integer = 0
            Dim H As Integer = 0

            For Each column As DataGridViewColumn In Me._datagridview.Columns
                w = w + column.Width
            Next
            For Each row As DataGridViewRow In Me._datagridview.Rows
                H = H + row.Height
            Next
            w = w + Me._datagridview.RowHeadersWidth
            If Me._datagridview.ColumnHeadersVisible Then H = H + Me._datagridview.ColumnHeadersHeight


            Return New System.Drawing.Size(w, H)

        End Get
    End Property

    ''' <summary>
    ''' Takes the width from the utility registry, given the header text, column id and current
    ''' width; combo box columns are kept at 120 pixels or more.
    ''' </summary>
    Private Sub FixColumnWidth(ByRef column As DataGridViewColumn)
        Dim columnId As String = CType(column.Tag, SchemaColumn).UniqueID
        column.Width = UtilityRegistry.UtilGrid.GetColumnWidth(column.HeaderText, columnId, column.Width)
        If TypeOf (column) Is DataGridViewComboBoxColumn Then
            column.Width = Math.Max(column.Width, 120)
        End If
    End Sub
    ''' <summary>
    ''' Builds new fonts from the settings: headers at 7 point, bold when the window font is bold,
    ''' and cells at 7 point for font scheme 0, otherwise 8. The old fonts are disposed only after
    ''' the new ones are assigned.
    ''' </summary>
    Private Sub FormatDataGrid()
        Dim fntbld As Boolean = AppHost.SettingsFramework.WindowFontBold
        Dim oldHeaderFont As Font = Me._gridHeaderFont
        Dim oldCellFont As Font = Me._gridCellFont
        If Me._useDefaultFont Then
            Dim FontSize As Integer = 8
            If AppHost.SettingsFramework.WindowFontScheme = 0 Then
                FontSize = 7
            End If
            Me._gridHeaderFont = New Font(("Tahoma"), 7, If(fntbld, FontStyle.Bold, FontStyle.Regular))
            Me._gridCellFont = New Font(("Tahoma"), FontSize, FontStyle.Regular)
        Else
            Me._gridHeaderFont = New Font(("Tahoma"), Me._defaultFontSize, If(fntbld, FontStyle.Bold, FontStyle.Regular))
            Me._gridCellFont = New Font(("Tahoma"), Me._defaultFontSize, FontStyle.Regular)
        End If
        Me._datagridview.ColumnHeadersDefaultCellStyle.Font = Me._gridHeaderFont
        Me._datagridview.Font = Me._gridCellFont
        If oldHeaderFont IsNot Nothing Then oldHeaderFont.Dispose()
        If oldCellFont IsNot Nothing Then oldCellFont.Dispose()
    End Sub

    ''' <summary>
    ''' True locks cells grey and read-only, blocks pasting and rebuilds, and stops pushing
    ''' selection. The first column is skipped in TableMode, and in a plain grid when it has more
    ''' than one row; in TableMode the first row is skipped when there are more than two columns.
    ''' False only clears the block and asks the data file to refresh; cells are unlocked by the
    ''' next rebuild, which resets ReadOnly and restyles every cell.
    ''' </summary>
    Public Sub SetReadOnlyState(ByVal OnOFF As Boolean)
        Dim lockedColour As Color = Color.LightGray
        Me.AllowProgramUpdates = Not OnOFF
        If OnOFF Then

            Me._pasteBlocked = OnOFF
            Dim rw As Integer = -1
            For Each datafld In DisplayedValidationState.Keys
                rw = rw + 1
                If rw = 0 And Me.TableMode Then Continue For
                If rw = 0 And Not Me.TableMode And DisplayedValidationState(datafld).Keys.Count > 1 Then Continue For
                Dim cl As Integer = -1
                For Each rowy In DisplayedValidationState(datafld).Keys

                    cl = cl + 1
                    If cl = 0 And Me.TableMode And DisplayedValidationState.Keys.Count > 2 Then Continue For

                    Dim c As DataGridViewCell = rowy._row.Cells(datafld._column.Index)
                    c.ReadOnly = True
                    c.Style.BackColor = lockedColour
                    RaiseEvent SetupCellStyle(c)
                Next
            Next
            Me.Update()
        Else
            If Me._pasteBlocked Then
                Me._pasteBlocked = OnOFF
                Me._dataFile.RaiseRefreshFileData(True, Me)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the DataGridView from a state. Existing columns and rows are reused by position and
    ''' bound to the descriptors, each cell's type is changed to fit its editor, and then tags,
    ''' styles and widths are applied. The state is recorded as displayed, the user's sort is
    ''' applied again, and change events are raised. Handlers are muted for the whole rebuild.
    ''' </summary>
    Private Sub SetupDataGrid(ByVal pState As Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter)))
        FormatDataGrid()
        Me._datagridview.SuspendLayout()
        Me._updatingGrid = True
        ' Rows are put back into the displayed state's order before they are reused by index
        ' below.
        ReSortGridByDataItems()
        Dim numDatadatacolumns As Integer = pState.Keys.Count
        ' The row count is taken from the first column, so every column must list the same rows in
        ' the same order.
        Dim numDatadatarows As Integer = 0
        For Each cont In pState.Keys
            numDatadatarows = pState(cont).Keys.Count
            Exit For
        Next
        While numDatadatacolumns <> Me._datagridview.ColumnCount
            If numDatadatacolumns > Me._datagridview.ColumnCount Then
                Me._datagridview.Columns.Add(New DataGridViewTextBoxColumn)

            End If
            If numDatadatacolumns < Me._datagridview.ColumnCount Then
                ' Surplus columns and rows are removed from the front.
                Me._datagridview.Columns.RemoveAt(0)
            End If
        End While
        While numDatadatarows <> Me._datagridview.RowCount
            If numDatadatarows > Me._datagridview.RowCount Then
                Me._datagridview.Rows.Add(New DataGridViewRow)
            End If
            If numDatadatarows < Me._datagridview.RowCount Then
                Me._datagridview.Rows.RemoveAt(0)
            End If
        End While
        Dim Cnt As Integer = 0
        For Each datafld In pState.Keys
            ' The i-th key is bound to the i-th column, and DisplayIndex is reset so any column
            ' reordering by the user is undone.
            datafld._column = Me._datagridview.Columns(Cnt)
            datafld._column.Tag = datafld
            datafld._column.DisplayIndex = Cnt
            Cnt = Cnt + 1

            Dim Rowcnt As Integer = 0

            For Each datarow In pState(datafld).Keys

                ' Every column writes the same row bindings, which holds only while all columns
                ' list their rows in the same order.
                datarow._row = Me._datagridview.Rows(Rowcnt)
                datarow._row.Tag = datarow
                Rowcnt = Rowcnt + 1
            Next
        Next
        For Each datafld In pState.Keys
            datafld._column.HeaderText = datafld._title
            ' Columns get their schema name so SelectItems can find the active field's column by
            ' name; columns without a schema get an empty name.
            datafld._column.Name = ""
            If Not datafld._schema Is Nothing Then
                datafld._column.Name = datafld._schema.Name
            End If
            datafld._column.SortMode = DataGridViewColumnSortMode.Programmatic
        Next


        For Each datafld In pState.Keys
            For Each datarow In pState(datafld).Keys
                datarow._row.Cells(datafld._column.Index).Tag = Nothing


                If TypeOf (pState(datafld)(datarow)) Is ValidatedCellFormatter Then
                    Dim owner As ValidatedCellFormatter = CType(pState(datafld)(datarow), ValidatedCellFormatter)

                    If TypeOf (owner.validator) Is BooleanFieldEditor Then

                        ' Boolean items need a CrossCheckBoxCell; a cell that already is one is
                        ' kept.
                        If Not TypeOf (datarow._row.Cells.Item(datafld._column.Index)) Is CrossCheckBoxCell Then

                            Dim grid_view_send_to_back As Boolean = False

                            If TypeOf (datarow._row.Cells.Item(datafld._column.Index)) Is DataGridViewComboBoxCell Then
                                ' If the combo cell being replaced is the current cell,
                                ' CurrentCell is cleared while it is swapped and then moved to the
                                ' new cell.
                                If Not Me._datagridview.CurrentCell Is Nothing AndAlso Me._datagridview.CurrentCell.Equals(datarow._row.Cells.Item(datafld._column.Index)) Then
                                    grid_view_send_to_back = True
                                    Me._datagridview.CurrentCell = Nothing
                                End If
                            End If

                            datarow._row.Cells.Item(datafld._column.Index) = New CrossCheckBoxCell
                            datarow._row.Cells.Item(datafld._column.Index).Value = False

                            If grid_view_send_to_back Then
                                Me._datagridview.CurrentCell = datarow._row.Cells.Item(datafld._column.Index)
                            End If

                        End If
                    ElseIf TypeOf (owner.validator) Is LookupFieldEditor Then


                        ' A new combo cell is built on every rebuild from the enumeration's
                        ' display names, with a blank entry after each item flagged SpaceAfter.
                        Dim comobox As New DataGridViewComboBoxCell
                        comobox.FlatStyle = FlatStyle.Flat
                        For Each item In PresentationRulesProvider.FieldPresentationStyleRules.GetEnumerationList(Me._dataFile, owner.validator.DataItem).Items.Values
                            comobox.Items.Add(item.DisplayName)
                            If item.SpaceAfter Then
                                comobox.Items.Add(" ")
                            End If
                        Next


                        datarow._row.Cells.Item(datafld._column.Index) = comobox


                    ElseIf TypeOf owner.validator Is ColourItemEditor Then
                        If Not TypeOf (datarow._row.Cells.Item(datafld._column.Index)) Is ColorCell Then

                            datarow._row.Cells.Item(datafld._column.Index) = New ColorCell
                        End If
                    Else
                        ' Other items need a plain text box cell; a ColorCell is replaced too,
                        ' even if it passes the text box check.
                        If Not TypeOf (datarow._row.Cells.Item(datafld._column.Index)) Is DataGridViewTextBoxCell Or TypeOf (datarow._row.Cells.Item(datafld._column.Index)) Is ColorCell Then
                            datarow._row.Cells.Item(datafld._column.Index) = New DataGridViewTextBoxCell
                        End If
                    End If
                Else

                    If Not TypeOf (datarow._row.Cells.Item(datafld._column.Index)) Is DataGridViewTextBoxCell Or TypeOf (datarow._row.Cells.Item(datafld._column.Index)) Is ColorCell Then
                        datarow._row.Cells.Item(datafld._column.Index) = New DataGridViewTextBoxCell
                    End If

                End If


            Next
        Next

        ' Tags are set only after every cell has its final type, since a replaced cell object does
        ' not carry the old Tag.
        For Each datafld In pState.Keys
            For Each datarow In pState(datafld).Keys
                datarow._row.Cells.Item(datafld._column.Index).Tag = pState(datafld)(datarow)

            Next
        Next
        For Each datafld In pState.Keys
            For Each datarow In pState(datafld).Keys
                Dim dataItmValidtor As CellFormatter = pState(datafld)(datarow)
                Dim cell As DataGridViewCell = datarow._row.Cells.Item(datafld._column.Index)

                ' Each rebuild unlocks every cell, which undoes SetReadOnlyState before the
                ' formatter restyles the cell.
                cell.ReadOnly = False

                dataItmValidtor.ApplyStyle(cell)
                RaiseEvent SetupCellStyle(cell)

            Next
        Next

        ' Widths are set after styling, because auto-sizing measures the styled content.
        ApplyColumnWidths(False)

        Me.DisplayedValidationState = pState


        ReSortGrid()
        Me._datagridview.ResumeLayout()
        Me._updatingGrid = False
        RaiseEvent GridRowsChange()
        RaiseEvent GridColsChange()
    End Sub
    ''' <summary>
    ''' Handles value changes: the host restyles a validated cell through SetupCellStyle. A repeat
    ''' change on the same formatter as last time is skipped; the Static value is kept per instance.
    ''' </summary>
    Private Sub CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _datagridview.CellValueChanged
        If Me._updatingGrid Then Exit Sub
        If e.ColumnIndex < 0 Or e.RowIndex < 0 Then
            Exit Sub
        End If
        Dim mcell As DataGridViewCell = Me._datagridview.Item(e.ColumnIndex, e.RowIndex)
        Dim owner As CellFormatter = mcell.Tag
        If owner Is Nothing Then
            Exit Sub
        End If
        Static oldcell As CellFormatter = Nothing
        If owner.Equals(oldcell) Then
            Exit Sub
        End If
        oldcell = owner
        If TypeOf (owner) Is ValidatedCellFormatter Then
            RaiseEvent SetupCellStyle(mcell)
        End If
    End Sub

    ''' <summary>
    ''' Stores a user-set width, less 1, both for this instance and in the shared dictionary; for
    ''' example, dragging a column to 120 stores 119. Changes during a rebuild or in TableMode are
    ''' not stored.
    ''' </summary>
    Private Sub ColWidthChange(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles _datagridview.ColumnWidthChanged
        If Me._updatingGrid Then Exit Sub
        If Me.TableMode Then Exit Sub
        If e.Column.Tag Is Nothing Then Exit Sub
        Dim columnId As String = CType(e.Column.Tag, SchemaColumn).UniqueID
        If Me.ColWidthsThisSession.ContainsKey(columnId) Then
            Me.ColWidthsThisSession.Item(columnId) = e.Column.Width - 1
        Else
            Me.ColWidthsThisSession.Add(columnId, e.Column.Width - 1)
        End If
        If ColWidthsDB.ContainsKey(columnId) Then
            ColWidthsDB.Item(columnId) = e.Column.Width - 1
        Else
            ColWidthsDB.Add(columnId, e.Column.Width - 1)
        End If

    End Sub
    ''' <summary>
    ''' Over a column header (row index -1), the tooltip shows the column's display name and the
    ''' state tooltip of the item that its xPath selects under the first row's node; anywhere else
    ''' the tooltip is turned off. Columns without an xPath get no tooltip.
    ''' </summary>
    Private Sub PopColumnTooltip(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _datagridview.CellMouseEnter
        If Me._updatingGrid Then Exit Sub
        Dim currentMouseOverRow As Integer = e.ColumnIndex

        If e.RowIndex = -1 And currentMouseOverRow <> -1 And Me._datagridview.Rows.Count > 0 Then

            Dim firstRow As DataNodeRow = Me._datagridview.Rows(0).Tag
            Dim column As SchemaColumn = Me._datagridview.Columns(e.ColumnIndex).Tag
            If column._xPath <> "" Then


                Dim dataItem As IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(firstRow._dataNode, column._xPath)
                If Not dataItem Is Nothing Then

                    Dim validator As DataItemEditor = DataItemEditorFactory.Create(Me._dataFile, dataItem)
                    Me._tooltip.Active = False
                    Me._tooltip.Show("", _datagridview)

                    Me._tooltip.Active = True

                    Me._tooltip.ToolTipTitle = validator.DataItem.Schema.DisplayName
                    Me._tooltip.SetToolTip(Me._datagridview, validator.State.Tooltip)

                End If

            End If
        Else
            Me._tooltip.Active = False
        End If

    End Sub


    ''' <summary>
    ''' Ctrl+C copies the selected cells. Ctrl+V pastes with the smallest selected row and the
    ''' smallest selected column as the corner, taken separately; for example, with cells (row 3,
    ''' column 2) and (row 1, column 5) selected, pasting starts at row 1, column 2.
    ''' </summary>
    Private Sub KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _datagridview.KeyDown
        If Me._updatingGrid Then Exit Sub
        Dim KeyValue As Integer = e.KeyValue

        If KeyValue = Keys.C And e.Control Then
            Me.copycellstoclipboard()
        End If
        If (Me._pasteBlocked = False) Then
            If KeyValue = Keys.V And e.Control Then
                'Here's where we paste
                If Me._datagridview.SelectedCells.Count = 0 Then Exit Sub
                Dim rt As Integer = Me._datagridview.SelectedCells.Cast(Of DataGridViewCell)().Min(Function(n) n.RowIndex)
                Dim cn As Integer = Me._datagridview.SelectedCells.Cast(Of DataGridViewCell)().Min(Function(n) n.ColumnIndex)
                EventLogHelper.LogEvent(Me._dataFile, Translator.Translate("Data Grid - Paste"), "", EventLogging.EnumEventType.None)
                Me.PasteFromText(Clipboard.GetText, True, cn, rt)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Remembers the cell under a right click; a right click outside any cell keeps the previous
    ''' one.
    ''' </summary>
    Private Sub MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _datagridview.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim nativecell As DataGridView.HitTestInfo = Me._datagridview.HitTest(e.X, e.Y)

            If nativecell Is Nothing = False AndAlso nativecell.Type = DataGridViewHitTestType.Cell Then
                Me._rightClickedCell = Me._datagridview.Item(nativecell.ColumnIndex, nativecell.RowIndex)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Edit All and its separator are shown only when CanEditAll allows.
    ''' </summary>
    Private Sub Ctx_multi_selected_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxMultiSelected.Opening
        Me.mnuEditAll.Visible = Me.CanEditAll
        Me.ToolStripSeparator1.Visible = Me.CanEditAll
    End Sub
    ''' <summary>
    ''' Base grids offer no Edit All; the menu item stays hidden unless an override returns True.
    ''' </summary>
    Protected Overridable Function CanEditAll() As Boolean
        Return False
    End Function

    Private Sub mnuCopy_Click(sender As Object, e As EventArgs) Handles mnuCopy.Click
        copycellstoclipboard()
    End Sub
    ''' <summary>
    ''' Copies the selected cells with totals always included, restoring the setting afterwards; an
    ''' empty result clears the clipboard.
    ''' </summary>
    Private Sub copycellstoclipboard()
        Dim cells As New List(Of DataGridViewCell)
        For Each dcl As DataGridViewCell In _datagridview.SelectedCells
            cells.Add(dcl)
        Next
        If cells.Count = 0 Then
            Exit Sub
        End If
        Dim sivthrc As Boolean = Me.IncludeTotalsInCopyPaste
        Me.IncludeTotalsInCopyPaste = True
        Dim copied As String = Copy(cells)
        Me.IncludeTotalsInCopyPaste = sivthrc
        If copied = "" Then
            Clipboard.Clear()
        Else
            Clipboard.SetText(copied)
        End If

    End Sub

    ''' <summary>
    ''' The paste is logged even when no cell has been right-clicked and nothing is pasted.
    ''' </summary>
    Private Sub mnuPaste_Click(sender As Object, e As EventArgs) Handles mnuPaste.Click
        EventLogHelper.LogEvent(Me._dataFile, Translator.Translate("Data Grid - Paste"), "", EventLogging.EnumEventType.None)
        If Me._rightClickedCell Is Nothing Then Exit Sub
        Me.PasteFromText(Clipboard.GetText, True, Me._rightClickedCell.ColumnIndex, Me._rightClickedCell.RowIndex)
    End Sub

    ''' <summary>
    ''' Sets one value into every writable selected validated cell. The first writable selected
    ''' cell's Tag must be a ValidatedCellFormatter, and its editor decides the prompt: a colour
    ''' dialog, a yes/no box, a list, or a text box showing the editor's range. The first cell is
    ''' written with checking and a rejection stops the whole edit; the others are written with
    ''' different ParseAndSet flags and their results are not checked. One data-changed notice is
    ''' raised for the whole edit.
    ''' </summary>
    Private Sub mnuEditAll_Click(sender As Object, e As EventArgs) Handles mnuEditAll.Click
        Dim cells As DataGridViewSelectedCellCollection = _datagridview.SelectedCells

        If cells.Count = 0 Then
            Exit Sub
        End If
        Dim bdc As ValidatedCellFormatter = Nothing
        For i As Integer = 0 To cells.Count - 1
            If cells.Item(i).ReadOnly Then
                Continue For
            End If
            bdc = cells.Item(i).Tag
            Exit For
        Next
        If bdc Is Nothing Then
            Exit Sub
        End If
        Dim Value As String = ""
        If TypeOf (bdc.validator) Is ColourItemEditor Then
            Dim colourdlg As New ColorDialog() With {.Color = XmlHelpers.UtilXmlIO.ConvertStringToColour(bdc.validator.DisplayValue).GetColor}
            Dim ColDialog As DialogResult = colourdlg.ShowDialog()

            Dim colour As Color = colourdlg.Color
            colourdlg.Dispose()
            If ColDialog = DialogResult.OK Then
                Value = XmlHelpers.UtilXmlIO.ConvertColourToString(colour)
            End If

            ' Refresh is raised after the colour dialog whether it was accepted or cancelled.
            _dataFile.RaiseRefreshFileData(True, Me)
        ElseIf TypeOf (bdc.validator) Is BooleanFieldEditor Then
            ' Starts the check box at the shared value when every selected cell agrees, otherwise
            ' indeterminate.
            Dim defaultstate As Boolean? = Nothing
            For Each cel As DataGridViewCell In cells
                If TypeOf (cel.Tag) Is ValidatedCellFormatter Then
                    Dim thiscel As ValidatedCellFormatter = cel.Tag
                    If defaultstate.HasValue = False Then
                        defaultstate = CBool(thiscel.validator.DisplayValue)
                    Else
                        If Not (CBool(thiscel.validator.DisplayValue) = defaultstate) Then
                            defaultstate = Nothing
                            Exit For
                        End If
                    End If
                End If

            Next
            Dim b As Boolean? = Me.NullableTrueFalse("Choose value for selected items", "", defaultstate)
            If b.HasValue = False Then Exit Sub
            ' CStr on a Boolean gives "True" or "False", which ParseAndSet then reads.
            Value = CStr(b.Value)

        ElseIf TypeOf (bdc.validator) Is LookupFieldEditor Then
            Dim comcel As LookupFieldEditor = bdc.validator
            Dim translation As String = String.Empty
            For Each cel As DataGridViewCell In cells
                If TypeOf (cel.Tag) Is ValidatedCellFormatter Then
                    Dim thiscel As ValidatedCellFormatter = cel.Tag

                    ' Preselects the value the cells share; when they differ, nothing is
                    ' preselected and the list falls back to its first item.
                    If translation = String.Empty Then
                        translation = thiscel.validator.DisplayValue
                    ElseIf translation <> thiscel.validator.DisplayValue Then
                        translation = String.Empty
                        Exit For
                    End If

                End If
            Next
            Value = Me.ComboBoxdialog("Choose value for selected items", "Items", PresentationRulesProvider.FieldPresentationStyleRules.GetEnumerationList(comcel.DataFile, comcel.DataItem), translation)

        Else
            Value = InputBox(bdc.validator.DisplayRange, bdc.validator.State.DisplayName, "")
        End If
        ' An empty value means the prompt was cancelled or left blank, and nothing is written.
        If Value <> "" Then
            Dim firststr As Boolean = True
            For Each cel As DataGridViewCell In cells
                If TypeOf (cel.Tag) Is ValidatedCellFormatter Then
                    Dim thiscel As ValidatedCellFormatter = cel.Tag
                    If cel.ReadOnly Then Continue For
                    If firststr Then
                        If Not thiscel.validator.ParseAndSet(Value, False, False, False, DataItemEditor.ChangeLogMode.Automatic, False) Then
                            Exit Sub
                        End If
                        firststr = False
                    Else
                        thiscel.validator.ParseAndSet(Value, True, True, False, DataItemEditor.ChangeLogMode.Automatic, False)

                    End If

                End If
            Next
            _dataFile.OnDataChanged(bdc.validator.DataItem, Me)
        End If
    End Sub
    ''' <summary>
    ''' Modal yes/no prompt. Returns the checked state on OK, or Nothing on Cancel or when the box
    ''' is left in its starting indeterminate state. Clicking cannot bring the box back to
    ''' indeterminate, because ThreeState is not set.
    ''' </summary>
    Private Function NullableTrueFalse(ByVal Title As String, ByVal Label As String, ByVal startstate As Boolean?) As Boolean?
        Dim Dialog As New System.Windows.Forms.Form
        Dim CheckBx As New System.Windows.Forms.CheckBox
        Dim BtnOK As New System.Windows.Forms.Button()
        Dim BtnCancel As New System.Windows.Forms.Button()

        BtnOK.Text = Translator.Translate("OK")
        BtnCancel.Text = Translator.Translate("Cancel")

        CheckBx.Text = Translator.Translate(Label)
        Dialog.Text = Translator.Translate(Title)

        BtnOK.DialogResult = DialogResult.OK
        BtnCancel.DialogResult = DialogResult.Cancel

        BtnOK.SetBounds(70, 10, 75, 23)
        BtnCancel.SetBounds(150, 10, 75, 23)
        CheckBx.SetBounds(12, 12, 20, 20)
        CheckBx.Anchor = AnchorStyles.Right
        BtnOK.Anchor = AnchorStyles.Bottom
        BtnCancel.Anchor = AnchorStyles.Bottom
        If startstate.HasValue = False Then
            CheckBx.CheckState = CheckState.Indeterminate
        Else
            CheckBx.Checked = startstate.Value
        End If

        Dialog.ClientSize = New Size(260, 50)
        Dialog.Controls.Add(CheckBx)
        Dialog.Controls.Add(BtnOK)
        Dialog.Controls.Add(BtnCancel)

        Dialog.AcceptButton = BtnOK
        Dialog.CancelButton = BtnCancel

        Dialog.StartPosition = FormStartPosition.CenterParent
        Dialog.FormBorderStyle = FormBorderStyle.FixedToolWindow

        Try
            If Dialog.ShowDialog(Me.ParentForm) = DialogResult.OK Then
                If CheckBx.CheckState <> CheckState.Indeterminate Then
                    Return CheckBx.Checked
                End If

            End If
        Finally
            Dialog.Dispose()
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Modal list prompt with the enumeration's display names, without the blank spacers used in
    ''' grid combos. It returns the chosen text on OK and an empty string on Cancel.
    ''' </summary>
    Private Function ComboBoxdialog(ByVal Title As String, ByVal Label As String, ByVal comoxchoices As Enumeration, ByVal defaultchoice As String) As String
        Dim Dialog As New System.Windows.Forms.Form
        Dim ComoBoxes As New System.Windows.Forms.ComboBox
        Dim BtnOK As New System.Windows.Forms.Button()
        Dim BtnCancel As New System.Windows.Forms.Button()

        BtnOK.Text = Translator.Translate("OK")
        BtnCancel.Text = Translator.Translate("Cancel")

        ComoBoxes.Text = Translator.Translate(Label)
        Dialog.Text = Translator.Translate(Title)
        ComoBoxes.DropDownStyle = ComboBoxStyle.DropDownList
        For Each item In comoxchoices.Items.Values
            ComoBoxes.Items.Add(item.DisplayName)
        Next


        If defaultchoice <> "" Then
            ' Matches by ToString; when there is no match, FirstOrDefault gives Nothing and the
            ' first item is chosen below.
            ComoBoxes.SelectedItem = ComoBoxes.Items.Cast(Of Object).Select(Function(x As Object) x).Where(Function(y As Object) y.ToString() = defaultchoice).FirstOrDefault
        End If
        If ComoBoxes.SelectedItem Is Nothing Then
            ComoBoxes.SelectedItem = ComoBoxes.Items.Item(0)
        End If
        BtnOK.DialogResult = DialogResult.OK
        BtnCancel.DialogResult = DialogResult.Cancel

        BtnOK.SetBounds(70, 50, 75, 23)
        BtnCancel.SetBounds(150, 50, 75, 23)
        ComoBoxes.SetBounds(12, 12, 272, 20)
        ComoBoxes.Anchor = AnchorStyles.Right
        BtnOK.Anchor = AnchorStyles.Bottom
        BtnCancel.Anchor = AnchorStyles.Bottom

        Dialog.ClientSize = New Size(300, 80)
        Dialog.Controls.Add(ComoBoxes)
        Dialog.Controls.Add(BtnOK)
        Dialog.Controls.Add(BtnCancel)

        Dialog.AcceptButton = BtnOK
        Dialog.CancelButton = BtnCancel

        Dialog.StartPosition = FormStartPosition.CenterParent
        Dialog.FormBorderStyle = FormBorderStyle.FixedToolWindow

        Try
            If Dialog.ShowDialog(Me.ParentForm) = DialogResult.OK Then

                Return ((ComoBoxes.SelectedItem).ToString)
            Else
                Return String.Empty
            End If
        Finally
            Dialog.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Read once from the control's window handle, which is created if needed, and cached;
    ''' ApplyColumnWidths uses it to choose row heights.
    ''' </summary>
    Protected ReadOnly Property DpiY As Double
        Get
            If _dpiY < 0 Then
                Dim g As Graphics = Graphics.FromHwnd(Me.Handle)
                _dpiY = g.DpiY
                g.Dispose()
            End If
            Return _dpiY
        End Get
    End Property

End Class
End Namespace
