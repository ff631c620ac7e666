' Shows a square from/to matrix in a grid: a header row and column of element names, data cells,
' and optionally a totals column on the right and a totals row at the bottom. The Load methods
' turn model objects or sections into display names, and LoadRecordMatrix also reorders the data
' to the sorted element order. The Apply methods then store the totals styles, fill style and cell
' size in fields before filling, because the header, layout and fill helpers all read those
' fields. The fill builds a column-to-row-to-formatter dictionary with the header at index 0, data
' at 1..n and totals at n+1, and passes it to ApplyDisplayedData. Selection handlers then shade
' the matching header cells and step through the editable cells.
Imports Localisation
Imports Core
Imports Utilities
Imports ItemEditors
Imports App.Managers
Imports CellFormatting
Imports GridControls
Imports DataEditorFields

Namespace App.MatrixView
''' <summary>
''' Control for displaying data matrices.
''' </summary>
Partial Friend Class Matrix_Control
    Inherits FrameworkGui.Controls.DataGrid.DataGrid

    ''' <summary>
    ''' Any style other than HideTotals adds a column at index n+1, where each data row gets its own
    ''' total.
    ''' </summary>
    Private _totalsAcross As MarkerStyle = MarkerStyle.HideTotals
    ''' <summary>
    ''' Any style other than HideTotals adds a row at index n+1, where each data column gets its own
    ''' total.
    ''' </summary>
    Private _totalsDown As MarkerStyle = MarkerStyle.HideTotals
    ''' <summary>
    ''' Requests the bottom-right cell that combines both totals; the fill methods accept only
    ''' certain style pairs for it.
    ''' </summary>
    Private _showBothTotals As Boolean = False
    ''' <summary>
    ''' Stays 10x10 until CalculateCellSize runs in an Apply method; ApplyColumnWidths sizes every
    ''' row and column from it.
    ''' </summary>
    Public _cellSize As Size = New Size(10, 10)
    ''' <summary>
    ''' DownstreamFirst rotates each row's data so that column k holds the k-th element after the
    ''' row's own, and it relabels the column headers as exits.
    ''' </summary>
    Private _displayType As FillStyle = FillStyle.Normal
    ''' <summary>
    ''' Row height is the cell height times this factor, so a 20-pixel cell gives 26-pixel rows.
    ''' </summary>
    Public _rowHeightFactor As Double = 1.3
    ''' <summary>
    ''' Corner label; CalculateCellSize resets it and shortens it to "\" when the translated text is
    ''' wider than a cell.
    ''' </summary>
    Private _stringFromToTo As String = Translator.Translate("From \ To")
    ''' <summary>
    ''' When False, the selection handler leaves the header shading unchanged.
    ''' </summary>
    Public _highlightSelectedHeaders As Boolean = True

    ''' <summary>
    ''' Signature of the KeyDown event that this control re-raises from its inner grid.
    ''' </summary>
    Public Delegate Sub MatrixKeyDownHandler(sender As Object, e As KeyEventArgs)

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The data must be indexed in the order of elements; the grid shows the rows and columns in
    ''' sorted order instead.
    ''' </summary>
    Public Sub LoadRecordMatrix(elements As IEnumerable(Of IModelObject), data As List(Of List(Of DataItemEditor)), phase As Integer, name As String, totalAcross As MarkerStyle, totalDown As MarkerStyle, preferAliases As Boolean)
        ' Copies the elements into a list so that IndexOf can recover each element's original
        ' position in data.
        Dim elementsList = New List(Of IModelObject)(elements)
        Dim elementsSorted = DataModelUtilities.UtilDataModelDisplay.SortNodes(elements, Nothing)


        ' Builds a reordered copy of data so that row r and column c correspond to the r-th and
        ' c-th sorted elements.
        Dim data1 As New List(Of List(Of DataItemEditor))
        For Each element1 In elementsSorted
            Dim sortedRow As New List(Of DataItemEditor)
            For Each element2 In elementsSorted
                ' For elements [B, A] sorted to [A, B], the pair (A, B) gives i = 1 and j = 0, so
                ' sorted cell (0, 1) takes data(1)(0).
                Dim i = elementsList.IndexOf(element1)
                Dim j = elementsList.IndexOf(element2)
                Dim value = data(i)(j)
                sortedRow.Add(value)
            Next
            data1.Add(sortedRow)
        Next

        ' Names are built in the same sorted order, so the header labels line up with the rows of
        ' data1.
        Dim names As New List(Of String)
        For Each e In elementsSorted
            Dim name1 As String = ""
            ' preferAliases selects the Subheading of the built item node instead of its Heading.
            If preferAliases Then
                name1 = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, e).Subheading
            Else
                name1 = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, e).Heading
            End If
            names.Add(name1)
        Next

        ApplyMatrixData(names, data1, phase, name, totalAcross, totalDown)

    End Sub

    ''' <summary>
    ''' Editable counterpart of ApplyStyledMatrix: it fills cells with DataItemEditor values through
    ''' FillEditableDataGrid.
    ''' </summary>
    Public Sub ApplyMatrixData(names As List(Of String), data As List(Of List(Of DataItemEditor)), phase As Integer, name As String, totalAcross As MarkerStyle, totalDown As MarkerStyle, Optional showBothTotals As Boolean = False)

        ' The fill style is read from AppManagers on each call, so a change there takes effect at
        ' the next load.
        _displayType = AppManagers.MatrixFillStyle

        ' These fields must be set before the fill, because GenerateHeaderRow,
        ' GenerateHeaderColumn and FillDataStructure read them to decide whether totals rows and
        ' columns exist.
        _totalsAcross = totalAcross
        _totalsDown = totalDown
        _showBothTotals = showBothTotals
        ' The size depends on both the matrix title and every name, so it is recalculated on each
        ' load.
        _cellSize = CalculateCellSize(name, names)

        FillEditableDataGrid(names, data)

        PostFillConfiguration()
        RestoreCurrentCell()

    End Sub

    ''' <summary>
    ''' Section names come from GetFieldPresentationStyle; the corner total is never requested, and
    ''' no formatter is passed to the totals.
    ''' </summary>
    Public Sub LoadSectionMatrix(sections As List(Of IXmlTextSerializable), data1 As List(Of List(Of CellValue)), phase As Integer, name As String, totalAcross As MarkerStyle, totalDown As MarkerStyle)

        Dim data As New List(Of String)
        For Each s In sections
            Dim name1 = DataModelUtilities.UtilDataModelDisplay.GetFieldPresentationStyle(_dataFile, s, True)
            data.Add(name1)
        Next

        ApplyStyledMatrix(data, data1, phase, name, totalAcross, totalDown, False, Nothing)

    End Sub

    ''' <summary>
    ''' Initialises and fills the component with values from the given collections.
    ''' </summary>
    Public Sub LoadStyledMatrix(names1 As IEnumerable(Of IModelObject), data1 As List(Of List(Of CellValue)), phase As Integer, name As String, totalAcross As MarkerStyle, totalDown As MarkerStyle, preferAliases As Boolean)

        ' Converts each model object into its Heading, or into its Subheading when preferAliases
        ' is set, keeping the caller's order unchanged.
        Dim names As New List(Of String)
        For Each e In names1
            Dim name1 As String = ""
            If preferAliases Then
                name1 = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, e).Subheading
            Else
                name1 = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, e).Heading
            End If
            names.Add(name1)
        Next

        ApplyStyledMatrix(names, data1, phase, name, totalAcross, totalDown)

    End Sub

    ''' <summary>
    ''' Read-only counterpart of ApplyMatrixData; the optional formatter goes only to the totals
    ''' cells built by FillDataGrid.
    ''' </summary>
    Public Sub ApplyStyledMatrix(names As List(Of String), data1 As List(Of List(Of CellValue)), phase As Integer, name As String, totalAcross As MarkerStyle, totalDown As MarkerStyle, Optional showBothTotals As Boolean = False, Optional formatter As Func(Of List(Of CellFormatter), String) = Nothing)

        _displayType = AppManagers.MatrixFillStyle

        _totalsAcross = totalAcross
        _totalsDown = totalDown
        _showBothTotals = showBothTotals
        _cellSize = CalculateCellSize(name, names)

        If formatter IsNot Nothing Then
            FillDataGrid(names, data1, formatter)
        Else
            FillDataGrid(names, data1, Nothing)
        End If

        PostFillConfiguration()
        RestoreCurrentCell()

    End Sub

    ''' <summary>
    ''' Returns whether all the selected cells can be edited together.
    ''' </summary>
    Protected Overrides Function CanEditAll() As Boolean

        ' A single selected cell is excluded here; only multi-cell selections qualify.
        If _pasteBlocked Then Return False
        If _datagridview.SelectedCells.Count <= 1 Then Return False

        ' A header, note or total cell anywhere in the selection makes the whole group
        ' non-editable.
        For Each cell As DataGridViewCell In _datagridview.SelectedCells
            If Not TypeOf cell.Tag Is ValidatedCellFormatter Then Return False
            Dim cellFormatter = DirectCast(cell.Tag, ValidatedCellFormatter)
            ' Or evaluates all three conditions; any cell that is not editable, is a result, or
            ' has a UniqueId schema blocks editing the group.
            If Not cellFormatter.validator.State.IsEditable Or cellFormatter.validator.State.IsResult Or cellFormatter.validator.DataItem.Schema.UniqueId Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' Does the view-model conversion and fills the data grid view.
    ''' </summary>
    Private Sub FillDataGrid(names As List(Of String), data1 As List(Of List(Of CellValue)), Optional formatter As System.Func(Of List(Of CellFormatter), String) = Nothing)

        ' Row and column lists share one layout: index 0 is the header, 1..n are data, and n+1 is
        ' the totals slot when that total is shown.
        Dim rowsTableView = GenerateHeaderRow(names)
        Dim columnsTableView = GenerateHeaderColumn(names)

        Dim tableView = FillDataStructure(names, rowsTableView, columnsTableView)

        For iRow = 1 To names.Count
            Dim rowTableView = rowsTableView(iRow)

            For iColumn = 1 To names.Count
                Dim i = iColumn
                If _displayType = FillStyle.DownstreamFirst Then
                    ' With n = 4, row 1 column 1 reads source column 2, and column 4 reads source
                    ' column 1, the row's own element. Row 2 column 1 reads source column 3. Each
                    ' column therefore holds the k-th element after the row's own, cyclically.
                    i = (iColumn - 1 + (iRow - 1) + (names.Count + 1)) Mod names.Count + 1
                End If
                Dim columnTableView = columnsTableView(iColumn)
                ' The dictionary is indexed column first, then row, while data1 is indexed row
                ' first.
                tableView(columnTableView)(rowTableView) = New ValueCellFormatter(data1(iRow - 1)(i - 1))
            Next
        Next

        'Totals
        Dim iTotalsPosition = names.Count + 1
        ' For each j, the across total collects row j's data cells and the down total collects
        ' column j's data cells; header cells are not included in either.
        For j = 1 To names.Count
            If _totalsAcross <> MarkerStyle.HideTotals Then
                'Total Across
                Dim totalsList As New List(Of CellFormatter)
                For i = 1 To names.Count
                    totalsList.Add(tableView(columnsTableView(i))(rowsTableView(j)))
                Next

                ' The totals style decides how the collected cells are combined; the optional
                ' formatter is passed along with them.
                tableView(columnsTableView(iTotalsPosition))(rowsTableView(j)) = New TotalCellFormatter(_dataFile, _totalsAcross, totalsList, formatter)
            End If

            If _totalsDown <> MarkerStyle.HideTotals Then
                'Total Down
                Dim totalsList As New List(Of CellFormatter)
                For i = 1 To names.Count
                    totalsList.Add(tableView(columnsTableView(j))(rowsTableView(i)))
                Next

                tableView(columnsTableView(j))(rowsTableView(iTotalsPosition)) = New TotalCellFormatter(_dataFile, _totalsDown, totalsList, formatter)
            End If
        Next

        ' The corner cell needs both totals shown and both styles set to Custom. Any other pair of
        ' visible styles throws, while a hidden total quietly skips the corner.
        If _showBothTotals AndAlso (_totalsAcross <> MarkerStyle.HideTotals And _totalsDown <> MarkerStyle.HideTotals) Then
            If _totalsAcross = MarkerStyle.Custom And _totalsDown = MarkerStyle.Custom Then
                'Overall Total
                Dim totalsList As New List(Of CellFormatter)
                ' The corner collects all n×n data cells, not the row or column totals.
                For j = 1 To names.Count
                    For i = 1 To names.Count
                        totalsList.Add(tableView(columnsTableView(j))(rowsTableView(i)))
                    Next
                Next
                tableView(columnsTableView(iTotalsPosition))(rowsTableView(iTotalsPosition)) = New TotalCellFormatter(_dataFile, MarkerStyle.Custom, totalsList, formatter)
            Else
                Throw New NotImplementedException("The row and column totalling style is not permitted for this grid.")
            End If
        End If

        ' Hands the finished dictionary to the base grid for display.
        ApplyDisplayedData(tableView)


    End Sub

    ''' <summary>
    ''' Does the view-model conversion and fills the data grid view with editable values.
    ''' </summary>
    Private Sub FillEditableDataGrid(names As List(Of String), data1 As List(Of List(Of DataItemEditor)))

        ' Same layout as FillDataGrid, with editable cells and no formatter for the totals.
        Dim rowsTableView = GenerateHeaderRow(names)
        Dim columnsTableView = GenerateHeaderColumn(names)

        Dim tableView = FillDataStructure(names, rowsTableView, columnsTableView)
        Dim iTotalsPosition = names.Count + 1

        For iRow = 1 To names.Count
            Dim rowTableView = rowsTableView(iRow)

            For iColumn = 1 To names.Count
                Dim i = iColumn
                If _displayType = FillStyle.DownstreamFirst Then
                    i = (iColumn - 1 + (iRow - 1) + (names.Count + 1)) Mod names.Count + 1
                End If
                Dim columnTableView = columnsTableView(iColumn)
                Dim value = data1(iRow - 1)(i - 1)
                ' ValidatedCellFormatter is the tag type that CanEditAll and
                ' SelectNextEditableCell test for.
                tableView(columnTableView)(rowTableView) = New ValidatedCellFormatter(_dataFile, value)
            Next
        Next

        'Totals
        For j = 1 To names.Count
            If _totalsAcross <> MarkerStyle.HideTotals Then
                'Total Across
                Dim totalsList As New List(Of CellFormatter)
                For i = 1 To names.Count
                    totalsList.Add(tableView(columnsTableView(i))(rowsTableView(j)))
                Next

                ' The totals collect the ValidatedCellFormatter cells built above.
                tableView(columnsTableView(iTotalsPosition))(rowsTableView(j)) = New TotalCellFormatter(_dataFile, _totalsAcross, totalsList)
            End If

            If _totalsDown <> MarkerStyle.HideTotals Then
                'Total Down
                Dim totalsList As New List(Of CellFormatter)
                For i = 1 To names.Count
                    totalsList.Add(tableView(columnsTableView(j))(rowsTableView(i)))
                Next

                tableView(columnsTableView(j))(rowsTableView(iTotalsPosition)) = New TotalCellFormatter(_dataFile, _totalsDown, totalsList)
            End If
        Next

        ' Unlike FillDataGrid, a hidden total does not skip the corner here: with showBothTotals
        ' set, anything other than ShowTotals on both axes throws.
        If _showBothTotals Then
            If _totalsAcross = MarkerStyle.ShowTotals And _totalsDown = MarkerStyle.ShowTotals Then
                'Overall Total
                Dim totalsList As New List(Of CellFormatter)
                For j = 1 To names.Count
                    For i = 1 To names.Count
                        totalsList.Add(tableView(columnsTableView(j))(rowsTableView(i)))
                    Next
                Next
                tableView(columnsTableView(iTotalsPosition))(rowsTableView(iTotalsPosition)) = New TotalCellFormatter(_dataFile, MarkerStyle.ShowTotals, totalsList)
            Else
                Throw New NotImplementedException("The row and column totalling style is not permitted for this grid.")
            End If
        End If

        ApplyDisplayedData(tableView)

    End Sub

    ''' <summary>
    ''' Returns n + 1 rows (header plus data), plus one more when down totals are shown; with 3
    ''' names that is 4 or 5 rows.
    ''' </summary>
    Private Function GenerateHeaderRow(names As List(Of String)) As List(Of DataNodeRow)

        Dim rowsTableView As New List(Of DataNodeRow)
        rowsTableView.Add(New DataNodeRow(Nothing))

        For Each rowName In names
            rowsTableView.Add(New DataNodeRow(Nothing))
        Next

        If _totalsDown <> MarkerStyle.HideTotals Then
            rowsTableView.Add(New DataNodeRow(Nothing))
        End If

        Return rowsTableView

    End Function

    ''' <summary>
    ''' The loop from 0 to n gives n + 1 columns (header plus data), plus one more when across
    ''' totals are shown.
    ''' </summary>
    Private Function GenerateHeaderColumn(names As List(Of String)) As List(Of SchemaColumn)

        Dim columnsTableView As New List(Of SchemaColumn)
        For i = 0 To names.Count
            columnsTableView.Add(New SchemaColumn(_dataFile, ""))
        Next

        If _totalsAcross <> MarkerStyle.HideTotals Then
            columnsTableView.Add(New SchemaColumn(_dataFile, ""))
        End If

        Return columnsTableView

    End Function

    ''' <summary>
    ''' Builds the empty dictionary and fills in the header cells only; the fill methods then add
    ''' data and totals.
    ''' </summary>
    Private Function FillDataStructure(names As List(Of String), rows As List(Of DataNodeRow), columns As List(Of SchemaColumn)) As Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))

        Dim tableView As New Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))
        Dim iHeadCol = 0
        Dim iTotalsPosition = names.Count + 1

        'Structure the dictionary
        For Each columnTableView In columns
            ' Every column and row pair gets an entry holding Nothing, so later reads and writes
            ' by position find an existing key.
            Dim columnDictionary As New Dictionary(Of DataNodeRow, CellFormatter)
            For Each rowTableView In rows
                columnDictionary.Add(rowTableView, Nothing)
            Next
            tableView.Add(columnTableView, columnDictionary)
        Next

        'Header Row and Column. Node IDs and Node Names
        For i = 1 To names.Count
            Dim name = names(i - 1)
            ' The same name labels row i in the header column and column i in the header row.
            tableView(columns(iHeadCol))(rows(i)) = New HeaderCellFormatter(name)
            tableView(columns(i))(rows(iHeadCol)) = New HeaderCellFormatter(name)
        Next

        'Headers
        If _displayType = FillStyle.DownstreamFirst Then
            For i = 1 To names.Count
                ' This is tested first, so the last column is always U-Turn; with two names the
                ' labels are 1st exit and U-Turn.
                If i = (names.Count) Then
                    tableView(columns(i))(rows(iHeadCol)) = New HeaderCellFormatter(Translator.Translate("U-Turn"))
                ElseIf i = 1 Then
                    tableView(columns(i))(rows(iHeadCol)) = New HeaderCellFormatter(Translator.Translate("1st exit"))
                ElseIf i = 2 Then
                    tableView(columns(i))(rows(iHeadCol)) = New HeaderCellFormatter(Translator.Translate("2nd exit"))
                ElseIf i = 3 Then
                    tableView(columns(i))(rows(iHeadCol)) = New HeaderCellFormatter(Translator.Translate("3rd exit"))
                Else
                    ' Covers the fourth exit and beyond, using the same "th" suffix for every
                    ' number.
                    tableView(columns(i))(rows(iHeadCol)) = New HeaderCellFormatter(String.Format(Translator.Translate("{0}th exit"), i))
                End If
            Next
        End If

        tableView(columns(iHeadCol))(rows(iHeadCol)) = New HeaderCellFormatter(_stringFromToTo)

        'Totals
        If _totalsAcross <> MarkerStyle.HideTotals Then
            ' Any visible totals column first gets a blank header; ShowTotals, Average and Custom
            ' then replace it with a labelled note.
            tableView(columns(iTotalsPosition))(rows(iHeadCol)) = New HeaderCellFormatter("")
        End If

        If _totalsAcross = MarkerStyle.ShowTotals Then
            tableView(columns(iTotalsPosition))(rows(iHeadCol)) = New NoteCellFormatter(New NoteText(Translator.Translate("Total")))
        End If

        If _totalsAcross = MarkerStyle.Average Then
            tableView(columns(iTotalsPosition))(rows(iHeadCol)) = New NoteCellFormatter(New NoteText(Translator.Translate("Average")))
        End If

        If _totalsAcross = MarkerStyle.Custom Then
            ' Custom is labelled "Total", the same as ShowTotals.
            tableView(columns(iTotalsPosition))(rows(iHeadCol)) = New NoteCellFormatter(New NoteText(Translator.Translate("Total")))
        End If

        ' Same blank-then-label sequence for the totals row header in column 0.
        If _totalsDown <> MarkerStyle.HideTotals Then
            tableView(columns(iHeadCol))(rows(iTotalsPosition)) = New HeaderCellFormatter("")
        End If

        If _totalsDown = MarkerStyle.ShowTotals Then
            tableView(columns(iHeadCol))(rows(iTotalsPosition)) = New NoteCellFormatter(New NoteText(Translator.Translate("Total")))
        End If

        If _totalsDown = MarkerStyle.Average Then
            tableView(columns(iHeadCol))(rows(iTotalsPosition)) = New NoteCellFormatter(New NoteText(Translator.Translate("Average")))
        End If

        If _totalsDown = MarkerStyle.Custom Then
            tableView(columns(iHeadCol))(rows(iTotalsPosition)) = New NoteCellFormatter(New NoteText(Translator.Translate("Total")))
        End If

        If _totalsAcross <> MarkerStyle.HideTotals And _totalsDown <> MarkerStyle.HideTotals Then
            ' The corner shows "-" as a placeholder; the fill methods overwrite it when both
            ' totals are requested and allowed.
            tableView(columns(iTotalsPosition))(rows(iTotalsPosition)) = New NoteCellFormatter(New NoteText("-"))
        End If

        Return tableView

    End Function

    Private Sub PostFillConfiguration()

        ' The built-in headers are hidden because the header row and column are ordinary cells in
        ' the grid.
        _datagridview.DefaultCellStyle.WrapMode = DataGridViewTriState.[True]
        _datagridview.AllowUserToResizeRows = False
        _datagridview.AllowUserToOrderColumns = False
        _datagridview.RowHeadersVisible = False
        _datagridview.ColumnHeadersVisible = False
        _datagridview.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

    End Sub

    ''' <summary>
    ''' Applies the square cell size computed by CalculateCellSize to every row and column.
    ''' </summary>
    Protected Overrides Sub ApplyColumnWidths(Optional valueManuallyChanged As Boolean = False)

        ' Rows get at least the cell height and are set to height times _rowHeightFactor; the user
        ' cannot resize them.
        For Each row As DataGridViewRow In _datagridview.Rows
            row.MinimumHeight = _cellSize.Height
            row.Height = CInt(_cellSize.Height * _rowHeightFactor)
            row.Resizable = DataGridViewTriState.[False]
        Next
        For Each column As DataGridViewColumn In _datagridview.Columns
            column.Width = _cellSize.Width
            ' The name column is 20% wider: a 50-pixel cell gives a 60-pixel first column.
            If column.Index = 0 Then column.Width = CInt(_cellSize.Width * 1.2)
        Next

    End Sub

    ''' <summary>
    ''' Computes the element (row, column) size for the grid, based on the largest text name present.
    ''' </summary>
    Private Function CalculateCellSize(name As String, names As List(Of String)) As Size

        ' works out the size of row headings by finding the longest roadlink code.
        Dim graphics As System.Drawing.Graphics = Me.CreateGraphics()
        ' Text is measured in bold Tahoma at the default font size.
        Dim font As New Font("Tahoma", CSng(_defaultFontSize), FontStyle.Bold)
        ' Starts from the title's size; width and height are then widened separately to the
        ' largest found among all names.
        Dim headingSize As SizeF = graphics.MeasureString(name, font)
        For Each name1 As String In names
            Dim namesize As SizeF = graphics.MeasureString(name1, font)
            headingSize.Width = Math.Max(headingSize.Width, namesize.Width)
            headingSize.Height = Math.Max(headingSize.Height, namesize.Height)
        Next
        ' Adds 20% padding: a largest text of 50x15 gives a 60x18 cell.
        Dim cellSize As Size = New Size(CInt(headingSize.Width * 1.2), CInt(headingSize.Height * 1.2))

        ' The label is reset on each call so that an earlier fallback to "\" does not persist
        ' after a load with longer names.
        _stringFromToTo = Translator.Translate("From \ To")
        Dim nameWidth = graphics.MeasureString(_stringFromToTo, font)
        ' The label is compared with the padded width before the 18-pixel minimum is applied.
        If nameWidth.Width > cellSize.Width Then
            _stringFromToTo = "\"
        End If

        ' Both the Graphics and the Font are created in this method, so it disposes both.
        graphics.Dispose()
        font.Dispose()

        ' Minimum of 18 pixels on each side: a 10x12 text becomes 12x14 after padding, then 18x18.
        cellSize = New Size(Math.Max(cellSize.Width, 18), Math.Max(cellSize.Height, 18))

        Return cellSize

    End Function


