Imports Core
Imports Utilities
Imports ReportSections
Imports App.Base
Imports App.Common
Imports DataEditorFields
Imports DataTypes
Imports ReportOutput
Imports SchemaModel
Imports FrameworkGui.Reports
Imports FrameworkGui.Reports.ReportWriters
Imports FrameworkGui.Reports.ReportWriters.BasicTableWriter
Imports FrameworkGui.Reports.ReportInputs

Namespace FrameworkGui.Reports.ReportWriters
  ''' <summary>
  ''' Builds report tables from model nodes: each column is an XPath evaluated relative to each row
  ''' node, and only columns with shown data reach the output.
  ''' </summary>
  Public Class GridWriter

    Public Class GridColumn
      '----------------------------------------------------------------------------------------------------------------------------
      'Represent a column in a grid
      '
      Public FieldXPath As String
      ''' <summary>
      ''' When empty, the header text comes from the first matching cell found in WriteGrid.
      ''' </summary>
      Public DisplayName As String
      ''' <summary>
      ''' Key columns are kept even when empty and are drawn with emphasis, but a grid with only key
      ''' columns is not written.
      ''' </summary>
      Public IsKeyColumn As Boolean
      Public ExtraInfoDelegate As Report.TimeSegmentDelegate
      Public HtmlWidth As String

      Public Sub New(ByVal columnFieldXPath As String, Optional ByVal columnDisplayName As String = "", Optional ByVal isKeyCol As Boolean = False, Optional ByVal columnExtraInfoDelegate As Report.TimeSegmentDelegate = Nothing, Optional ByVal columnHtmlWidth As String = "")
        FieldXPath = columnFieldXPath
        DisplayName = columnDisplayName
        IsKeyColumn = isKeyCol
        ExtraInfoDelegate = columnExtraInfoDelegate
        HtmlWidth = columnHtmlWidth
      End Sub

      Public Sub New()
        'For Type Convertors

      End Sub

      ''' <summary>
      ''' The column XPath is the leaf's schema name, with every other setting left at its default.
      ''' </summary>
      Public Sub New(ByVal dataLeaf As IXmlTextSerializable)
        'Needed for type converters
        Me.New(dataLeaf.Schema.Name)
      End Sub

      Public Enum ColumnMode
        Unset = 0
        [Set] = 1
      End Enum

    End Class

    Public Shared Sub WriteItem(ByVal dataset As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal d As IModelObject)
      '-----------------------------------------------------------------------------------------------------------------------
      'Writes out the data, has a header consisting of the column names
      'This is probably the most useful function for writing arbitrary data
      '
      'Collect fields for analysis
      Dim lDataNodes As IEnumerable(Of IModelObject) = DataModelUtilities.UtilDataModelExploring.GetChildObjects(d)
      WriteItems(dataset, runSetItem, lDataNodes)

    End Sub

    Public Shared Sub WriteItems(ByVal dataset As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal lDataNodes As IEnumerable(Of IModelObject))
      '-----------------------------------------------------------------------------------------------------------------------
      'Writes out the data, has a header consisting of the column names
      'This is probably the most useful function for writing arbitrary data
      '
      'Collect fields for analysis
      Dim pDataFile As Framework.DataFileNS.DataFile = runSetItem.MasterFile.DataFile

      For Each d As IModelObject In lDataNodes

        If PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(pDataFile, d).VisibleInReport Then
          ' Only nodes for which GetValueProperties returns more than one item are written; a node with one
          ' or none is skipped.
          If DataModelUtilities.UtilDataModelExploring.GetValueProperties(d).Count > 1 Then
            ' All column lists are Nothing, so the columns are built from the node's schema.
            WriteNode(dataset, runSetItem, "", d, Nothing, Nothing, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False)

          End If
        End If
      Next
    End Sub

    Public Shared Sub WriteNode(ByVal dataset As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal caption As String, ByVal d As IModelObject, ByVal dataSortOrder As IComparer(Of IModelObject), ByVal dataColumnsA As List(Of GridColumn), ByVal dataColumnsB As List(Of GridColumn), ByVal dataColumnsC As List(Of GridColumn), ByVal includeEverything As Boolean, ByVal useComplexConstantSuppression As Boolean, Optional ByVal columnSplitLength As Integer = 0, Optional ByVal visibleHeaders As TableSectionMode = TableSectionMode.Full, Optional ByVal captionIn As String = "", Optional ByVal suppressEmptyColumns As Boolean = False, Optional ByVal SameAsAbove As Boolean = False)
      '-----------------------------------------------------------------------------------------------------------------------
      'Writes out the data, has a header consisting of the column names
      'This is probably the most useful function for writing arbitrary data
      '
      WriteGrid(dataset, runSetItem, caption, New List(Of IModelObject)({d}), dataSortOrder, dataColumnsA, dataColumnsB,
                                  dataColumnsC, includeEverything, useComplexConstantSuppression, columnSplitLength, visibleHeaders, captionIn, suppressEmptyColumns, SameAsAbove, False, False, "")


    End Sub

    ''' <summary>
    ''' Writes one table of rows. Columns come from A, B and C, and a missing B is built from the
    ''' schema of the first row. Nothing is written when there are no rows, no B columns, no non-key
    ''' columns left, or no visible rows.
    ''' </summary>
    Public Shared Sub WriteGrid(ByVal dataset As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal caption As String, ByVal allFieldsToAnalyse As IEnumerable(Of IModelObject), ByVal dataSortOrder As IComparer(Of IModelObject), ByVal dataColumnsA As List(Of GridColumn), ByVal dataColumnsB As List(Of GridColumn), ByVal dataColumnsC As List(Of GridColumn), ByVal includeEverything As Boolean, ByVal useComplexConstantSuppression As Boolean, Optional ByVal columnSplitLength As Integer = 0, Optional ByVal visibleHeaders As TableSectionMode = TableSectionMode.Full, Optional ByVal captionIn As String = "", Optional ByVal suppressEmptyColumns As Boolean = False, Optional ByVal SameAsAbove As Boolean = False, Optional ByVal BlankFirstCell As Boolean = False, Optional ByVal useNarrowColumns As Boolean = False, Optional captionPrefix As String = "")
      '-----------------------------------------------------------------------------------------------------------------------

      Dim pDataFile As Framework.DataFileNS.DataFile = runSetItem.MasterFile.DataFile

      ' In comparison mode empty columns are always kept, whatever the caller passed.
      If dataset._comparisonMode Then
        suppressEmptyColumns = False
      End If

      'If there is no data then get out quick
      If allFieldsToAnalyse.Count = 0 Then
        Exit Sub
      End If

      ' The first row is the template for the schema-built columns, so all rows are expected to
      ' share its schema.
      Dim exampleDataLeaf As IModelObject = allFieldsToAnalyse.First

      'Collect dataColumnsA
      If dataColumnsA Is Nothing Then
        dataColumnsA = New List(Of GridColumn)
      End If
      'Collect dataColumnsB
      If dataColumnsB Is Nothing Then
        ' useComplexConstantSuppression is passed as BuildColumnsFromSchema's includeEverything
        ' argument.
        dataColumnsB = GridWriter.BuildColumnsFromSchema(pDataFile, exampleDataLeaf, useComplexConstantSuppression)

        ' Leaving here writes neither a status message nor a header.
        If dataColumnsB.Count = 0 Then
          'Nothing to do, we skip contents
          Exit Sub
        End If
      End If
      'Collect dataColumnsC
      If dataColumnsC Is Nothing Then
        dataColumnsC = New List(Of GridColumn)
      End If

      'Test all columns carefully - The receiving of nothing may cause problems that are not apparent...
      If dataColumnsA.Contains(CType(Nothing, GridColumn)) Then Throw New Exception("Columns A contains a Nothing ?!?")
      If dataColumnsB.Contains(CType(Nothing, GridColumn)) Then Throw New Exception("Columns B contains a Nothing ?!?")
      If dataColumnsC.Contains(CType(Nothing, GridColumn)) Then Throw New Exception("Columns C contains a Nothing ?!?")

      '-------  Get all dataColumnsABC into an aggregated collection
      Dim allColsUnsplitted As New List(Of GridColumn)
      ' Columns appear left to right in the order A, B, C.
      allColsUnsplitted.AddRange(dataColumnsA)
      allColsUnsplitted.AddRange(dataColumnsB)
      allColsUnsplitted.AddRange(dataColumnsC)

      'Write out the grid
      If allFieldsToAnalyse.Count <> 0 Then
        'Print latest category description
        caption = captionPrefix & BuildSectionTitle(dataset, caption, pDataFile, allFieldsToAnalyse)
        ' A caption exactly equal to "NONE" shows as blank in the status text.
        AppState.StatusManager.ShowStatus(String.Format(Localisation.Translator.Translate("Writing Analysis Set {0}: {1}"), CStr(dataset.CurrentDataSetID), IIf(caption = "NONE", "", caption)), True)

        'Sort data rows
        Dim sortedAllFieldsToAnalyse As List(Of IModelObject) = DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(allFieldsToAnalyse, dataSortOrder)

        'Keep only the rows whose time segment is known to the time segment manager
        Dim sortedAllFieldsToAnalyseFiltered = New List(Of IModelObject)

        For Each od As IModelObject In sortedAllFieldsToAnalyse
          ' Rows without a parent TimeSegment attribute are always kept; the others only when the
          ' time segment manager accepts their segment.
          If DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(od, "../@TimeSegment") IsNot Nothing Then
            ' The attribute is cast to IntValueField, so an attribute of another type throws here.
            If pDataFile.TimeSegmentManager.ShouldShowSegment(CType(DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(od, "../@TimeSegment"), IntValueField).Value) Then
              sortedAllFieldsToAnalyseFiltered.Add(od)
            End If
          Else
            sortedAllFieldsToAnalyseFiltered.Add(od)
          End If
        Next
        sortedAllFieldsToAnalyse = sortedAllFieldsToAnalyseFiltered

        Dim gridColumns As New List(Of GridColumn)
        For Each column As GridColumn In allColsUnsplitted
          'Obtain column name
          Dim includeColumnHeader As Boolean = useComplexConstantSuppression

          If column.IsKeyColumn Then
            'All key columns are always shown
            includeColumnHeader = True
          End If
          Dim con As BasicTableCellItemText = Nothing

          ' A column is kept as soon as one row yields a cell that qualifies. The scan stops
          ' there, so the header comes from the first such row.
          For Each d2 As IModelObject In sortedAllFieldsToAnalyse
            Dim d3 As IHierarchyNode = DataModelUtilities.UtilDataModelXPathHelper.SelectFirstItem(d2, column.FieldXPath)
            If TypeOf d3 Is IModelObject Then
              ' If the XPath reaches a branch rather than a leaf, the column is kept with the
              ' branch's schema display name, whatever the suppression setting.
              con = New BasicTableCellItemText(d3.Schema.DisplayName, BasicTableWriter.CellItemBase.CellItemType.ColumnTitle)
            ElseIf TypeOf d3 Is IXmlTextSerializable Then

              Dim dataItem As IXmlTextSerializable = CType(d3, IXmlTextSerializable)
              Dim visible As Boolean = True
              Dim cellItem As BasicTableCellItemText = CType(BasicTableWriter.CreateCellItemWithState(pDataFile, dataItem, column.IsKeyColumn, visible, includeColumnHeader), BasicTableCellItemText)

              If cellItem IsNot Nothing Then
                Dim include As Boolean = False
                ' When suppressing, a Boolean counts only if True, and any other value only if its
                ' XML text is not blank. The cell must also be visible.
                If suppressEmptyColumns = False Then
                  include = True
                ElseIf TypeOf dataItem Is BoolDataItem Then
                  If CType(dataItem, BoolDataItem).Value Then
                    include = True
                  End If
                ElseIf dataItem.GetXmlText() IsNot Nothing AndAlso dataItem.GetXmlText().Trim() <> "" Then
                  include = True
                End If

                If include = True And visible = True Then
                  con = cellItem
                  Exit For
                End If
              End If

            End If
          Next

          ' Columns are copied, not shared, so the caller's lists are never changed.
          If con IsNot Nothing Then
            If column.DisplayName <> "" Then
              'Always add extra labels
              gridColumns.Add(New GridColumn(column.FieldXPath, column.DisplayName, column.IsKeyColumn, column.ExtraInfoDelegate, column.HtmlWidth))
            Else
              gridColumns.Add(New GridColumn(column.FieldXPath, con.Item, column.IsKeyColumn, column.ExtraInfoDelegate, column.HtmlWidth))
            End If

          End If
        Next


        'Only write the grid if it has at least one column that is not a key column
        If gridColumns.Where(Function(X) X.IsKeyColumn = False).Count <> 0 Then

          '-------  Get HeaderLabels
          Dim listOfRowsOfHeaders As New List(Of List(Of CellItemBase))
          Dim listOfHeaders As New List(Of CellItemBase)
          For Each column As GridColumn In gridColumns
            If column.IsKeyColumn Then
              listOfHeaders.Add(New BasicTableCellItemText(column.DisplayName, BasicTableWriter.CellItemBase.CellItemType.Emphasis))
            Else
              Dim extraHTMLStyle As String = ""
              If useNarrowColumns Then
                ' The narrow width applies only to non-key headers.
                extraHTMLStyle = "width:80px;"
              End If
              listOfHeaders.Add(New BasicTableCellItemText(column.DisplayName, extraHTMLStyle, BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
            End If
          Next
          listOfRowsOfHeaders.Add(listOfHeaders)

          '---------------
          'Visibility modes used to decide whether a row is shown in the report
          Dim visibilityModes As New List(Of SchemaFieldBuilder.VisibilityMode)
          ' Only the None mode is passed to the visibility rules.
          visibilityModes.Add(SchemaFieldBuilder.VisibilityMode.None)

          'Get list of data
          '-------  Get Values TO Render
          Dim listOfRowsOfDataToRender As New List(Of System.Collections.Generic.List(Of BasicTableWriter.CellItemBase))

          ' True only while the first written row is built; it is passed to GetColumnStyle for each of
          ' that row's cells.
          Dim firstInvalidDataRow As Boolean = True

          For Each d As IModelObject In sortedAllFieldsToAnalyse

            ' includeEverything skips the visibility rules, so every filtered row is written.
            If includeEverything OrElse PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNodeWithOptions(pDataFile, d, visibilityModes).VisibleInReportBool Then

              'And OK have data to print, print it according to the caption and types
              Dim templistOfRowsOfDataToRender As New List(Of BasicTableWriter.CellItemBase)

              ' Every row gets one cell per surviving column, so rows line up with the single
              ' header row.
              For Each column As GridColumn In gridColumns
                'Must also deal with the blank case
                Dim d3 As IHierarchyNode = DataModelUtilities.UtilDataModelXPathHelper.SelectFirstItem(d, column.FieldXPath)

                'PASS IN URL PATH AS WELL
                Dim displayURL As String = UtilityRegistry.UtilReport.GetColumnStyle(d, firstInvalidDataRow, column, runSetItem)

                If d3 Is Nothing Then
                  ' A path that finds nothing in this row shows "-".
                  templistOfRowsOfDataToRender.Add(New BasicTableWriter.BasicTableCellItemText("-", BasicTableWriter.CellItemBase.CellItemType.Standard))
                Else

                  If column.IsKeyColumn Then

                    'The column is a key column and this can just be added. It is always valid to print it
                    templistOfRowsOfDataToRender.Add(New BasicTableWriter.XPathCellItem(d3, displayURL, column.ExtraInfoDelegate, BasicTableWriter.CellItemBase.CellItemType.Emphasis))

                  Else

                    'Regular option, just add the information to the data
                    templistOfRowsOfDataToRender.Add(New BasicTableWriter.XPathCellItem(d3, displayURL, column.ExtraInfoDelegate, BasicTableWriter.CellItemBase.CellItemType.Standard))

                  End If
                End If

              Next

              'Add data to be rendered
              firstInvalidDataRow = False

              listOfRowsOfDataToRender.Add(templistOfRowsOfDataToRender)

            End If

          Next

          'Write out grid if there is anything in it
          If listOfRowsOfDataToRender.Count <> 0 Then
            ' BeginSection and EndSection bracket the written output and must stay paired.
            dataset._pageBreaks.BeginSection()

            ' Contains rather than equality is used, so a prefixed caption such as "Section: NONE"
            ' also skips the header.
            If caption.Contains("NONE") = False Then
              SectionWriter.WriteTableHeader(dataset, caption, 1, True)

            End If

            If SameAsAbove Then
              ' The rows are still required, but only a note is written in place of the table.
              dataset._writer.Write("<DIV class='note'>" & Localisation.Translator.Translate("[same as above]") & "</DIV>")

            Else
              BasicTableWriter.WriteTable(dataset, runSetItem, listOfRowsOfHeaders, listOfRowsOfDataToRender, visibleHeaders, captionIn, BlankFirstCell)
            End If

            dataset._pageBreaks.EndSection()
          End If
        End If
      End If
    End Sub


    ''' <summary>
    ''' Empty captions take the schema's section caption, and "BREADCRUMB" becomes the first item's
    ''' display path. Items under Results or NetworkResults get a prefix. Example: "Queues" under
    ''' Results under Side becomes "Pedestrian Crossings: Queues".
    ''' </summary>
    Protected Shared Function BuildSectionTitle(ByVal dataset As ReportContext, ByVal caption As String, ByVal pDataFile As Framework.DataFileNS.DataFile, ByVal allFieldsToAnalyse As System.Collections.Generic.IEnumerable(Of IModelObject)) As String
      '----------------------------------------------------------------------------------------------------------------------
      'Derives a caption to use and interprets commands like BREADCRUMB
      '
      Dim examplDataItem As IModelObject = allFieldsToAnalyse.First
      If caption = "" AndAlso caption <> "NONE" Then
        caption = PresentationRulesProvider.SectionPresentationStyleRules.BuildOutlineNode(pDataFile, examplDataItem.Schema).Subheading
      End If

      If caption = "BREADCRUMB" Then
        caption = DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(pDataFile, allFieldsToAnalyse(0), False, True)
      End If
      If examplDataItem.Parent IsNot Nothing Then
        If examplDataItem.Parent.Schema.Name = "Results" Then
          ' A parent named Results is expected to have a parent of its own.
          If examplDataItem.Parent.Parent.Schema.Name = "Side" Then
            caption = String.Format("{0}: {1}", Localisation.Translator.Translate("Pedestrian Crossings"), caption)
          Else
            caption = String.Format("{0}: {1}", UtilityRegistry.UtilReport.XmlEscape(dataset.CurrentSectionName), caption)
          End If
        ElseIf examplDataItem.Parent.Schema.Name = "NetworkResults" Then
          caption = String.Format("{0}: {1}", UtilityRegistry.UtilReport.XmlEscape(dataset.CurrentSectionName), caption)
        End If
      End If

      Return caption
    End Function

    ''' <summary>
    ''' Builds one column per schema element chosen by GetIncludedChildren, each addressed by a path relative
    ''' to d.
    ''' </summary>
    Public Shared Function BuildColumnsFromSchema(ByVal pDataFile As Framework.DataFileNS.DataFile, ByVal d As IModelObject, ByVal includeEverything As Boolean) As List(Of GridColumn)
      '--------------------------------------------------------------------------------------------------------------------------------------
      'Collects those dataLeafs that can be analysed and groups them into appropriate categories
      '
      'Is only used if DataColumnsB Is Nothing so no need to consider contained classes
      Dim sortedColumnsB As List(Of SchemaElement) = UtilityRegistry.UtilReport.GetIncludedChildren(pDataFile, d.Schema, includeEverything)
      Dim outColumns As List(Of GridColumn) = New List(Of GridColumn)
      For Each co As SchemaElement In sortedColumnsB
        Dim columnFieldXPath As String = getRelativeXPath(d, co)
        outColumns.Add(New GridColumn(columnFieldXPath))
      Next

      Return outColumns
    End Function

    ''' <summary>
    ''' Example: leaf "A/B/C/D" and item "A/B/X" give "../C/D"; leaf "A/B/C" and item "A/B" give
    ''' "C"; equal paths give "".
    ''' </summary>
    Private Shared Function getRelativeXPath(ByVal pDataItem As IModelObject, ByVal DataLeafSchema As SchemaElement) As String
      '----------------------------------------------------------------------------------------------------------------------
      'Recursively itterates to generate a very short domain for the given leaf
      '
      Dim cpath As String = DataLeafSchema.Lookup
      Dim mainPath As String = pDataItem.Schema.Lookup

      ' Fresh lists are needed because the recursive overload removes items from them.
      Dim lstcpath As List(Of String) = New List(Of String)(Split(cpath, "/"))
      Dim lstmainPath As List(Of String) = New List(Of String)(Split(mainPath, "/"))

      Return getRelativeXPath(lstcpath, lstmainPath)
    End Function

    Private Shared Function getRelativeXPath(ByVal cpath As List(Of String), ByVal mainPath As List(Of String)) As String
      '----------------------------------------------------------------------------------------------------------------------
      'Itteration Function to generate a short domain from two paths
      '
      If cpath.Count > 0 And mainPath.Count > 0 Then
        ' Drops the shared leading segment; recursion depth equals the length of the common
        ' prefix.
        If cpath(0) = mainPath(0) Then
          cpath.RemoveAt(0)
          mainPath.RemoveAt(0)
          Return getRelativeXPath(cpath, mainPath)
        End If
      End If


      'need to walk down mainPath producing the correct number of ..
      'then we just print each part of cpath
      Dim OutPath As String = ""
      Dim Seperator As String = ""

      ' One ".." for each item segment left after the common prefix.
      For Each part As String In mainPath
        OutPath = OutPath & Seperator & ".."
        Seperator = "/"
      Next

      For Each part As String In cpath
        OutPath = OutPath & Seperator & part
        Seperator = "/"
      Next

      Return OutPath
    End Function


  End Class
