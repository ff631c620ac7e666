' Produces display text for model nodes: sorted node lists, a field's value text, heading or
' subheading styles, and " - " joined paths of a node's ancestors. GetAncestorChain decides which
' ancestors appear in a path. The two path builders differ only in whether they join section
' styles or schema names.
Imports Framework.DataFileNS
Imports Core
Namespace Utilities
Friend Class NodeDisplayHelper

    Protected Friend Sub New()
    End Sub

    Public Function SortNodes(Of T As Core.IModelObject)(ByVal items As IEnumerable(Of T), Optional ByVal comparer As IComparer(Of Core.IModelObject) = Nothing) As List(Of T)
        Return DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(items, comparer)
    End Function

    ''' <summary>
    ''' An empty xPath returns an untranslated "N/A", while an xPath that selects nothing returns
    ''' the translated one. With includeUnits, the editor state's Value follows the display text
    ''' after a space.
    ''' </summary>
    Public Overridable Function GetDisplayValueText(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject, ByVal xPath As String, ByVal includeUnits As Boolean) As String
        If xPath = "" Then
            Return "N/A"
        End If
        Dim item As Core.IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(node, xPath)
        If Not item Is Nothing Then
            Dim editor As ItemEditors.DataItemEditor = ItemEditors.DataItemEditorFactory.Create(dataFile, item)
            Dim text As String = editor.State.GetDisplayText(editor.DisplayValue)
            If includeUnits Then
                Return String.Format("{0} {1}", text, editor.State.Value)
            End If
            Return text
        End If
        Return Localisation.Translator.Translate("N/A")
    End Function

    Public Function GetSectionPresentationStyle(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject, Optional ByVal primary As Boolean = True) As String
        ' primary selects the Heading of the built item node; otherwise its Subheading is
        ' returned.
        If primary Then
            Return DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, node).Heading
        End If
        Return DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, node).Subheading
    End Function

    Public Function GetFieldPresentationStyle(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal field As Core.IXmlTextSerializable, Optional ByVal primary As Boolean = True) As String
        Return DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(dataFile, field).DisplayName
    End Function

    ''' <summary>
    ''' Returns ancestors with the root side first, built by recursing to the parent before the node
    ''' itself is added. The topmost node, which has no parent, is never included, even with
    ''' includeSelf. Any other ancestor appears only when its schema has MinMaxPresent, and
    ''' includeSelf adds only the starting node because the recursion passes False. Example: with
    ''' root R, then A (MinMaxPresent), then B (without it), and C as the start with includeSelf,
    ''' the result is A, C.
    ''' </summary>
    Public Overridable Function GetAncestorChain(ByVal node As Core.IModelObject, Optional ByVal includeSelf As Boolean = False) As List(Of Core.IModelObject)
        If Not node Is Nothing AndAlso Not node.Parent Is Nothing Then
            Dim list As List(Of Core.IModelObject) = Me.GetAncestorChain(node.Parent, False)
            If node.Schema.MinMaxPresent Or includeSelf Then
                list.Add(node)
            End If
            Return list
        End If
        Return New List(Of Core.IModelObject)
    End Function

    Public Overridable Function GetAncestorDisplayPath(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject, Optional ByVal primary As Boolean = True, Optional ByVal includeSelf As Boolean = False) As String
        Dim list As List(Of Core.IModelObject) = Me.GetAncestorChain(node, includeSelf)
        Dim str As String = ""
        For Each ancestor As Core.IModelObject In list
            ' The " - " separator is added only once the text is non-empty, so an empty style on
            ' the first ancestor leaves the next one without a separator.
            If str.Length > 0 Then
                str = str + " - " + DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, ancestor, primary)
            Else
                str += DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, ancestor, primary)
            End If
        Next
        Return str
    End Function

    ''' <summary>
    ''' Uses the same chain as the display path but joins schema names, giving "A - C" for the
    ''' example chain above if those are the schema names.
    ''' </summary>
    Public Overridable Function GetAncestorSchemaPath(ByVal node As Core.IModelObject, Optional ByVal primary As Boolean = True, Optional ByVal includeSelf As Boolean = False) As String
        Dim list As List(Of Core.IModelObject) = Me.GetAncestorChain(node, includeSelf)
        Dim str As String = ""
        For Each ancestor As Core.IModelObject In list
            If str.Length > 0 Then
                str = str + " - " + ancestor.Schema.Name
            Else
                str += ancestor.Schema.Name
            End If
        Next
        Return str
    End Function

End Class
End Namespace
