Imports ClosedXML.Excel

Namespace ExcelWrapper
    ''' <summary>
    ''' A workbook opened from its file, whose cells are read and written by A1 reference
    ''' ("Sheet1!B3", "'Peak''s'!B3", or "B3" on the active sheet). The work is done by ClosedXML:
    ''' no spreadsheet program runs, so the workbook is held in memory. Writes and highlights change
    ''' that copy only and are dropped on Close, as closing the spreadsheet without saving would drop
    ''' them; no user selects cells in it, so SelectionChanged is not raised.
    ''' </summary>
    Public Class ExcelWrapper

        Public Event Quitting()
        Public Event SelectionChanged(ByVal cellReference As String)

        ''' <summary>
        ''' The value, formula and look of a cell before it was first written or highlighted.
        ''' </summary>
        Private Class SavedCell
            Public Cell As IXLCell
            Public Value As XLCellValue
            Public Formula As String
            Public BackColour As XLColor
            Public Pattern As XLFillPatternValues
            Public FontColour As XLColor
            Public Bold As Boolean
        End Class

        Private _workbook As XLWorkbook
        Private ReadOnly _savedCells As New Dictionary(Of String, SavedCell)
        Private _highlightedCell As String = ""

        Public Sub Open(ByVal filePath As String)
            Close()
            _workbook = New XLWorkbook(filePath)
        End Sub

        ''' <summary>
        ''' Drops the workbook and its unsaved changes, then raises Quitting.
        ''' </summary>
        Public Sub Close()
            If _workbook Is Nothing Then Return
            _savedCells.Clear()
            _highlightedCell = ""
            _workbook.Dispose()
            _workbook = Nothing
            RaiseEvent Quitting()
        End Sub

        ''' <summary>
        ''' The cell's value as text (a formula gives its result), or Nothing for an empty cell.
        ''' Throws for a reference that names no cell of the workbook.
        ''' </summary>
        Public Function ReadCell(ByVal reference As String) As String
            Dim cell As IXLCell = GetCell(reference)
            If cell.Value.IsBlank Then Return Nothing
            Return cell.Value.ToString()
        End Function

        ''' <summary>
        ''' Writes text into the cell with the given fill, font colour and weight. The cell's first
        ''' state is kept for RestoreAllHighlightedCells.
        ''' </summary>
        Public Sub WriteCellString(ByVal reference As String, ByVal text As String, ByVal backColour As Color, ByVal fontColour As Color, ByVal bold As Boolean)
            Dim cell As IXLCell = GetCell(reference)
            SaveCell(cell)
            cell.Value = text
            SetLook(cell, backColour, fontColour, bold)
        End Sub

        ''' <summary>
        ''' Restores the cell highlighted last, then colours this one; an empty reference only
        ''' restores.
        ''' </summary>
        Public Sub HighlightIndividualCell(ByVal reference As String, ByVal backColour As Color, ByVal fontColour As Color)
            If _highlightedCell <> "" Then
                RestoreCell(_highlightedCell)
                _highlightedCell = ""
            End If
            If reference Is Nothing OrElse reference.Trim() = "" Then Return

            Dim cell As IXLCell = GetCell(reference)
            SaveCell(cell)
            SetLook(cell, backColour, fontColour, cell.Style.Font.Bold)
            _highlightedCell = CellKey(cell)
        End Sub

        Public Sub RestoreAllHighlightedCells()
            For Each cellKey As String In New List(Of String)(_savedCells.Keys)
                RestoreCell(cellKey)
            Next
            _highlightedCell = ""
        End Sub

        Private Function GetCell(ByVal reference As String) As IXLCell
            If _workbook Is Nothing Then Throw New InvalidOperationException("No workbook is open.")

            Dim cellAddress As String = ExcelHelpers.GetCellFromAddress(reference)
            If cellAddress = "" Then Throw New ArgumentException(String.Format("'{0}' names no cell.", reference))

            Dim sheetName As String = ExcelHelpers.GetRawSheetFromAddress(reference)
            Dim sheet As IXLWorksheet
            If sheetName = "" Then
                sheet = _workbook.Worksheets.FirstOrDefault(Function(worksheet) worksheet.TabActive)
                If sheet Is Nothing Then sheet = _workbook.Worksheet(1)
            Else
                If sheetName.Length >= 2 AndAlso sheetName.StartsWith("'") AndAlso sheetName.EndsWith("'") Then
                    sheetName = sheetName.Substring(1, sheetName.Length - 2).Replace("''", "'")
                End If
                sheet = _workbook.Worksheet(sheetName)
            End If
            Return sheet.Cell(cellAddress)
        End Function

        Private Sub SaveCell(ByVal cell As IXLCell)
            If _savedCells.ContainsKey(CellKey(cell)) Then Return
            _savedCells.Add(CellKey(cell), New SavedCell With {
                .Cell = cell,
                .Value = cell.Value,
                .Formula = If(cell.HasFormula, cell.FormulaA1, Nothing),
                .BackColour = cell.Style.Fill.BackgroundColor,
                .Pattern = cell.Style.Fill.PatternType,
                .FontColour = cell.Style.Font.FontColor,
                .Bold = cell.Style.Font.Bold})
        End Sub

        Private Sub RestoreCell(ByVal cellKey As String)
            Dim saved As SavedCell = Nothing
            If Not _savedCells.TryGetValue(cellKey, saved) Then Return
            Dim cell As IXLCell = saved.Cell
            If saved.Formula IsNot Nothing Then
                cell.FormulaA1 = saved.Formula
            Else
                cell.Value = saved.Value
            End If
            cell.Style.Fill.BackgroundColor = saved.BackColour
            cell.Style.Fill.PatternType = saved.Pattern
            cell.Style.Font.FontColor = saved.FontColour
            cell.Style.Font.Bold = saved.Bold
            _savedCells.Remove(cellKey)
        End Sub

        Private Shared Function CellKey(ByVal cell As IXLCell) As String
            Return cell.Worksheet.Name & "!" & cell.Address.ToStringRelative()
        End Function

        Private Shared Sub SetLook(ByVal cell As IXLCell, ByVal backColour As Color, ByVal fontColour As Color, ByVal bold As Boolean)
            cell.Style.Fill.BackgroundColor = XLColor.FromColor(backColour)
            cell.Style.Font.FontColor = XLColor.FromColor(fontColour)
            cell.Style.Font.Bold = bold
        End Sub

    End Class
End Namespace
