' Renders a square "from/to" cross table as an HTML report section, with the same ordered list of
' keys labelling both the rows and the columns. WriteCrossTable turns plain key strings into
' CrossTableItem entries whose label equals the key and hands off to WriteInterfaceCrossTable.
' WriteInterfaceCrossTable and WriteObjectCrossTable build the same header layout but fill the
' cells differently: from IHierarchyNode values or from the ToString text of arbitrary objects.
' Each one brackets its output in a page-break section, writes a level-aware title through
' SectionWriter.WriteTableHeader, then passes the whole grid to BasicTableWriter.WriteTable.
Imports Wrappers.Excel

Imports ELVITROPort.Model.SectionTypes.JunctionSectionType

Imports Framework.Results.Filtering

Imports Framework.GeometryUtil
Imports Framework.Objects.Strategy
Imports TransytFramework.Results.ResultAccess
Imports Framework.Objects.Junctions
Imports Framework.Results

Imports Framework.Conversion
Imports Utilities
Imports Core
Imports App.Base
Imports ReportOutput
Imports FrameworkGui.Reports
Imports FrameworkGui.Reports.ReportWriters
Imports FrameworkGui.Reports.ReportInputs

Namespace ReportSections
Friend Class CrossTableWriter

    ''' <summary>
    ''' The order of keys fixes both the row order and the column order, and each key must exist in
    ''' values as an outer key and as an inner key of every row.
    ''' </summary>
    Public Shared Sub WriteCrossTable(context As ReportContext, runSetItem As ReportRunSetItem, title As String, keys As List(Of String), values As Dictionary(Of String, Dictionary(Of String, IXmlTextSerializable)), Optional level As Integer = 2)

        Dim list As New List(Of CrossTableItem)
        For Each name As String In keys
            Dim item As New CrossTableItem
            item.Key = name
            item.Label = name
            list.Add(item)
        Next
        WriteInterfaceCrossTable(context, runSetItem, title, list, values, level)

    End Sub

    ''' <summary>
    ''' Separates the dictionary lookup key from the displayed label, so a caller of the interface
    ''' overloads can show text that differs from the key.
    ''' </summary>
    Class CrossTableItem
        Public Key As String
        Public Label As String
    End Class

    ''' <summary>
    ''' The grid is square: for each row item there is one cell per column item, read from
    ''' values(rowKey)(columnKey). A missing pair raises a dictionary key error. A value that does
    ''' not implement IHierarchyNode fails the cast.
    ''' </summary>
    Public Shared Sub WriteInterfaceCrossTable(context As ReportContext, runSetItem As ReportRunSetItem, title As String, items As List(Of CrossTableItem), values As Dictionary(Of String, Dictionary(Of String, IXmlTextSerializable)), Optional level As Integer = 2)

        Dim headerList As New List(Of List(Of ReportWriters.BasicTableWriter.CellItemBase))
        Dim topHeaderList As New List(Of ReportWriters.BasicTableWriter.CellItemBase)
        topHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText("&nbsp;", ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        ' With three items, the top row is one blank cell plus "To" spanning 4 columns, giving 5.
        ' The second row is "From", a blank cell and three labels, also 5. Each data row is
        ' covered by the "From" rowspan plus its label and three cells, so every row lines up at
        ' 5.
        topHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>{0}</b>", Localisation.Translator.Translate("To")), "", String.Format("colspan='{0}'", items.Count + 1), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        headerList.Add(topHeaderList)

        Dim fromToHeaderList As New List(Of ReportWriters.BasicTableWriter.CellItemBase)
        ' The rowspan of items.Count + 1 covers this label row and one data row per item, so
        ' "From" runs down the whole left edge.
        fromToHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>{0}</b>", Localisation.Translator.Translate("From")), "", String.Format("rowspan='{0}'", items.Count + 1), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        fromToHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText("&nbsp;", ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        For Each item As CrossTableItem In items
            fromToHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>&nbsp;{0}&nbsp;</b>", UtilityRegistry.UtilReport.XmlEscape(item.Label)), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        Next
        headerList.Add(fromToHeaderList)

        For Each rowItem As CrossTableItem In items
            Dim dataList As New List(Of ReportWriters.BasicTableWriter.CellItemBase)
            dataList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>&nbsp;{0}&nbsp;</b>", UtilityRegistry.UtilReport.XmlEscape(rowItem.Label)), "text-align:left;white-space:nowrap;", ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
            For Each columnItem As CrossTableItem In items
                ' Cells are XPath items built from the hierarchy node rather than preformatted
                ' text, so BasicTableWriter derives their displayed content from the node.
                dataList.Add(New BasicTableWriter.XPathCellItem(CType(values(rowItem.Key)(columnItem.Key), IHierarchyNode), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.Standard))
            Next
            headerList.Add(dataList)
        Next

        context._pageBreaks.BeginSection()
        SectionWriter.WriteTableHeader(context, title, level, True)
        ' The entire grid, data rows included, goes in the second list, and the first list is left
        ' empty.
        BasicTableWriter.WriteTable(context, runSetItem, New List(Of List(Of BasicTableWriter.CellItemBase)), headerList, BasicTableWriter.TableSectionMode.Full, "", False)
        context._pageBreaks.EndSection()
    End Sub

    ''' <summary>
    ''' Same layout as WriteInterfaceCrossTable, but each cell is the ToString text of the stored
    ''' object, so a Nothing value raises a null reference error.
    ''' </summary>
    Public Shared Sub WriteObjectCrossTable(context As ReportContext, runSetItem As ReportRunSetItem, title As String, items As List(Of CrossTableItem), values As Dictionary(Of String, Dictionary(Of String, Object)), Optional level As Integer = 2)

        Dim headerList As New List(Of List(Of ReportWriters.BasicTableWriter.CellItemBase))
        Dim topHeaderList As New List(Of ReportWriters.BasicTableWriter.CellItemBase)
        topHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText("&nbsp", ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        topHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>{0}</b>", Localisation.Translator.Translate("To")), "", String.Format("colspan='{0}'", items.Count + 1), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        headerList.Add(topHeaderList)

        Dim fromToHeaderList As New List(Of ReportWriters.BasicTableWriter.CellItemBase)
        fromToHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>{0}</b>", Localisation.Translator.Translate("From")), "", String.Format("rowspan='{0}'", items.Count + 1), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        fromToHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText("&nbsp;", ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        For Each item As CrossTableItem In items
            fromToHeaderList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>&nbsp;{0}&nbsp;</b>", UtilityRegistry.UtilReport.XmlEscape(item.Label)), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
        Next
        headerList.Add(fromToHeaderList)

        For Each rowItem As CrossTableItem In items
            Dim dataList As New List(Of ReportWriters.BasicTableWriter.CellItemBase)
            dataList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(String.Format("<b>&nbsp;{0}&nbsp;</b>", UtilityRegistry.UtilReport.XmlEscape(rowItem.Label)), "text-align:left;white-space:nowrap;", ReportWriters.BasicTableWriter.CellItemBase.CellItemType.ColumnTitle))
            For Each columnItem As CrossTableItem In items
                ' The object text is placed in the cell without passing through XmlEscape, unlike
                ' the row and column labels.
                dataList.Add(New ReportWriters.BasicTableWriter.BasicTableCellItemText(values(rowItem.Key)(columnItem.Key).ToString(), ReportWriters.BasicTableWriter.CellItemBase.CellItemType.Standard))
            Next
            headerList.Add(dataList)
        Next

        context._pageBreaks.BeginSection()
        SectionWriter.WriteTableHeader(context, title, level, True)
        BasicTableWriter.WriteTable(context, runSetItem, New List(Of List(Of BasicTableWriter.CellItemBase)), headerList, BasicTableWriter.TableSectionMode.Full, "", False)
        context._pageBreaks.EndSection()
    End Sub

End Class
End Namespace
