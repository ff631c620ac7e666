' Formatters that style DataGridView cells and fill them from different sources: model-backed
' fields, headers, fixed values, totals and notes. Each subclass's ApplyStyle sets the read-only
' flag and colours, then calls the shared SetCellText, which writes the text in the way that suits
' a text box, combo box or check box cell. ValidatedCellFormatter takes its appearance from its
' editor's FieldDisplayState and stores that state in the style Tag, where the grid's painting
' code reads it back. TotalCellFormatter holds a list of other formatters and computes its text
' from the validated ones among them, showing ERROR if any of their items lies outside the data
' root.
Imports System.ComponentModel
Imports Framework.DataFileNS
Imports Core
Imports Utilities
Imports ItemEditors
Imports DataEditorFields
Imports App.FileLoading
Imports App.Common
Imports Totalling

Namespace CellFormatting
    ''' <summary>
    ''' Wraps either a plain string or an arbitrary object for display; ToString prefers the object
    ''' when one was given.
    ''' </summary>
    Friend Class CellValue
        Private _text As String
        Private _backingObject As Object

        Public Sub New(ByVal valueIn As String)
            Me._text = valueIn
        End Sub

        Public Overrides Function ToString() As String
            ' Only the string constructor leaves the backing object unset, so in that case this
            ' returns the text it was given.
            If Me._backingObject Is Nothing Then
                Return Me._text
            End If
            Return Me._backingObject.ToString
        End Function

        Public Sub New(ByVal o As Object)
            Me._backingObject = o
        End Sub

        Public ReadOnly Property BackingObject As Object
            Get
                Return Me._backingObject
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Formats a cell bound to a data item through its DataItemEditor, which supplies both the
    ''' display state and the value shown.
    ''' </summary>
    Friend Class ValidatedCellFormatter
        Inherits CellFormatter

        Private _dataFile As DataFile
        Private _validator As DataItemEditor
        ''' <summary>
        ''' Stored for callers through SetIconHitRegion and IconHitRegion; nothing in ApplyStyle
        ''' reads it.
        ''' </summary>
        Private _iconHitRegion As Region = Nothing

        Public ReadOnly Property validator As DataItemEditor
            Get
                Return Me._validator
            End Get
        End Property

        Public ReadOnly Property IconHitRegion As Region
            Get
                Return Me._iconHitRegion
            End Get
        End Property

        Public Sub New(ByVal dataFileIn As DataFile, ByVal validatorIn As DataItemEditor)
            Me._dataFile = dataFileIn
            Me._validator = validatorIn
        End Sub

        Public Sub SetIconHitRegion(ByVal region As Region)
            Me._iconHitRegion = region
        End Sub

        Public Overrides Sub ApplyStyle(ByVal cell As DataGridViewCell)
            Dim cellStyle As New DataGridViewCellStyle
            ' An item outside the data file's data root gets a read-only red cell reading ERROR
            ' instead of its value; TotalCellFormatter applies the same test to each cell it
            ' totals.
            If DataModelUtilities.UtilDataModel.IsOutsideDataRoot(Me._dataFile, Me.validator.DataItem) Then
                cellStyle.BackColor = Color.White
                cellStyle.ForeColor = Color.Black
                cellStyle.BackColor = Color.Red
                cell.ReadOnly = True
                Me.SetCellText(cell, "ERROR")
                cell.Style = cellStyle
            Else
                ' Background is grey when the field is not editable; otherwise a result gets a
                ' colour that depends on whether results are up to date, and an editable
                ' non-result cell keeps the default.
                Dim state As FieldDisplayState = Me.validator.State
                cellStyle = New DataGridViewCellStyle
                If Not state.IsEditable Then
                    cellStyle.BackColor = Color.LightGray
                ElseIf state.IsResult Then
                    If state.ResultsUpToDate Then
                        cellStyle.BackColor = ColorPalette.UpToDateResultColor
                    Else
                        cellStyle.BackColor = ColorPalette.OutOfDateResultColor
                    End If
                End If
                If state.IsHighlighted Then
                    cellStyle.ForeColor = state.DisplayColor
                    cellStyle.SelectionForeColor = state.DisplayColor
                End If
                ' Applied after the highlight colour, so a non-editable cell has grey text even
                ' when highlighted, while its selection colour keeps the highlight.
                If Not state.IsEditable Then
                    cellStyle.ForeColor = Color.Gray
                End If
                ' NavigatingDataGridView.OnCellPainting reads this Tag back to blank out cells
                ' whose state is not visible.
                cellStyle.Tag = state
                ' Not binds tighter than Or, so the cell is read-only when it is not editable or
                ' when it holds a result.
                cell.ReadOnly = Not state.IsEditable Or state.IsResult
                cell.Style = cellStyle
                ' In debug mode, items whose schema node carries the debug_hide_element attribute
                ' are marked yellow after the style is assigned, overriding the background chosen
                ' above.
                If (AppState.DebugMode AndAlso (Not Me.validator.DataItem.Schema.SchemaNode.Attributes.ItemOf("b:debug_hide_element") Is Nothing)) Then
                    cell.Style.BackColor = Color.Yellow
                End If
                ' Text is written last so that the read-only flag is already in place when
                ' SetCellText decides how to write a check box.
                Me.SetCellText(cell, state.GetDisplayText(Me.validator.DisplayValue))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Base for all formatters; subclasses implement ApplyStyle and write their text through
    ''' SetCellText.
    ''' </summary>
    Public MustInherit Class CellFormatter
        Public MustOverride Sub ApplyStyle(ByVal cell As DataGridViewCell)

        ''' <summary>
        ''' Writes only when the text differs from the current value, so reapplying a style to an
        ''' unchanged cell does not set Value again.
        ''' </summary>
        Protected Sub SetCellText(ByVal cell As DataGridViewCell, ByVal text As String)
            If (CStr(cell.Value) <> text) Then
                Dim comboBoxCell As DataGridViewComboBoxCell
                Dim item As String
                ' A combo box cell can only hold a value from its item list, so text that is not
                ' in the list is shown through the style's NullValue and the cell value is
                ' cleared. For example, with items "A" and "B" and text "C", Value becomes Nothing
                ' and NullValue becomes "C".
                If (TypeOf cell Is DataGridViewComboBoxCell) Then
                    comboBoxCell = DirectCast(cell, DataGridViewComboBoxCell)
                    Dim found As Boolean = False
                    Dim enumerator As IEnumerator = Nothing
                    Try
                        enumerator = comboBoxCell.Items.GetEnumerator
                        Do While enumerator.MoveNext
                            item = CStr(enumerator.Current)
                            If (item = text) Then
                                found = True
                            End If
                        Loop
                    Finally
                        If TypeOf enumerator Is IDisposable Then
                            TryCast(enumerator, IDisposable).Dispose()
                        End If
                    End Try
                    If Not found Then
                        If (CStr(cell.Style.NullValue) <> text) Then
                            cell.Style.NullValue = text
                        End If
                        cell.Value = Nothing
                    Else
                        cell.Value = text
                    End If
                ElseIf TypeOf cell Is DataGridViewCheckBoxCell Then
                    ' Text that Boolean.TryParse rejects, such as "", leaves the box unchecked.
                    Dim isChecked As Boolean = False
                    Boolean.TryParse(text, isChecked)
                    ' Gives the grid a current cell, the top-left one, before an edit starts; this
                    ' needs at least one row and one column.
                    If (cell.DataGridView.CurrentCell Is Nothing) Then
                        cell.DataGridView.CurrentCell = cell.DataGridView.Rows.Item(0).Cells.Item(0)
                    End If
                    ' A read-only cell has its value set directly, while an editable one has the
                    ' assignment wrapped in BeginEdit and EndEdit.
                    Dim canEdit As Boolean = Not cell.ReadOnly
                    If canEdit Then
                        cell.DataGridView.BeginEdit(True)
                    End If
                    cell.Value = isChecked
                    If canEdit Then
                        cell.DataGridView.EndEdit()
                    End If
                Else
                    cell.Value = text
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Formats a fixed, read-only header cell with control colours and an optional alignment.
    ''' </summary>
    Friend Class HeaderCellFormatter
        Inherits CellFormatter

        Private _text As String
        ''' <summary>
        ''' Left at the enum's default value when the one-argument constructor is used.
        ''' </summary>
        Private _alignment As DataGridViewContentAlignment

        Public Sub New(ByVal valueIn As String)
            Me._text = valueIn
        End Sub

        Public Sub New(ByVal valueIn As String, ByVal alignIn As DataGridViewContentAlignment)
            Me._text = valueIn
            Me._alignment = alignIn
        End Sub

        Public Overrides Sub ApplyStyle(ByVal cell As DataGridViewCell)
            ' Clears any style left by earlier formatting, so that only the settings below apply.
            cell.Style = Nothing
            cell.ReadOnly = True
            ' The bold-or-regular font from settings is applied only while hidden items are not
            ' shown; otherwise the cell keeps the grid's font.
            If Not AppState.ShowHiddenItems Then
                cell.Style.Font = New Font(cell.DataGridView.Font, If(AppHost.SettingsFramework.WindowFontBold, FontStyle.Bold, FontStyle.Regular))
            End If
            cell.Style.Alignment = Me._alignment
            cell.Style.BackColor = SystemColors.Control
            cell.Style.ForeColor = SystemColors.ControlText
            Me.SetCellText(cell, Me._text)
        End Sub
    End Class

    ''' <summary>
    ''' Shows a fixed CellValue read-only in control colours.
    ''' </summary>
    Friend Class ValueCellFormatter
        Inherits CellFormatter

        Private _value As CellValue

        Public ReadOnly Property Value As CellValue
            Get
                Return Me._value
            End Get
        End Property

        Public Sub New(ByVal valueIn As CellValue)
            Me._value = valueIn
        End Sub

        Public Overrides Sub ApplyStyle(ByVal cell As DataGridViewCell)
            cell.ReadOnly = True
            cell.Style.BackColor = SystemColors.Control
            cell.Style.ForeColor = SystemColors.ControlText
            Me.SetCellText(cell, Me._value.ToString)
        End Sub
    End Class

    ''' <summary>
    ''' Computes a read-only total over a list of other formatters, in the way that the MarkerStyle
    ''' selects.
    ''' </summary>
    Friend Class TotalCellFormatter
        Inherits CellFormatter

        Private _dataFile As DataFile
        ''' <summary>
        ''' Both constructors overwrite this default.
        ''' </summary>
        Private _totalStyle As MarkerStyle = MarkerStyle.Average
        Private _totallingCells As List(Of CellFormatter)
        ''' <summary>
        ''' Set only by the four-argument constructor, and called only for MarkerStyle.Custom.
        ''' </summary>
        Private _getTotalValueText As Func(Of List(Of CellFormatter), String)

        Public Sub New(ByVal dataFileIn As DataFile, ByVal totalStyleIn As MarkerStyle, ByVal totallingCellsIn As List(Of CellFormatter))
            Me._dataFile = dataFileIn
            Me._totalStyle = totalStyleIn
            Me._totallingCells = totallingCellsIn
        End Sub

        Public Sub New(ByVal dataFileIn As DataFile, ByVal totalStyleIn As MarkerStyle, ByVal totallingCellsIn As List(Of CellFormatter), ByVal fGetTotalValueStr As Func(Of List(Of CellFormatter), String))
            Me._dataFile = dataFileIn
            Me._totalStyle = totalStyleIn
            Me._totallingCells = totallingCellsIn
            Me._getTotalValueText = fGetTotalValueStr
        End Sub

        Public Overrides Sub ApplyStyle(ByVal cell As DataGridViewCell)
            cell.ReadOnly = True
            cell.Style.BackColor = Color.AliceBlue
            cell.Style.ForeColor = Color.Navy
            ' An empty list shows N/A for every total style, before any style-specific work is
            ' done.
            If (Me._totallingCells.Count = 0) Then
                Me.SetCellText(cell, "N/A")
                Return
            End If

            Dim enumerator As List(Of CellFormatter).Enumerator = Nothing
            Try
                enumerator = Me._totallingCells.GetEnumerator
                Do While enumerator.MoveNext
                    Dim formatter As CellFormatter = enumerator.Current
                    ' A single validated item outside the data root turns the whole total into
                    ' ERROR, with the same red style that ValidatedCellFormatter uses.
                    If ((TypeOf formatter Is ValidatedCellFormatter) AndAlso DataModelUtilities.UtilDataModel.IsOutsideDataRoot(Me._dataFile, DirectCast(formatter, ValidatedCellFormatter).validator.DataItem)) Then
                        Dim errorStyle As New DataGridViewCellStyle
                        errorStyle.BackColor = Color.White
                        errorStyle.ForeColor = Color.Black
                        errorStyle.BackColor = Color.Red
                        cell.ReadOnly = True
                        Me.SetCellText(cell, "ERROR")
                        cell.Style = errorStyle
                        Exit Sub
                    End If
                Loop
            Finally
                enumerator.Dispose()
            End Try

            ' The output format is the longest DisplayFormat among the validated cells, starting
            ' from "0". With formats "0" and "0.00", "0.00" wins, so a sum of 1.5 and 2 prints as
            ' 3.50. Length is the only measure, so when two formats tie, the one found first is
            ' kept.
            Dim format As String = "0"
            Dim formatEnumerator As List(Of CellFormatter).Enumerator = Nothing
            Try
                formatEnumerator = Me._totallingCells.GetEnumerator
                Do While formatEnumerator.MoveNext
                    Dim formatter As CellFormatter = formatEnumerator.Current
                    If ((TypeOf formatter Is ValidatedCellFormatter) AndAlso (DirectCast(formatter, ValidatedCellFormatter).validator.DisplayFormat.Length > format.Length)) Then
                        format = DirectCast(formatter, ValidatedCellFormatter).validator.DisplayFormat
                    End If
                Loop
            Finally
                formatEnumerator.Dispose()
            End Try
            ' Formatters that are not validated, such as headers or notes, are skipped by every
            ' style below.
            Dim totalStyle As MarkerStyle = Me._totalStyle
            If (totalStyle = MarkerStyle.Average) Then
                Dim sum As Double = 0
                Dim validatedCount As Integer = 0
                Dim averageEnumerator As List(Of CellFormatter).Enumerator = Nothing
                Try
                    averageEnumerator = Me._totallingCells.GetEnumerator
                    Do While averageEnumerator.MoveNext
                        Dim current As CellFormatter = averageEnumerator.Current
                        If (TypeOf current Is ValidatedCellFormatter) Then
                            ' For Average and Sum, each validated DisplayValue must convert with
                            ' CDbl.
                            sum += CDbl(DirectCast(current, ValidatedCellFormatter).validator.DisplayValue)
                            validatedCount += 1
                        End If
                    Loop
                Finally
                    averageEnumerator.Dispose()
                End Try

                ' The divisor counts only validated entries. Two validated values 4 and 6 in a
                ' three-entry list give 10 / 2 = 5.00 with "0.00".
                If (validatedCount = 0) Then
                    Me.SetCellText(cell, "N/A")
                    Return
                End If
                Dim average As Double = (sum / CDbl(validatedCount))
                Me.SetCellText(cell, average.ToString(format))
            ElseIf (totalStyle = MarkerStyle.Sum) Then
                Dim total As Double = 0
                Dim sumEnumerator As List(Of CellFormatter).Enumerator = Nothing
                Try
                    sumEnumerator = Me._totallingCells.GetEnumerator
                    Do While sumEnumerator.MoveNext
                        Dim formatter As CellFormatter = sumEnumerator.Current
                        If (TypeOf formatter Is ValidatedCellFormatter) Then
                            total += CDbl(DirectCast(formatter, ValidatedCellFormatter).validator.DisplayValue)
                        End If
                    Loop
                Finally
                    sumEnumerator.Dispose()
                End Try

                Me.SetCellText(cell, total.ToString(format))
            ElseIf (totalStyle = MarkerStyle.ShowTotals) Then
                ' The validated cells' data items go to the totaliser, which returns the display
                ' text; each DataItem is cast to IXmlTextSerializable.
                Dim items As New List(Of IXmlTextSerializable)
                Dim itemEnumerator As List(Of CellFormatter).Enumerator = Nothing
                Try
                    itemEnumerator = Me._totallingCells.GetEnumerator
                    Do While itemEnumerator.MoveNext
                        Dim formatter As CellFormatter = itemEnumerator.Current
                        If (TypeOf formatter Is ValidatedCellFormatter) Then
                            items.Add(DirectCast(DirectCast(formatter, ValidatedCellFormatter).validator.DataItem, IXmlTextSerializable))
                        End If
                    Loop
                Finally
                    itemEnumerator.Dispose()
                End Try

                Me.SetCellText(cell, TotaliserHolder.DataTotaliser.GetDisplayResult(Me._dataFile, Totaliser.TotallingMode.Space, items))
            ElseIf (totalStyle = MarkerStyle.Custom) Then
                Me.SetCellText(cell, Me._getTotalValueText.Invoke(Me._totallingCells))
            Else
                ' Any other MarkerStyle value raises an exception after the colours above have
                ' been set.
                Throw New Exception("Invalid Totalling Type.")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Shows a NoteText read-only in the same colours as totals; RowComparer keeps rows with note
    ''' cells below ordinary rows.
    ''' </summary>
    Friend Class NoteCellFormatter
        Inherits CellFormatter

        Private _value As NoteText

        Public ReadOnly Property Value As NoteText
            Get
                Return Me._value
            End Get
        End Property

        Public Sub New(ByVal valueIn As NoteText)
            Me._value = valueIn
        End Sub

        Public Overrides Sub ApplyStyle(ByVal cell As DataGridViewCell)
            cell.ReadOnly = True
            cell.Style.BackColor = Color.AliceBlue
            cell.Style.ForeColor = Color.Navy
            Me.SetCellText(cell, Me._value.ToString)
        End Sub
    End Class

    ''' <summary>
    ''' Wraps a string so that note cells can be told apart by type; ToString returns the string
    ''' unchanged.
    ''' </summary>
    Friend Class NoteText
        Private _text As String

        Public Sub New(ByVal valueIn As String)
            Me._text = valueIn
        End Sub

        Public Overrides Function ToString() As String
            Return Me._text
        End Function
    End Class
End Namespace
