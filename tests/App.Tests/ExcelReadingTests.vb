' Tests reading flows from Excel workbooks through ExcelWrapper. Each test first writes a
' throwaway workbook to the temp folder with ClosedXML and deletes it in its Finally block. The
' first test drives the wrapper directly: cell references, formulas, empty cells, a missing sheet,
' and restoring highlighted cells. The second opens the main window and the Read data from Excel
' window, fills its fields, and checks that the flow read lands in the OD matrix.
Imports ClosedXML.Excel
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

Public Class ExcelReadingTests

    <Fact> Public Sub ReadsOdFlowsFromTheReferencedSheetAndCells()
        ' A Guid file name keeps runs from overwriting each other's workbooks.
        Dim filePath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Using workbook As New XLWorkbook()
            ' The apostrophe in the sheet name forces the quoted reference form, with the
            ' apostrophe doubled, as used below.
            Dim peak As IXLWorksheet = workbook.Worksheets.Add("AM Peak's")
            peak.Cell("B2").Value = 120
            peak.Cell("C2").Value = 35
            ' Reading D2 must give 155 (120 + 35), so ReadCell returns the computed value, not the
            ' formula text.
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
            ' E2 was never written, so reading it gives Nothing.
            Assert.Null(excel.ReadCell("E2"))
            ' A sheet that is not in the workbook raises ArgumentException rather than returning
            ' Nothing.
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

    ''' <summary>
    ''' Data > Read data from Excel: the window opens (its fields fill table cells of their own
    ''' height), its fields take the workbook and sheet, and Read (behind the demo gate) takes the
    ''' referenced cell's flow into the OD matrix.
    ''' </summary>
    <Fact> Public Sub ReadDataFromExcelWindowTakesTheReferencedFlows()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        Application.DoEvents()
        Dim filePath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Using workbook As New XLWorkbook()
            workbook.Worksheets.Add("Other").Cell("B2").Value = 5
            workbook.Worksheets.Add("Flows").Cell("B2").Value = 240
            workbook.SaveAs(filePath)
        End Using

        ' The first element whose from and to locations differ, so it is a real origin-destination
        ' flow.
        Dim flow = file.TransytData.Network.ODMatrices.ODMatrixs.First().FlowMatrix.Flowelements.First(Function(element) element.FromLocation.Value <> element.ToLocation.Value)
        file.SelectedItems.SetActiveDataNode(Nothing, file.TransytData.Network.ODMatrices.ODMatrixs.First())
        mainWindow.mnuReadFromExcel.PerformClick()
        Dim window = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYT_GUI.Forms.frmExcelRefs)().Single()
        ' A layout loop never lets DoEvents return; then the watchdog closes the window.
        Dim hung As Boolean = False
        ' The timer fires once after 15 s, since its period is Infinite. It marshals onto the UI
        ' thread to flag the hang and dispose the window, which lets DoEvents return. Leaving the
        ' Using block cancels it if DoEvents returns first.
        Using watchdog As New Threading.Timer(Sub(state) mainWindow.BeginInvoke(Sub()
                                                                                     hung = True
                                                                                     window.Dispose()
                                                                                 End Sub), Nothing, 15000, Threading.Timeout.Infinite)
            Application.DoEvents()
        End Using
        Assert.False(hung)

        ' The confirmation and the report are answered OK.
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        ' Setting DialogResult on a modal form closes it, which
                                        ' unblocks the code that showed it.
                                        If form.GetType().Name = "MessageBoxForm" Then form.DialogResult = DialogResult.OK
                                    Next
                                End Sub
        Try
            window.xmlExcelFile.InputBox.Text = filePath
            Assert.True(window.xmlExcelFile.ValidateValue())
            window.xmlUseExcel._check.Checked = True
            window.xmlSheetForDemandSet.InputBox.Text = "Flows"
            Assert.True(window.xmlSheetForDemandSet.ValidateValue())
            ' The second time segment of this flow takes its value from B2 of the Flows sheet,
            ' which holds 240.
            flow.FlowsAndResultss(1).ExcelRef.Value = "B2"
            window.btnOpen.PerformClick()
            answer.Start()
            ' Called directly rather than through a button, so the test waits for the read to
            ' finish before checking.
            window.ReadFromExcel()
            ' The editor formats the flow with two decimals, so 240 shows as "240.00".
            Assert.Equal("240.00", ItemEditors.DataItemEditorFactory.Create(file, flow.FlowsAndResultss(1).NormalFlowss(0).NormalFlow).DisplayValue)
        Finally
            ' Closing in Finally stops a failed assertion from leaving the window open for the
            ' next test.
            window.Close()
            answer.Dispose()
            IO.File.Delete(filePath)
        End Try
    End Sub

End Class