End Namespace

Namespace ReportSections
  Friend Class TimeSegmentColumnFactory
    ''' <summary>
    ''' With one time segment the rows are filtered to segment 1. With several, they are filtered to
    ''' segment 0 unless _timeSegments.IncludeTimeSegments is set or BlankFirstCell is True, in which case there
    ''' is no filter.
    ''' </summary>
    Public Shared Function CreateTimeSegmentColumn(ByVal SWTR1 As ReportContext, ByVal currentReportRunSetItem As ReportRunSetItem, Optional ByVal BlankFirstCell As Boolean = False) As TimeSegmentSelection
      '-----------------------------------------------------------------------------------------------------------------------
      'Creates the time segment key column and the XPath filter for the time segments to show
      '
      Dim df As Framework.DataFileNS.DataFile = currentReportRunSetItem.MasterFile.DataFile


      Dim TimeSegmentColumn As GridWriter.GridColumn = Nothing

      Dim includeTimeSegmentXPathSelect As String = ""
      If df.TimeSegmentManager.NumberOfTimeSegments = 1 Then
        includeTimeSegmentXPathSelect = "[@TimeSegment='1']"
      ElseIf SWTR1._timeSegments.IncludeTimeSegments = False And BlankFirstCell = False Then 'Always sum up if just a vertical column
        includeTimeSegmentXPathSelect = "[@TimeSegment='0']"
      End If
      ' The key column is always returned, even when the filter leaves one segment. It uses width
      ' "65" and GetTimeSegment for extra info.
      TimeSegmentColumn = New GridWriter.GridColumn(UtilityRegistry.UtilReport.GetTimeSegmentXPath(), Localisation.Translator.Translate("Time Segment"), True, AddressOf Report.GetTimeSegment, "65")
      Return New TimeSegmentSelection(TimeSegmentColumn, includeTimeSegmentXPathSelect)
      '-----------------------------------------------------------------------------------------------------------------------
    End Function

    Public Class TimeSegmentSelection
      Public ReadOnly Column As GridWriter.GridColumn
      Public ReadOnly XPathSelect As String

      Public Sub New(ByVal TimeSegmentColumnIn As GridWriter.GridColumn, ByVal TimeSegmentXPathSelectCodeIn As String)
        Column = TimeSegmentColumnIn
        XPathSelect = TimeSegmentXPathSelectCodeIn
      End Sub


    End Class
  End Class

End Namespace
