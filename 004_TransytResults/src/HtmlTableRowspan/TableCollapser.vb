' Merges the data rows of each HTML table in an XML document into one row when they differ only in
' key columns. For each table, rows holding an IsColumnHeading cell are skipped. The remaining
' direct tr children must number at least two, share one td count, and agree on every non-key
' cell, compared trimmed and case-insensitively. All rows but the first are then removed, and
' AddKey sets key cells that differ across rows to (ALL). Tables with a no-collapse attribute are
' left alone.
Namespace HtmlTableRowspan

Friend Class TableCollapser

	Public Shared Sub CollapseTables(ByVal xmlDocument As System.Xml.XmlDocument)
		For Each xmlNode As System.Xml.XmlNode In xmlDocument.SelectNodes("//table")
			TableReworker(xmlNode)
		Next
	End Sub

	Private Shared Sub TableReworker(ByVal xmlNode As System.Xml.XmlNode)

		If xmlNode.Attributes.GetNamedItem("no-collapse") IsNot Nothing Then
			Exit Sub
		End If

		Dim rows As New List(Of System.Xml.XmlNode)
		' Only tr elements that are direct children of the table are seen, which matches the
		' markup BasicTableWriter writes; rows inside a tbody are not seen.
		For Each row As System.Xml.XmlNode In xmlNode.SelectNodes("tr")
			If (RecordIsHeader(row)) Then
				Continue For
			End If
			rows.Add(row)
		Next

		If rows.Count < 2 Then Exit Sub

		If Not (HeaderColumnsMatch(rows)) Then Exit Sub
		If Not (ColumnsMatch(rows)) Then Exit Sub

		' Removed rows stay in the rows list, so AddKey can still read their cells after they
		' leave the document.
		Dim first As System.Xml.XmlNode = rows.First()
		For Each row In rows
			If (row.Equals(first) = False) Then
				xmlNode.RemoveChild(row)
			End If
		Next
		AddKey(first, rows)
	End Sub

	Private Shared Function RecordIsHeader(ByVal xmlNode As System.Xml.XmlNode) As Boolean
		For Each cell As System.Xml.XmlNode In xmlNode.SelectNodes("td")
			If IsHeaderCell(cell) Then Return True
		Next

		Return False
	End Function

	Private Shared Function IsHeaderCell(ByVal xmlNode As System.Xml.XmlNode) As Boolean

		' The value is compared case-insensitively, so the True that BasicTableWriter writes
		' counts.
		If xmlNode.Attributes("IsColumnHeading") Is Nothing Then Return False
		If xmlNode.Attributes("IsColumnHeading").InnerText.ToLower <> "true" Then Return False
		Return True
	End Function

	Private Shared Function IsKeyColumn(ByVal xmlNode As System.Xml.XmlNode) As Boolean

		If xmlNode.Attributes("IsKeyColumn") Is Nothing Then Return False
		If xmlNode.Attributes("IsKeyColumn").InnerText.ToLower <> "true" Then Return False
		Return True
	End Function

	Private Shared Function HeaderColumnsMatch(ByVal xmlNodeList As List(Of System.Xml.XmlNode)) As Boolean

		Dim HeaderColumnCount As Integer = xmlNodeList.First().SelectNodes("td").Count

		For Each row In xmlNodeList
			Dim rowHeaderCount As Integer = row.SelectNodes("td").Count
			If HeaderColumnCount <> rowHeaderCount Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Key columns are decided by the first row's cells and are left out of the comparison.
	''' Example: rows "Link A | 5" and "Link A | 7", with a key second column, match; "Link A"
	''' against "Link B" in a non-key column does not.
	''' </summary>
	Private Shared Function ColumnsMatch(ByVal xmlNodeList As List(Of System.Xml.XmlNode)) As Boolean

		Dim headerRowNodes As System.Xml.XmlNodeList = xmlNodeList.First.SelectNodes("td")

		For Each row In xmlNodeList
			Dim rowNodes As System.Xml.XmlNodeList = row.SelectNodes("td")
			For cellIndex As Integer = 0 To headerRowNodes.Count - 1

				If Not (IsKeyColumn(headerRowNodes.Item(cellIndex))) Then
					Dim header As String = (headerRowNodes.Item(cellIndex).InnerText.Trim.ToLower)
					Dim r As String = (rowNodes.Item(cellIndex).InnerText.Trim.ToLower)
					If header <> r Then
						Return False
					End If
				End If
			Next
		Next
		Return True
	End Function

	Private Shared Sub AddKey(ByVal firstRecord As System.Xml.XmlNode, ByVal xmlNodeList As List(Of System.Xml.XmlNode))

		Dim headerRowNodes As System.Xml.XmlNodeList = firstRecord.SelectNodes("td")

		For cellIndex As Integer = 0 To headerRowNodes.Count - 1
			Dim firstHeaderCell As System.Xml.XmlNode = headerRowNodes.Item(cellIndex)

			If IsKeyColumn(firstHeaderCell) Then
				'Now we need to check that all other runs in run set match.

				Dim VaryingContent As Boolean = True

				' VaryingContent ends False when any row's key cell differs from the first row's,
				' and only then is the text replaced. Key cells 5 and 7 become (ALL), while 5 and
				' 5 stay 5. Setting InnerText replaces the cell's content but keeps its
				' attributes.
				For Each row In xmlNodeList
					Dim header As String = (firstHeaderCell.InnerText.Trim.ToLower)
					Dim rowCellText As String = (row.SelectNodes("td").Item(cellIndex).InnerText.Trim.ToLower)
					If header <> rowCellText Then
						VaryingContent = False
					End If
				Next
				If VaryingContent = False Then
					firstHeaderCell.InnerText = ("(ALL)")
				End If
			End If
		Next
	End Sub

End Class
End Namespace
