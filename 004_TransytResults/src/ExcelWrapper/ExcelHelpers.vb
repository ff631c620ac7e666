Namespace ExcelWrapper
    ''' <summary>
    ''' A1-style cell references as the demand data holds them: "B3", "Sheet1!B3", "='Peak''s'!$B$3".
    ''' A leading "=" and "$" markers are ignored.
    ''' </summary>
    Public Class ExcelHelpers

        ''' <summary>
        ''' The cell part of a reference, without "$" markers: "='Peak''s'!$B$3" gives "B3".
        ''' </summary>
        Public Shared Function GetCellFromAddress(ByVal address As String) As String
            Dim reference As String = WithoutEquals(address)
            Dim sheetEnd As Integer = reference.LastIndexOf("!"c)
            If sheetEnd >= 0 Then reference = reference.Substring(sheetEnd + 1)
            Return reference.Replace("$", "").Trim()
        End Function

        ''' <summary>
        ''' The sheet part of a reference as written, quotes included ("'Peak''s'"), or "" when the
        ''' reference names no sheet.
        ''' </summary>
        Public Shared Function GetRawSheetFromAddress(ByVal address As String) As String
            Dim reference As String = WithoutEquals(address)
            Dim sheetEnd As Integer = reference.LastIndexOf("!"c)
            If sheetEnd < 0 Then Return ""
            Return reference.Substring(0, sheetEnd).Trim()
        End Function

        ''' <summary>
        ''' The cell that lies columnOffset columns right and rowOffset rows down of cellAddress:
        ''' ("B3", 2, 1) gives "D4". "" when the address is not a cell or the result leaves the sheet.
        ''' </summary>
        Public Shared Function GoOffset(ByVal cellAddress As String, ByVal columnOffset As Integer, ByVal rowOffset As Integer) As String
            Dim address As String = GetCellFromAddress(cellAddress).ToUpper()
            Dim letters As Integer = 0
            While letters < address.Length AndAlso address(letters) >= "A"c AndAlso address(letters) <= "Z"c
                letters += 1
            End While
            Dim row As Integer
            If letters = 0 OrElse Not Integer.TryParse(address.Substring(letters), row) Then Return ""

            Dim column As Integer = 0
            For Each letter As Char In address.Substring(0, letters)
                column = column * 26 + (AscW(letter) - AscW("A"c) + 1)
            Next
            column += columnOffset
            row += rowOffset
            If column < 1 OrElse row < 1 Then Return ""

            Dim columnName As String = ""
            While column > 0
                columnName = ChrW(AscW("A"c) + (column - 1) Mod 26) & columnName
                column = (column - 1) \ 26
            End While
            Return columnName & CStr(row)
        End Function

        Private Shared Function WithoutEquals(ByVal address As String) As String
            If address Is Nothing Then Return ""
            Return address.Trim().TrimStart("="c).Trim()
        End Function

    End Class
End Namespace
