' Renders report tables as HTML table markup through a ReportContext's writer. Callers build rows
' as lists of CellItemBase cells and pass them to WriteTable, which writes heading rows and body
' rows through WriteRow. The TableSectionMode value decides whether the opening and closing table
' tags are written, so one table can be spread over several calls. Text cells print their string.
' XPathCellItem cells print a blank placeholder and carry ID, RunSetID, IsKeyColumn and optional
' run_delegate attributes. CreateCellItemWithState turns a data-model item into a labelled text
' cell for headings or title columns.
Namespace FrameworkGui.Reports.ReportWriters

	Public Class BasicTableWriter

		''' <summary>
		''' Body rows are written in every mode, and each mode adds its own parts around them. Full
		''' writes the opening tag, heading rows and closing tag; HeaderOpen writes the opening tag
		''' and headings; HeaderRows writes headings without either tag; BodyClose and CloseOnly
		''' write only the closing tag; Reserved writes no tag and no headings. A table opened with
		''' HeaderOpen needs a later BodyClose or CloseOnly call on the same writer.
		''' </summary>
		Public Shared Sub WriteTable(ByVal writer As ReportOutput.ReportContext, ByVal runSetItem As ReportInputs.ReportRunSetItem, ByVal multiRunColumnHeadings As List(Of List(Of CellItemBase)), ByVal rows As List(Of List(Of CellItemBase)), ByVal writeTableType As TableSectionMode, Optional ByVal tableHeader As String = "", Optional ByVal includeRunGuid As Boolean = False)
			If (writeTableType = TableSectionMode.HeaderOpen) Or (writeTableType = TableSectionMode.Full) Then
				writer._writer.Write("<table class='tableborder' style='page-break-inside:avoid;' cellspacing='0'>")
			Else
				' tableHeader is written only when the opening tag is not, so Full and HeaderOpen
				' calls ignore it.
				If tableHeader <> "" Then writer._writer.Write(tableHeader)
			End If

			If (writeTableType = TableSectionMode.HeaderOpen) Or (writeTableType = TableSectionMode.Full) Or (writeTableType = TableSectionMode.HeaderRows) Then
				For Each row In multiRunColumnHeadings
					writer._writer.Write("<tr>")
					WriteRow(writer, runSetItem, row, True, includeRunGuid)
					writer._writer.Write("</tr>")
				Next
			End If

			For Each row In rows
				writer._writer.Write("<tr>")
				WriteRow(writer, runSetItem, row, False, includeRunGuid)
				writer._writer.Write("</tr>")
			Next

			If (writeTableType = TableSectionMode.CloseOnly) Or (writeTableType = TableSectionMode.Full) Or (writeTableType = TableSectionMode.BodyClose) Then
				writer._writer.Write("</table>")
			End If
		End Sub

		''' <summary>
		''' Writes one td per cell in list order with no surrounding tr, since WriteTable adds the
		''' row tags. Cell content goes into the markup unchanged, so text cells must already hold
		''' HTML-ready text.
		''' </summary>
		Public Shared Sub WriteRow(ByVal writer As ReportOutput.ReportContext, ByVal runSetItem As ReportInputs.ReportRunSetItem, ByVal row As List(Of CellItemBase), ByVal isColumnHeading As Boolean, ByVal includeRunGuid As Boolean)
			For Each cell In row
				Dim item As String = ""

				Dim ExtraAttributes As String = cell.ExtraAttributes

				' A cell of any other CellItemBase subclass gets empty content and keeps only its
				' own attributes.
				If TypeOf (cell) Is BasicTableCellItemText Then
					Dim tval As BasicTableCellItemText = CType(cell, BasicTableCellItemText)
					item = tval.Item
				Else
					If TypeOf (cell) Is XPathCellItem Then
						Dim xitem As XPathCellItem = CType(cell, XPathCellItem)
						Dim ExtraInfoDelegateStr As String = ""
						If xitem.ExtraInfoDelegate IsNot Nothing Then
							ExtraInfoDelegateStr = String.Format(" run_delegate=""{0}""", Report.GetDelegateName(xitem.ExtraInfoDelegate))
						End If
						' The ID is the index the context's section list returns for this XPath,
						' not the XPath text itself.
						Dim IDStr As String = String.Format("ID=""{0}""", writer._sections.GetOrAddIndex(xitem.XPath))
						Dim runSetIDStr As String = String.Format("RunSetID=""{0}""", runSetItem.Id)
						' Any type other than Standard marks the cell as a key column. The Boolean
						' is formatted as True or False, and TableCollapser compares that
						' case-insensitively with true.
						Dim isKeyColumn As Boolean = (cell.ItemType <> CellItemBase.CellItemType.Standard)
						Dim isKeyColumnStr As String = String.Format("IsKeyColumn=""{0}""", isKeyColumn)
						ExtraAttributes = String.Format("{0} {1} {2} {3} {4}", cell.ExtraAttributes, IDStr, runSetIDStr, ExtraInfoDelegateStr, isKeyColumnStr)
						' XPath cells get no visible content here, only a non-breaking space.
						item = "&nbsp;"
					End If
				End If

				' TableCollapser treats any row with a cell carrying IsColumnHeading='true' as a
				' header row and leaves it out of collapsing.
				If isColumnHeading Then ExtraAttributes = String.Format("{0} IsColumnHeading='true'", ExtraAttributes)
				Select Case cell.ItemType
					Case CellItemBase.CellItemType.Standard
						Dim cellAlign As String = ""
						' With includeRunGuid, Standard cells are left-aligned; otherwise the
						' style attribute is written empty.
						If includeRunGuid Then cellAlign = "text-align:left;"
						If cell.ExtraStyle <> "" Then
							writer._writer.Write(String.Format("<td style='{0} {3}' {1}>{2}</td>", cell.ExtraStyle, ExtraAttributes, item, cellAlign))
						Else
							writer._writer.Write(String.Format("<td style='{2}' {0}>{1}</td>", ExtraAttributes, item, cellAlign))
						End If
					Case CellItemBase.CellItemType.RowTitle
						If cell.ExtraStyle <> "" Then
							writer._writer.Write(String.Format("<td class='rowtitles' style='{0}' {1}>{2}</td>", cell.ExtraStyle, ExtraAttributes, item))
						Else
							writer._writer.Write(String.Format("<td class='rowtitles' {0}>{1}</td>", ExtraAttributes, item))
						End If
					' Emphasis cells always write a style attribute, and in heading rows they also
					' get a 7pt font.
					Case CellItemBase.CellItemType.Emphasis
						If isColumnHeading = True Then
							writer._writer.Write(String.Format("<td style='font-size:7pt;background-color:#eeFFFF;font-weight:bold;{0}'  {1}>{2}</td>", cell.ExtraStyle, ExtraAttributes, item))
						Else
							writer._writer.Write(String.Format("<td  style='background-color:#eeFFFF;font-weight:bold;{0}'  {1}>{2}</td>", cell.ExtraStyle, ExtraAttributes, item))
						End If

					' Column titles in heading rows always get the 7pt style; in body rows the
					' style attribute appears only when the cell has an extra style.
					Case CellItemBase.CellItemType.ColumnTitle
						If isColumnHeading = True Then
							writer._writer.Write(String.Format("<td class='columntitles' style='font-size:7pt;{0}'  {1}>{2}</td>", cell.ExtraStyle, ExtraAttributes, item))
						Else
							If cell.ExtraStyle <> "" Then
								writer._writer.Write(String.Format("<td class='columntitles' style='{0}' {1}>{2}</td>", cell.ExtraStyle, ExtraAttributes, item))
							Else
								writer._writer.Write(String.Format("<td class='columntitles' {0}>{1}</td>", ExtraAttributes, item))
							End If
						End If
					' Reached only for a CellItemType value outside the four named members, such
					' as one cast from an integer.
					Case Else
						Throw New Exception("Unknown Text Report Cell Type")
				End Select
			Next
		End Sub

		''' <summary>
		''' Same as CreateCellItemWithState, with the state flag discarded and checkStateInradius
		''' left True.
		''' </summary>
		Public Shared Function CreateCellItem(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal xitem As Core.IXmlTextSerializable, ByVal isColumnHeading As Boolean) As CellItemBase

			Dim dummy As Boolean
			Return CreateCellItemWithState(dataFile, xitem, isColumnHeading, dummy)
		End Function

		''' <summary>
		''' Returns Nothing for a null item, and also for an item that is not a unique-id element,
		''' an attribute value or a data item with an editor. In every branch, heading cells become
		''' Emphasis and other cells become ColumnTitle. extraCellStateInfoHasMultipleValues is only
		''' ever set to False here, never True, so the caller must set it first and can read it back
		''' as a running result over several items.
		''' </summary>
		Public Shared Function CreateCellItemWithState(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal xitem As Core.IXmlTextSerializable, ByVal isColumnHeading As Boolean, ByRef extraCellStateInfoHasMultipleValues As Boolean, Optional ByVal checkStateInradius As Boolean = True) As CellItemBase
			If xitem Is Nothing Then
				Return Nothing
			Else

				' xitem is declared as IXmlTextSerializable, so this test holds for every non-null
				' item and the UniqueId check always runs first.
				If TypeOf (xitem) Is Core.IXmlTextSerializable Then
					Dim schema As SchemaModel.SchemaElement = xitem.Schema
					' A unique-id element is labelled with its parent element's display name, not
					' its own.
					If schema.UniqueId Then
						Dim item As String = schema.Parent.DisplayName
						If isColumnHeading Then
							Return New BasicTableCellItemText(item, CellItemBase.CellItemType.Emphasis)
						Else
							Return New BasicTableCellItemText(item, CellItemBase.CellItemType.ColumnTitle)
						End If
					End If
				End If

				' An attribute value is labelled with the display name of the element that owns
				' it.
				If TypeOf (xitem) Is Core.IAttributeValue Then
					Dim Item As String = CType(xitem, Core.IAttributeValue).Parent.Schema.DisplayName
					If isColumnHeading Then
						Return New BasicTableCellItemText(Item, CellItemBase.CellItemType.Emphasis)
					Else
						Return New BasicTableCellItemText(Item, CellItemBase.CellItemType.ColumnTitle)

					End If

				Else
					If TypeOf (xitem) Is Core.IDataItem Then
						Dim keyItem As Core.IDataItem = CType(xitem, Core.IDataItem)
						' When the factory returns no editor, no cell is built and the method
						' falls through to return Nothing.
						Dim pi As ItemEditors.DataItemEditor = ItemEditors.DataItemEditorFactory.Create(dataFile, keyItem)
						If (pi IsNot Nothing) Then

							Dim piState As DataEditorFields.FieldDisplayState = pi.State
							Dim piItem As SchemaModel.SchemaElement = pi.DataItem.Schema

							' The flag is cleared when the value is hidden, or when
							' checkStateInradius is False and the field is not visible. When
							' ShowValue is true and checkStateInradius is True, IsVisible does not
							' matter.
							If Not (piState.ShowValue And (piState.IsVisible Or checkStateInradius)) Then extraCellStateInfoHasMultipleValues = False

							Dim fieldPresentationStyleString As String = DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.BuildField(dataFile, piItem).DisplayName

							Dim state As String = pi.State.Value
							' Example: display name Flow with state Fixed gives "Flow (Fixed)"; an
							' empty display name with an empty state gives "&nbsp;".
							Dim cellData As String = CStr(IIf(fieldPresentationStyleString <> "", fieldPresentationStyleString, "&nbsp;")) & CStr(IIf(state = "", "", " (" & state & ")"))

							If isColumnHeading Then
								Return New BasicTableCellItemText(cellData, CellItemBase.CellItemType.Emphasis)
							Else
								Return New BasicTableCellItemText(cellData, CellItemBase.CellItemType.ColumnTitle)
							End If

						End If
					End If
				End If
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Holds the rendering type plus optional raw style and attribute text shared by all cell
		''' kinds. The values are fixed at construction and read by WriteRow.
		''' </summary>
		Public MustInherit Class CellItemBase
			Private _celltype As CellItemType
			Private _extraStyle As String
			Private _extraAttributes As String

			''' <summary>
			''' Chooses the td markup WriteRow writes; for an XPath cell, any value other than
			''' Standard also makes it a key column.
			''' </summary>
			Public Enum CellItemType
				Standard
				RowTitle
				Emphasis
				ColumnTitle
			End Enum

			Public ReadOnly Property ItemType() As CellItemType
				Get
					Return _celltype
				End Get

			End Property

			Public ReadOnly Property ExtraStyle() As String
				Get
					Return _extraStyle
				End Get
			End Property

			Public ReadOnly Property ExtraAttributes() As String
				Get
					Return _extraAttributes
				End Get
			End Property

			Sub New(ByVal itemTypeIn As CellItemType, ByVal extraStyleIn As String, ByVal extraAttributesIn As String)
				_celltype = itemTypeIn
				_extraStyle = extraStyleIn
				_extraAttributes = extraAttributesIn
			End Sub

		End Class

		''' <summary>
		''' Holds literal cell content. Constructors that omit style or attributes set them to empty
		''' strings, which WriteRow treats as no extra style.
		''' </summary>
		Public Class BasicTableCellItemText
			Inherits CellItemBase

			Private _item As String
			Public ReadOnly Property Item() As String
				Get
					Return _item
				End Get
			End Property

			Sub New(ByVal itemIn As String, ByVal typeIn As CellItemType)
				MyBase.New(typeIn, "", "")
				_item = itemIn
			End Sub

			Sub New(ByVal itemIn As String, ByVal extraStyleIn As String, ByVal typeIn As CellItemType)
				MyBase.New(typeIn, extraStyleIn, "")
				_item = itemIn
			End Sub

			Sub New(ByVal itemIn As String, ByVal extraStyleIn As String, ByVal extraAttributesIn As String, ByVal typeIn As CellItemType)
				MyBase.New(typeIn, extraStyleIn, extraAttributesIn)
				_item = itemIn
			End Sub

		End Class

		''' <summary>
		''' Stores an XPath instead of content. WriteRow writes it as an ID attribute with a blank
		''' body, and the optional delegate becomes a run_delegate attribute named through
		''' Report.GetDelegateName.
		''' </summary>
		Public Class XPathCellItem
			Inherits CellItemBase

			Private _xpath As String
			Private _distributeExtraInfo As Report.TimeSegmentDelegate


			Public ReadOnly Property XPath() As String
				Get
					Return _xpath
				End Get
			End Property

			Public ReadOnly Property ExtraInfoDelegate() As Report.TimeSegmentDelegate
				Get
					Return _distributeExtraInfo
				End Get
			End Property

			Sub New(ByVal xitemIn As Core.IHierarchyNode, ByVal typeIn As CellItemBase.CellItemType)
				MyBase.New(typeIn, "", "")
				_xpath = Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetXPath(xitemIn)
				_distributeExtraInfo = Nothing
			End Sub

			Sub New(ByVal xitemIn As Core.IHierarchyNode, ByVal extraInfoDelegateIn As Report.TimeSegmentDelegate, ByVal typeIn As CellItemBase.CellItemType)
				MyBase.New(typeIn, "", "")
				_xpath = Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetXPath(xitemIn)
				_distributeExtraInfo = extraInfoDelegateIn
			End Sub

			Sub New(ByVal xitemIn As Core.IHierarchyNode, ByVal extraStyleIn As String, ByVal extraInfoDelegateIn As Report.TimeSegmentDelegate, ByVal typeIn As CellItemBase.CellItemType)
				MyBase.New(typeIn, extraStyleIn, "")
				_xpath = Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetXPath(xitemIn)
				_distributeExtraInfo = extraInfoDelegateIn
			End Sub

			''' <summary>
			''' Takes the XPath string as given, without the helper the node overloads use.
			''' </summary>
			Sub New(ByVal xpathIn As String, ByVal typeIn As CellItemBase.CellItemType)
				MyBase.New(typeIn, "", "")
				_xpath = xpathIn
				_distributeExtraInfo = Nothing
			End Sub

		End Class

		''' <summary>
		''' Lets one table be written in pieces across several WriteTable calls; CloseOnly and
		''' BodyClose produce the same output there.
		''' </summary>
		Public Enum TableSectionMode
			Full
			HeaderOpen
			BodyClose
			HeaderRows
			CloseOnly
			Reserved
		End Enum

	End Class

End Namespace
