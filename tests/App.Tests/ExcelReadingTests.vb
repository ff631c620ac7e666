Imports ClosedXML.Excel

Public Class ExcelReadingTests

    <Fact> Public Sub ReadsOdFlowsFromTheReferencedSheetAndCells()
        Dim filePath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Using workbook As New XLWorkbook()
            Dim peak As IXLWorksheet = workbook.Worksheets.Add("AM Peak's")
            peak.Cell("B2").Value = 120
            peak.Cell("C2").Value = 35
            peak.Cell("D2").FormulaA1 = "B2+C2"
            workbook.SaveAs(filePath)
        End Using

        Dim excel As New ExcelWrapper.ExcelWrapper()
        Try
            excel.Open(filePath)
            Assert.Equal("120", excel.ReadCell("='AM Peak''s'!$B$2"))
            ' The second time segment lies one column to the right (offset mode).
            Assert.Equal("35", excel.ReadCell("='AM Peak''s'!" & ExcelWrapper.ExcelHelpers.GoOffset("=B2", 1, 0)))
            Assert.Equal("155", excel.ReadCell("D2"))
            Assert.Null(excel.ReadCell("E2"))
            Assert.Throws(Of ArgumentException)(Function() excel.ReadCell("Missing!B2"))

            ' Show All writes labels into the cells; clearing puts the values back.
            excel.WriteCellString("B2", "D1:1: A-B", Drawing.Color.Red, Drawing.Color.Red, True)
            excel.RestoreAllHighlightedCells()
            Assert.Equal("120", excel.ReadCell("B2"))
        Finally
            excel.Close()
            IO.File.Delete(filePath)
        End Try
    End Sub

End Class
