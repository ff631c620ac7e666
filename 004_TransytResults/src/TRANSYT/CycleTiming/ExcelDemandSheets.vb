Namespace Transyt.CycleTiming
Class ExcelDemandSheets

  ''' <summary>
  ''' Runs on every recalculation: when the current demand set takes its demand from Excel, each OD
  ''' flow reference of each time segment is rewritten to the sheet and cell that the set's
  ''' time-segment source gives (see SetFlowElementExcelReference).
  ''' </summary>
  Public Shared Sub Update(dataFile As TRANSYT.DataFileNS.DataFileTransyt)
    Dim demandSet = TryCast(dataFile.DemandSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.DemandSet)
    If demandSet Is Nothing OrElse Not demandSet.ExcelConnections.UseExcel.Value Then Return

    For Each odMatrix In dataFile.TransytData.Network.ODMatrices.ODMatrixs
      For Each flowElement In odMatrix.FlowMatrix.Flowelements
        For timeSegmentIndex As Integer = 1 To dataFile.TimeSegmentManager.NumberOfTimeSegments
          ' The sheet list starts with the first time segment's sheet.
          SetFlowElementExcelReference(demandSet, flowElement, timeSegmentIndex, GetDemandSheet(demandSet, timeSegmentIndex - 1))
        Next
      Next
    Next
  End Sub

  ''' <summary>
  ''' Returns an empty name when the mode is unknown or the sheet list is too short.
  ''' </summary>
  Private Shared Function GetDemandSheet(demandSet As TRANSYTDataModel.TRANSYTData.DemandSet, timeSegmentIndex As Integer) As String
    Dim sheetName As String

    Select Case demandSet.ExcelConnections.ExcelTimeSegmentsSource.Value
      Case TransytResults.TimeSegmentsSourceSetting.TimeSegmentsSource.None 'One import point
        sheetName = demandSet.ExcelConnections.ExcelSheetForDemandSet.Value
      Case TransytResults.TimeSegmentsSourceSetting.TimeSegmentsSource.UseSheets 'Multiple import points
        Dim excelTimeSegments = New App.Utilities.CommaSeparatedList(demandSet.ExcelConnections.ExcelTimeSegmentSheets.Value, False)
        ' The list is indexed directly by timeSegmentIndex, so it needs at least timeSegmentIndex
        ' + 1 entries.
        If excelTimeSegments.ListItems.Count < timeSegmentIndex + 1 Then
          sheetName = ""
        Else
          sheetName = excelTimeSegments.ListItems(timeSegmentIndex)
        End If
      Case TransytResults.TimeSegmentsSourceSetting.TimeSegmentsSource.Offset 'Using Time segment structure
        sheetName = demandSet.ExcelConnections.ExcelSheetForDemandSet.Value
      Case Else
        sheetName = ""
    End Select

    Return sheetName
  End Function

  ''' <summary>
  ''' Rewrites this segment's reference as a formula such as "=Sheet!A1" or "=A1", or as empty when
  ''' there is no cell.
  ''' </summary>
  Private Shared Sub SetFlowElementExcelReference(demandSet As TRANSYTDataModel.TRANSYTData.DemandSet, flowElement As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement, timeSegmentIndex As Integer, defaultSheetName As String)
    Dim flowAndResult = flowElement.FlowsAndResultss(timeSegmentIndex)

    Dim txt = ""
    txt = flowAndResult.ExcelRef.Value
    If txt Is Nothing Then txt = ""

    Dim excelCell = ExcelWrapper.ExcelHelpers.GetCellFromAddress(txt)
    Dim excelSheet = ExcelWrapper.ExcelHelpers.GetRawSheetFromAddress(txt)

    'if we are using time segments to define our cell range (or one sheet per time segment, but the same cell address on each) then find the correct sheet/cell reference for the given time segment
    If demandSet.ExcelConnections.ExcelTimeSegmentsSource.Value <> TransytResults.TimeSegmentsSourceSetting.TimeSegmentsSource.None Then
      Dim prevTimeSegRef = ""
      ' In time-segment modes the segment-1 reference is the base for every segment.
      prevTimeSegRef = flowElement.FlowsAndResultss(1).ExcelRef.Value

      excelCell = ExcelWrapper.ExcelHelpers.GetCellFromAddress(prevTimeSegRef)

      'if we have a time segment structure - need to offset the cell address to find the value for this time segment
      If demandSet.ExcelConnections.ExcelTimeSegmentsSource.Value = TransytResults.TimeSegmentsSourceSetting.TimeSegmentsSource.Offset Then
        Dim TimeSegOffsetX = demandSet.ExcelConnections.ExcelTimeSegmentsOffsetX.Value
        Dim TimeSegOffsetY = demandSet.ExcelConnections.ExcelTimeSegmentsOffsetY.Value

        ' For example, segment 3 with offsets X = 2 and Y = 1 moves the segment-1 cell by (4, 2).
        Dim offset = timeSegmentIndex - 1
        excelCell = ExcelWrapper.ExcelHelpers.GoOffset(excelCell, offset * TimeSegOffsetX, offset * TimeSegOffsetY)

        excelSheet = ExcelWrapper.ExcelHelpers.GetRawSheetFromAddress(prevTimeSegRef)
      End If

    End If

    If excelCell = "" Then
      txt = ""
    Else
      excelCell = excelCell.ToUpper

      ' A non-empty default sheet name replaces any sheet parsed from the reference.
      If defaultSheetName = "" Then
        If excelSheet = "" Then
          txt = excelCell
        Else
          txt = excelSheet & "!" & excelCell
        End If
      Else
        ' Quotes are doubled and the name is wrapped, so Peak's becomes 'Peak''s'.
        Dim quotedSheetName = Replace(defaultSheetName, "'", "''")
        quotedSheetName = "'" & quotedSheetName & "'"
        txt = quotedSheetName & "!" & excelCell
      End If


    End If

    txt = txt.Trim
    ' Only non-empty references get the leading "=".
    If txt <> "" Then txt = "=" & txt

    flowAndResult.ExcelRef.Value = txt
  End Sub


End Class
End Namespace
