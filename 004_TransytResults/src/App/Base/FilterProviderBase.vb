Imports Framework.DataFileNS
Imports FrameworkGui.Controls.DataGridFileBound
Imports DataGridFiltering
Imports SchemaModel
Imports DataEditorFields

Namespace App.Base
''' <summary>
''' Data grid services: the filter menu, the items an app specific filter selects and the default
''' columns of a grid. The default offers no app specific filters.
''' </summary>
Friend Class FilterProviderBase

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    ''' One line of the grid's filter menu.
    ''' </summary>
    Public Interface IFilterItem
    End Interface

    ''' <summary>
    ''' A menu line that applies Filter. HasMode is False for a line that only acts (refresh).
    ''' </summary>
    Public Class FilterEntry
        Implements IFilterItem

        Public ReadOnly Text As String
        Public ReadOnly Section As String
        Public ReadOnly HasMode As Boolean
        Public ReadOnly Filter As FilterDefinition

        Public Sub New(ByVal textIn As String, ByVal sectionIn As String, ByVal hasModeIn As Boolean, ByVal filterIn As FilterDefinition)
            Me.Text = textIn
            Me.Section = sectionIn
            Me.HasMode = hasModeIn
            Me.Filter = filterIn
        End Sub
    End Class

    Public Class FilterSeparator
        Implements IFilterItem
    End Class

    Public Overridable Function GetFilterItems(dataFile As DataFile) As List(Of IFilterItem)
        Return New List(Of IFilterItem) From {
            New FilterEntry("No Filter (default)", "", True, FilterDefinition.NoFilter),
            New FilterEntry("Show only items in current Diagram selection", "", True, FilterDefinition.ManualSelection)
        }
    End Function

    ''' <summary>
    ''' The items that the app specific filter number index lets through. The default has none.
    ''' </summary>
    Public Overridable Function GetSelectedItems(dataFile As DataFile, index As Int32, currentItems As List(Of Core.IModelObject)) As List(Of Core.IModelObject)
        Return New List(Of Core.IModelObject)
    End Function

    ''' <summary>
    ''' Default columns for rows of schema: each visible plain field of the row, by its own name.
    ''' </summary>
    Public Overridable Function GetDataGridFields(dataFile As DataFile, schema As SchemaElement) As List(Of DataGridXmlField)
        Dim fields As New List(Of DataGridXmlField)
        For Each child As SchemaElement In schema.Children.Values
            If child.Children.Count = 0 AndAlso Not child.UniqueId Then
                Dim state As FieldDisplayState = PresentationRulesProvider.FieldPresentationStyleRules.BuildField(dataFile, child)
                If state.ShowValue And state.IsVisible Then fields.Add(New DataGridXmlField(child.Name))
            End If
        Next
        Return fields
    End Function

    ''' <summary>
    ''' The XPaths of the fields of node that a report leaves to a data grid of their own, so its
    ''' tables do not repeat them; none by default (the default grid columns are every field).
    ''' </summary>
    Public Overridable Function ListItems(dataFile As DataFile, node As SchemaElement) As List(Of String)
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Whether a column may step into a repeating child without an index. The default refuses.
    ''' </summary>
    Public Overridable Function AllowsUnindexedRepeat(pathParts As List(Of String), schema As SchemaElement) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Whether the column header menu offers to add columns.
    ''' </summary>
    Public Overridable Function CanAddColumns(dataFile As DataFile) As Boolean
        Return True
    End Function

End Class
End Namespace