#Region "Selection Control"

    ''' <summary>
    ''' On each selection change, it re-evaluates every header cell in column 0 and row 0, skipping
    ''' the corner at index 0.
    ''' </summary>
    Private Sub _Matrix_GridSelectedCellChange(data As List(Of DataItemEditor)) Handles Me.GridSelectedCellChange

        If Not _highlightSelectedHeaders Then Return

        For row = 1 To _datagridview.RowCount - 1
            Dim item = _datagridview.Rows(row).Cells(0)
            ' Only cells tagged HeaderCellFormatter are shaded, so note cells such as the total
            ' labels keep their look.
            If TypeOf item.Tag Is HeaderCellFormatter Then ShadeCell(item)
        Next
        For col = 1 To _datagridview.ColumnCount - 1
            Dim item = _datagridview.Rows(0).Cells(col)
            If TypeOf item.Tag Is HeaderCellFormatter Then ShadeCell(item)
        Next

    End Sub

    ''' <summary>
    ''' Shades the cell if it is in the same row or column as a selected cell.
    ''' </summary>
    ''' <param name="cell"></param>
    Private Sub ShadeCell(cell As DataGridViewCell)

        Dim shade As Boolean = False

        Dim selectedCell As DataGridViewCell = Nothing
        ' Only the first entry of SelectedCells is checked; with several cells selected, the other
        ' selections do not affect the shading.
        If cell.DataGridView.SelectedCells.Count > 0 Then
            selectedCell = cell.DataGridView.SelectedCells(0)
        End If

        'If we have a selected cell then we can test it
        If selectedCell IsNot Nothing AndAlso (cell.RowIndex = 0 And cell.ColumnIndex > 0 And
            cell.ColumnIndex = selectedCell.ColumnIndex) Then
            shade = True
        End If
        If selectedCell IsNot Nothing AndAlso (cell.ColumnIndex = 0 And cell.RowIndex > 0 And
            cell.RowIndex = selectedCell.RowIndex) Then
            shade = True
        End If

        ' Non-matching headers are reset to control colours, which removes the highlight left by
        ' an earlier selection.
        If shade Then
            'select
            cell.Style.BackColor = System.Drawing.SystemColors.Highlight
            cell.Style.ForeColor = System.Drawing.SystemColors.HighlightText
        Else
            'unselect
            cell.Style.BackColor = System.Drawing.SystemColors.Control
            cell.Style.ForeColor = System.Drawing.SystemColors.ControlText
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Clears the _updatingGrid flag whenever a cell value changes.
    ''' </summary>
    Private Sub OnCellValueChanged() Handles _datagridview.CellValueChanged
        _updatingGrid = False

    End Sub

    ''' <summary>
    ''' Moves the selection to the editable cell to the right, wrapping to the next row and then to
    ''' the top.
    ''' </summary>
    Public Sub SelectNextEditableCell()

        Dim i As Integer
        Dim j As Integer

        ' The scan skips the header row and column and stops at the first selected
        ' ValidatedCellFormatter cell, searching column by column.
        For i = 1 To _datagridview.Columns.Count - 1

            For j = 1 To _datagridview.Rows.Count - 1

                If TypeOf (_datagridview.Item(i, j).Tag) Is ValidatedCellFormatter Then
                    If _datagridview.Item(i, j).Selected Then
                        'Searching for next
                        GoTo FOUND
                    End If
                End If

            Next
        Next

        ' If no editable cell is selected, the selection is left unchanged.
        Return

FOUND:

        ' Moving right past the last column, or onto a non-editable cell such as the totals
        ' column, wraps to column 1 of the next row.
        i += 1
        If i >= _datagridview.Columns.Count OrElse Not TypeOf (_datagridview.Item(i, j).Tag) Is ValidatedCellFormatter Then

            i = 1
            j += 1
            ' Past the last row, or onto a non-editable first cell such as the totals row, goes
            ' back to row 1. With 3 names and both totals, cell (3, 3) goes to (4, 3), then (1,
            ' 4), and ends at (1, 1).
            If j >= _datagridview.Rows.Count OrElse Not TypeOf (_datagridview.Item(i, j).Tag) Is ValidatedCellFormatter Then j = 1
        End If

        ' Clears any existing selection so that exactly one cell is selected afterwards.
        _datagridview.ClearSelection()

        _datagridview.Item(i, j).Selected = True

        _datagridview.SetLocation(i, j)

    End Sub


#Region "Highjack Key_event"

    ''' <summary>
    ''' Shadows the inherited KeyDown, so handlers attached to this control receive the inner grid's
    ''' key events, with the inner grid as sender.
    ''' </summary>
    Public Shadows Event KeyDown As MatrixKeyDownHandler
    Private Sub DataGridView_KeyDown(sender As Object, e As KeyEventArgs) Handles _datagridview.KeyDown
        RaiseEvent KeyDown(sender, e)
    End Sub

#End Region

    Public ReadOnly Property LastElementIsSelected As Boolean
        Get
            ' Checks the bottom-right grid cell. That cell is a totals cell when either total is
            ' shown, and the (n, n) data cell when neither is.
            Return _datagridview.Item(_datagridview.Columns.Count - 1, _datagridview.Rows.Count - 1).Selected
        End Get
    End Property

End Class
End Namespace
