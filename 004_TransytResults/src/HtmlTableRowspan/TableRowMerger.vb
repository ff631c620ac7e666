' Merges vertically repeated key-column cells in every HTML table of an XmlDocument into rowspan
' cells, and adjusts inline borders around the merged blocks. MergeKeyColumnCells builds runs
' column by column, passing each run of the previous column to SplitGroupsByColumn, so a run in
' one column never crosses a run boundary of an earlier column. It then fills lists of rowspan
' targets, cells to delete and cells needing border changes, using the row and cell helpers on the
' unchanged tree. Styles, rowspans and removals are written only after every list is filled,
' because the helpers locate cells by td position.
Imports System.Xml

Namespace HtmlTableRowspan
Friend Class TableRowMerger
    Public Shared Sub MergeKeyColumnCells(ByVal document As XmlDocument)
        Dim mergeGroups As New List(Of List(Of XmlNode))
        ' Runs from all tables and all columns accumulate in mergeGroups; only direct tr children
        ' of a table and direct td children of a row are considered.
        For Each tableNode As XmlNode In document.SelectNodes("//table")
            Dim firstCells As New List(Of XmlNode)
            For Each tableRow As XmlNode In tableNode.SelectNodes("tr")
                ' A row with no td contributes Nothing here, which SplitGroupsByColumn treats as a
                ' run breaker.
                firstCells.Add(tableRow.SelectNodes("td")(0))
            Next

            Dim currentGroups As New List(Of List(Of XmlNode))
            currentGroups.Add(firstCells)
            Dim columnIndex As Integer = 0

            ' Columns 0 through 10 are examined, eleven in all. Each pass refines every run of the
            ' previous pass: with key texts A,A,A in column 0 and X,X,Y in column 1, the runs
            ' become [A,A,A], then [X,X] and [Y].
            While columnIndex <= 10
                Dim nextGroups As New List(Of List(Of XmlNode))

                For Each currentGroup In currentGroups
                    nextGroups.AddRange(SplitGroupsByColumn(currentGroup, columnIndex))
                Next

                mergeGroups.AddRange(nextGroups)
                currentGroups = nextGroups
                columnIndex += 1
            End While
        Next

        Dim rowspanCells As New List(Of Tuple(Of XmlNode, Integer))
        Dim cellsToRemove As New List(Of XmlNode)
        Dim noBottomBorderCells As New List(Of XmlNode)
        Dim topBorderCells As New List(Of XmlNode)

        ' Only runs of two or more cells merge. The top cell stays and later gets a rowspan equal
        ' to the run length, and every other cell is queued for deletion once.
        For Each spanGroup In mergeGroups


            If spanGroup.Count > 1 Then

                For cellIndex As Integer = 0 To spanGroup.Count - 1

                    If cellIndex = 0 Then
                        rowspanCells.Add(New Tuple(Of XmlNode, Integer)(spanGroup(cellIndex), spanGroup.Count))
                    ElseIf Not cellsToRemove.Contains(spanGroup(cellIndex)) Then
                        cellsToRemove.Add(spanGroup(cellIndex))
                    End If
                Next
            End If

        Next

        ' Border pass: above each merged block, the block's row gets a top border and the row
        ' above loses its bottom border, and the same happens below the block; the first two rows
        ' and the table's last row are exempt.
        For Each group In mergeGroups


            If group.Count > 1 Then


                Dim lastIndex As Integer = group.Count - 1

                For index As Integer = 0 To lastIndex

                    Dim cell As XmlNode = group(index)
                    Dim row As XmlNode = group(index).ParentNode
                    Dim table As XmlNode = row.ParentNode
                    Dim rowIndex As Integer = 0

                    ' Finds the row's position among the table's tr children by reference
                    ' equality.
                    For Each tableRow As XmlNode In table.SelectNodes("tr")


                        If tableRow.Equals(row) Then

                            Exit For
                        End If

                        rowIndex += 1
                    Next

                    Dim isLast As Boolean = index = group.Count - 1
                    ' Runs cover consecutive rows, so rowIndex - index is the block's first row.
                    ' The block ends at the table's last row when that plus its length equals the
                    ' row count, e.g. 5 rows and a block of 2 starting at row 3: 3 + 2 = 5.
                    Dim reachesTableEnd As Boolean = rowIndex - index + group.Count = table.SelectNodes("tr").Count
                    Dim isFirst As Boolean = index = 0
                    Dim isNearTop As Boolean = rowIndex < 2

                    ' The block's first cell and everything to its right get a top border. The
                    ' previous row, from the same td position on, drops its bottom border; if that
                    ' row is shorter, GetCellAbove returns Nothing and GetCellsFrom yields no
                    ' cells.
                    If isFirst AndAlso Not isNearTop Then

                        For Each rowCell As XmlNode In GetCellsFrom(row, cell)

                            If Not topBorderCells.Contains(rowCell) Then
                                topBorderCells.Add(rowCell)
                            End If
                        Next

                        Dim adjacentRow As XmlNode = GetPreviousRow(group(index).ParentNode)


                        If adjacentRow IsNot Nothing Then

                            For Each adjacentCell As XmlNode In GetCellsFrom(adjacentRow, GetCellAbove(cell))

                                If Not noBottomBorderCells.Contains(adjacentCell) Then
                                    noBottomBorderCells.Add(adjacentCell)
                                End If
                            Next
                        End If
                    End If

                    ' At the block's last row, that row from the cell rightward and the rowspan
                    ' cell itself drop their bottom border, and the next row from the same
                    ' position on gets a top border.
                    If isLast And Not reachesTableEnd Then

                        For Each rowCell As XmlNode In GetCellsFrom(row, cell)

                            If Not noBottomBorderCells.Contains(rowCell) Then
                                noBottomBorderCells.Add(rowCell)
                            End If
                        Next

                        If Not noBottomBorderCells.Contains(group(0)) Then
                            noBottomBorderCells.Add(group(0))
                        End If

                        Dim adjacentRow As XmlNode = GetNextRow(group(index).ParentNode)


                        If adjacentRow IsNot Nothing Then

                            For Each adjacentCell As XmlNode In GetCellsFrom(adjacentRow, GetCellBelow(cell))

                                If Not topBorderCells.Contains(adjacentCell) Then
                                    topBorderCells.Add(adjacentCell)
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next

        For Each topCell As XmlNode In topBorderCells


            ' The rule is prepended, so a border declaration already in the cell's style comes
            ' later and takes precedence under CSS.
            If topCell.Attributes("style") Is Nothing Then
                Dim styleAttribute As XmlAttribute = topCell.OwnerDocument.CreateAttribute("style")
                topCell.Attributes.Append(styleAttribute)
            End If

            topCell.Attributes("style").InnerText = "border-top:1px solid black;" & topCell.Attributes("style").InnerText
        Next

        For Each bottomCell As XmlNode In noBottomBorderCells


            If bottomCell.Attributes("style") Is Nothing Then
                Dim bottomStyleAttribute As XmlAttribute = bottomCell.OwnerDocument.CreateAttribute("style")
                bottomCell.Attributes.Append(bottomStyleAttribute)
            End If

            bottomCell.Attributes("style").InnerText = "border-bottom:0px solid black;" & bottomCell.Attributes("style").InnerText
        Next

        For Each tuple As Tuple(Of XmlNode, Integer) In rowspanCells


            If tuple.Item1.Attributes("rowspan") Is Nothing Then
                Dim rowspanAttribute As XmlAttribute = tuple.Item1.OwnerDocument.CreateAttribute("rowspan")
                tuple.Item1.Attributes.Append(rowspanAttribute)
            End If

            ' The Integer run length is converted implicitly to text, so 3 becomes "3".
            tuple.Item1.Attributes("rowspan").InnerText = tuple.Item2
        Next

        ' Deletion comes last because every earlier step finds cells by td position, which removal
        ' would shift.
        For Each removedCell As XmlNode In cellsToRemove
            removedCell.ParentNode.RemoveChild(removedCell)
        Next
    End Sub

    ''' <summary>
    ''' Splits one run into sub-runs of consecutive rows whose td at columnIndex is a key column
    ''' with equal text; each input cell only identifies its row. The result holds columnIndex key
    ''' cells, and its final list may be empty, which later steps skip since they need Count &gt; 1.
    ''' </summary>
    Private Shared Function SplitGroupsByColumn(ByVal cells As List(Of XmlNode), ByVal columnIndex As Integer) As List(Of List(Of XmlNode))
        Dim groups As New List(Of List(Of XmlNode))
        Dim currentGroup As New List(Of XmlNode)
        Dim currentText As String = ""
        Dim currentCell As XmlNode = Nothing

        For Each cell As XmlNode In cells
            Dim isKeyCell As Boolean = False

            If cell IsNot Nothing Then
                ' Indexing past a row's last td yields Nothing, so shorter rows act as breaks.
                Dim keyCell As XmlNode = cell.ParentNode.SelectNodes("td")(columnIndex)


                If keyCell IsNot Nothing Then


                    If keyCell.Attributes("IsKeyColumn") IsNot Nothing Then

                        ' Only the exact text "True" marks a key column.
                        If keyCell.Attributes("IsKeyColumn").InnerText = "True" Then
                            isKeyCell = True

                            ' A run breaks on changed text. Rows whose cell here is missing
                            ' or not a key column end the run.
                            If keyCell.InnerText <> currentText Or currentCell Is Nothing Then

                                If currentCell IsNot Nothing Then
                                    groups.Add(currentGroup)
                                    currentGroup = New List(Of XmlNode)
                                End If

                                currentText = keyCell.InnerText
                                currentCell = keyCell
                            End If

                            currentGroup.Add(keyCell)
                        End If
                    End If
                End If
            End If

            If Not isKeyCell AndAlso currentCell IsNot Nothing Then
                groups.Add(currentGroup)
                currentGroup = New List(Of XmlNode)
                currentCell = Nothing
            End If
        Next

        groups.Add(currentGroup)
        Return groups
    End Function

    ''' <summary>
    ''' Returns the td at the same position in the previous row, or Nothing when that row has fewer
    ''' cells; callers must ensure a previous row exists.
    ''' </summary>
    Private Shared Function GetCellAbove(ByVal cell As XmlNode) As XmlNode
        Dim cellIndex As Integer = 0

        For Each rowCell As XmlNode In cell.ParentNode.SelectNodes("td")

            If cell.Equals(rowCell) Then

                Exit For
            End If

            cellIndex += 1
        Next

        Dim otherIndex As Integer = 0
        Dim previousRow As XmlNode = GetPreviousRow(cell.ParentNode)

        For Each otherCell As XmlNode In previousRow.SelectNodes("td")

            If otherIndex = cellIndex Then
                Return otherCell
            End If

            otherIndex += 1
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors GetCellAbove for the following row, with the same requirement that such a row
    ''' exists.
    ''' </summary>
    Private Shared Function GetCellBelow(ByVal cell As XmlNode) As XmlNode
        Dim cellIndex As Integer = 0

        For Each rowCell As XmlNode In cell.ParentNode.SelectNodes("td")

            If cell.Equals(rowCell) Then

                Exit For
            End If

            cellIndex += 1
        Next

        Dim nextRow As XmlNode = GetNextRow(cell.ParentNode)
        Dim otherIndex As Integer = 0

        For Each otherCell As XmlNode In nextRow.SelectNodes("td")

            If otherIndex = cellIndex Then
                Return otherCell
            End If

            otherIndex += 1
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the tr after row among its parent's tr children, or Nothing when row is last.
    ''' </summary>
    Private Shared Function GetNextRow(ByVal row As XmlNode) As XmlNode
        Dim found As Boolean = False

        For Each tableRow As XmlNode In row.ParentNode.SelectNodes("tr")

            If found Then
                Return tableRow
            ElseIf row.Equals(tableRow) Then
                found = True
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the preceding tr, or Nothing when row is the first.
    ''' </summary>
    Private Shared Function GetPreviousRow(ByVal row As XmlNode) As XmlNode
        Dim previousRow As XmlNode = Nothing

        For Each tableRow As XmlNode In row.ParentNode.SelectNodes("tr")

            If row.Equals(tableRow) Then
                Return previousRow
            End If

            previousRow = tableRow
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns startCell and every td after it in row; if startCell is Nothing or not in row,
    ''' collection never starts and the list is empty.
    ''' </summary>
    Private Shared Function GetCellsFrom(ByVal row As XmlNode, ByVal startCell As XmlNode) As List(Of XmlNode)
        Dim cells As New List(Of XmlNode)
        Dim started As Boolean = False

        For Each cell As XmlNode In row.SelectNodes("td")

            If cell.Equals(startCell) Then
                started = True
            End If

            If started AndAlso Not cells.Contains(cell) Then
                cells.Add(cell)
            End If
        Next

        Return cells
    End Function
End Class
End Namespace
