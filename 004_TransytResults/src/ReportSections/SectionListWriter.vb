' Lays out the visible fields of a model section, and optionally of its child sections, as small
' two-column label/value tables placed two per HTML row. SectionEntry runs once per section: it
' asks the presentation rules whether the section appears in the report, collects the rows to show
' and records the heading. WriteSectionGrid then writes each non-empty entry into a cell of a
' borderless layout table, opening a new table every two entries, all inside one page-break
' section.
Imports Wrappers.Excel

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
Imports Framework.DataFileNS

Namespace ReportSections
Friend Class SectionListWriter

    ''' <summary>
    ''' An entry with _isEmpty True is never read further. For a hidden section, _rows and _title
    ''' stay Nothing.
    ''' </summary>
    Private Class SectionEntry

        Public ReadOnly _isEmpty As Boolean
        Public ReadOnly _title As String
        Public ReadOnly _rows As List(Of List(Of BasicTableWriter.CellItemBase))


        ''' <summary>
        ''' An entry is non-empty only when the section is visible in the report and yields at least
        ''' one row.
        ''' </summary>
        Public Sub New(
               runSetIn As ReportInputs.ReportRunSetItem,
               xsection As Core.IModelObject,
               first As Boolean
               )

            Dim file As DataFile = runSetIn.MasterFile.DataFile

            _isEmpty = True
            Dim sectionStyle As DataEditorFields.ReportSection =
                    DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(file, xsection)
            If sectionStyle.VisibleInReport Then
                _rows = BuildRows(file, xsection)
                If _rows.Count > 0 Then
                    _isEmpty = False
                End If
                _title = sectionStyle.Heading
            End If
        End Sub

        ''' <summary>
        ''' Each row is a label cell plus a value cell. Items are skipped when no editor is created
        ''' for them, when they are not visible, or when their value is not shown.
        ''' </summary>
        Private Shared Function BuildRows(
                                 sourceFile As DataFile,
                                 section As IModelObject
                                 ) As List(Of List(Of BasicTableWriter.CellItemBase))
            Dim rows As New List(Of List(Of BasicTableWriter.CellItemBase))
            For Each dataItem As IDataItem In UtilityRegistry.UtilDataEditor.CollectItems(sourceFile, section)
                Dim editor As ItemEditors.DataItemEditor = ItemEditors.DataItemEditorFactory.Create(sourceFile, dataItem)
                If editor IsNot Nothing Then
                    Dim displayState As DataEditorFields.FieldDisplayState = editor.State
                    If displayState.IsVisible And displayState.ShowValue Then
                        Dim s_label As String = displayState.DisplayName
                        Dim str As String = ""
                        If (editor.State.Value <> "") Then
                            ' When the state value is non-empty it is appended in parentheses, so
                            ' a display name "A" with value "B" gives the label "A (B)". An empty
                            ' value leaves the label bare.
                            str = " (" & editor.State.Value & ")"
                        End If
                        Dim li As New List(Of BasicTableWriter.CellItemBase)
                        li.Add(New BasicTableWriter.BasicTableCellItemText(s_label & str, BasicTableWriter.CellItemBase.CellItemType.RowTitle))
                        ' The value cell is an XPath item over the data item itself, which
                        ' requires the data item to implement IHierarchyNode.
                        li.Add(New BasicTableWriter.XPathCellItem(CType(dataItem, IHierarchyNode), BasicTableWriter.CellItemBase.CellItemType.Standard))

                        rows.Add(li)
                    End If
                End If
            Next
            Return rows
        End Function

    End Class

    ''' <summary>
    ''' When first is False the section's child objects are appended after the section itself, in
    ''' the order GetChildObjects returns them.
    ''' </summary>
    Public Shared Sub WriteSectionGrid(context As ReportContext, runSetItem As ReportRunSetItem, section As IModelObject, Optional first As Boolean = False)

        Dim formattedTitleList As New List(Of SectionEntry)
        formattedTitleList.Add(New SectionEntry(runSetItem, section, True))
        If Not first Then
            For Each xsection2 As Core.IModelObject In Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(section)
                formattedTitleList.Add(New SectionEntry(runSetItem, xsection2, True))
            Next
        End If

        ' maxRows is the number of entries per layout row, and colCount is the 1-based slot the
        ' next entry will fill.
        Dim maxRows As Integer = 2
        Dim maxCols As Integer = 0

        Dim colCount As Integer = 1

        context._pageBreaks.BeginSection()

        For Each formattedTitle As SectionEntry In formattedTitleList

            ' Empty entries are skipped without using a slot, so the layout holds no blank cells
            ' between entries.
            If formattedTitle._isEmpty = False Then

                If colCount = 1 Then
                    context._writer.WriteLine("<table width='90%'>")
                    context._writer.Write("<tr>")
                    maxCols = 0
                End If

                context._writer.WriteLine("<td style='padding:10;border:none;width:50%;text-align:left;vertical-align:top;'>")


                SectionWriter.WriteTableHeader(context, formattedTitle._title, 2, False)
                BasicTableWriter.WriteTable(context, runSetItem, New List(Of List(Of BasicTableWriter.CellItemBase)), formattedTitle._rows, BasicTableWriter.TableSectionMode.Full, "", True)

                context._writer.WriteLine("</td>")

                maxCols = Math.Max(maxCols, formattedTitle._rows.Count)

                ' With three non-empty entries: the first opens a table and moves to slot 2, the
                ' second closes the table and resets to slot 1, and the third opens a new table
                ' and moves to slot 2.
                If colCount = maxRows Then
                    context._writer.Write("</tr></table>")
                    colCount = 1
                    maxCols = 0
                Else
                    colCount += 1
                End If
            End If
        Next

        ' A half-filled last row leaves colCount at 2, so its table is closed here. After an even
        ' number of entries it is already closed.
        If colCount <> 1 Then
            context._writer.WriteLine("</tr></table>")
        End If

        context._pageBreaks.EndSection()
    End Sub

End Class
End Namespace
